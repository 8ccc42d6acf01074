/*
 * Handles the callbacks of one import job run on a worker thread. Status messages are echoed to
 * the console and refresh a progress timestamp. Each row error is written as a three-field CSV
 * line to the shared error report and to the console. The failing row's load file line is then
 * recorded, and where the error text matches a known pattern, the row in the in-memory data table
 * is patched and kept for a retry. The caller must set the table, writer, line mapping and
 * collections before errors arrive. Fatal reports are stored, to be printed later by
 * PrintFatalException.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using kCura.Relativity.DataReaderClient;
using Fentaza.Relativity.Client.Utils;

namespace Fentaza.Relativity.Client
{
    /// <summary>
    /// Each instance tracks one thread (threadId, thread). The writer and the error-line set are
    /// locked, so they can be shared between handlers on different threads.
    /// </summary>
    class EventHandler
    {
        private string columnErrorPattern = @"Error in line \d+, column ""(\w+)""";
        private Regex columnErrorRegex;

        /// <summary>
        /// Group 1 captures the identifier text between "identifier" and "already exists".
        /// </summary>
        private string itemAlredyExistsPattern = @"An item with identifier (.*) already exists in the workspace";
        private Regex itemAlreadyExistsRegex;

        /// <summary>
        /// Group 1 is the source field name and group 2 the destination limit. They are used below
        /// to cut the field's value down to that many characters.
        /// </summary>
        private string itemTooLongPatternV10 = @"The input value from the (.*) source field has a length of \d+ character\(s\). This exceeds the limit for the .+ destination field, which is currently set to (\d+) character\(s\)";
        private Regex itemTooLongRegexV10;

        /// <summary>
        /// Same capture layout as the pattern above: group 1 is the quoted field name and group 2
        /// the limit.
        /// </summary>
        private string itemTooLongPatternV12 = @"The maximum length of the ""([^""]+)"" field is currently set to (\d+) character";
        private Regex itemTooLongRegexV12;

        /// <summary>
        /// Group 1 is the quoted field name whose value is cleared when this matches.
        /// </summary>
        private string invalidFieldPattern = @"Error in row \d+, field ""([^""]+)""";
        private Regex invalidFieldRegex;

        /// <summary>
        /// Rows sent to the import, indexed by the error's "Line Number" minus one.
        /// </summary>
        public DataTable dataTable { get; set; }
        public TextWriter loadfileErrorReportTextWriter { get; set; }
        public int threadId { get; set; }
        public Thread thread { get; set; }

        /// <summary>
        /// Maps a data table row index to a zero-based load file line; one is added before the line
        /// is reported.
        /// </summary>
        public List<int> tableLineIdToLoadfileLineId { get; set; }
        public HashSet<int> loadfileLineIdsWithErrors { get; set; }
        public Dictionary<int, HashSet<int>> loadfileLineErrorColumns { get; set; }
        /// <summary>
        /// Patched rows keyed by the one-based load file line, so later errors for the same line
        /// keep editing the same DataRow.
        /// </summary>
        public Dictionary<int, DataRow> retriableRows { get; set; }

        public JobReport fatalJobReport { get; set; }
        /// <summary>
        /// Refreshed on every status message and every row error.
        /// </summary>
        public DateTime lastProgressDate { get; set; }

        public bool threadAborted { get; set; }
        public bool fatalErrorEncountered { get; set; }

        public EventHandler()
        {
            // Every pattern is matched case-insensitively.
            columnErrorRegex = new Regex(columnErrorPattern, RegexOptions.IgnoreCase);
            itemAlreadyExistsRegex = new Regex(itemAlredyExistsPattern, RegexOptions.IgnoreCase);
            itemTooLongRegexV10 = new Regex(itemTooLongPatternV10, RegexOptions.IgnoreCase);
            itemTooLongRegexV12 = new Regex(itemTooLongPatternV12, RegexOptions.IgnoreCase);
            invalidFieldRegex = new Regex(invalidFieldPattern, RegexOptions.IgnoreCase);

            fatalJobReport = null;
            fatalErrorEncountered = false;
            threadAborted = false;
        }

        public void ImportJobOnMessage(Status status)
        {
            Console.WriteLine("[thread " + threadId + "] status: " + status.Message);
            lastProgressDate = DateTime.Now;
        }

        public void ImportJobOnError(IDictionary row)
        {
            lastProgressDate = DateTime.Now;
            // Serializes error callbacks on this handler, so each row's report and patching run
            // one at a time.
            lock (this)
            {
                // copy the row into a dictionary to speed up the lookup
                Dictionary<object, object> rowDict = new Dictionary<object, object>();
                foreach (var key in row.Keys)
                {
                    // The check keeps Add from throwing if the same key were seen twice.
                    if (!rowDict.ContainsKey(key))
                    {
                        rowDict.Add(key, row[key]);
                    }
                }

                int tableLineId = -1;
                int loadfileLineId = -1;

                StringBuilder sb = new StringBuilder();

                if (rowDict.ContainsKey("Line Number"))
                {
                    if (rowDict["Line Number"] is int)
                    {
                        tableLineId = (int)rowDict["Line Number"] - 1;
                        loadfileLineId = this.tableLineIdToLoadfileLineId[tableLineId] + 1;
                        sb.Append(Formatting.EncodeForCsv(loadfileLineId + ""));
                    }
                    else
                    {
                        // loadfileLineId is still -1 here, so the cell reads "?-1" and none of the
                        // state below is updated.
                        sb.Append(Formatting.EncodeForCsv("?" + loadfileLineId));
                    }
                }
                // The commas are always appended, so every report line has three fields (line,
                // message, identifier), left empty when a key is missing.
                sb.Append(",");
                if (rowDict.ContainsKey("Message"))
                {
                    sb.Append(Formatting.EncodeForCsv(rowDict["Message"].ToString()));
                }
                sb.Append(",");
                if (rowDict.ContainsKey("Identifier"))
                {
                    sb.Append(Formatting.EncodeForCsv(rowDict["Identifier"].ToString()));
                }

                string lineHuman = sb.ToString();

                // for the human output we want to remove newlines
                string lineHumanNoNewlines = "[thread " + threadId + "] error: line: " + lineHuman.Replace("\n", " ");

                // A failed report write is only warned about on the console; the error handling
                // below still runs.
                try
                {
                    lock (this.loadfileErrorReportTextWriter)
                    {
                        Console.WriteLine(lineHumanNoNewlines);
                        this.loadfileErrorReportTextWriter.WriteLine(lineHuman);
                    }
                }
                catch (Exception e)
                {
                    lock (this.loadfileErrorReportTextWriter)
                    {
                        Console.WriteLine("[thread " + threadId + "] WARNING: Cannot write loadfile error report line, " + e.Message);
                    }
                }


                // try to log the loadfile line number that caused an import error

                // in case we try to modify the state, we need to lock, because the context may be concurrently executed
                lock (this.loadfileLineIdsWithErrors)
                {

                    // The line is recorded only when it was resolved from an int "Line Number".
                    if (loadfileLineId >= 0)
                    {
                        if (!loadfileLineIdsWithErrors.Contains(loadfileLineId))
                        {
                            loadfileLineIdsWithErrors.Add(loadfileLineId);
                        }
                    }

                    DataRow resultTableFailedRow;
                    // A row already patched for this line is reused, so several errors for the
                    // same line stack their fixes on one row.
                    if (this.retriableRows.ContainsKey(loadfileLineId))
                    {
                        resultTableFailedRow = this.retriableRows[loadfileLineId];
                    }
                    else
                    {
                        // If the line number was missing or not an int, tableLineId is -1 and no
                        // row is looked up, so no patching happens.
                        resultTableFailedRow = tableLineId >= 0 ? dataTable.Rows[tableLineId] : null;
                    }

                    // Patching needs a resolved line and an error message; otherwise the row is
                    // left unchanged.
                    if (loadfileLineId >= 0)
                    {
                        if (rowDict.ContainsKey("Message"))
                        {

                            // An empty column set is created for each line that reports a message,
                            // but nothing is added to it here.
                            if (!this.loadfileLineErrorColumns.ContainsKey(loadfileLineId))
                            {
                                this.loadfileLineErrorColumns.Add(loadfileLineId, new HashSet<int>());
                            }

                            string messageDescr = rowDict["Message"].ToString();

                            // A missing extracted-text file is handled by clearing that column, so
                            // a retry imports the row without text.
                            if (messageDescr.Contains("text file specified does not exist"))
                            {
                                try
                                {
                                    resultTableFailedRow["Extracted Text"] = "";
                                    if (!this.retriableRows.ContainsKey(loadfileLineId))
                                    {
                                        this.retriableRows.Add(loadfileLineId, resultTableFailedRow);
                                    }
                                }
                                catch (Exception e)
                                {
                                    Console.WriteLine("Warning: Cannot patch line " + loadfileLineId + ", " + e.Message);
                                }
                            }

                            // Example: with a limit of 255 and a 300-character value, Substring(0,
                            // 255) keeps the first 255 characters. A value shorter than the limit,
                            // or a column not in the table, throws, and the throw is caught as a
                            // warning.
                            Match itemTooLongMatchV10 = itemTooLongRegexV10.Match(messageDescr);
                            if (itemTooLongMatchV10.Success)
                            {
                                try
                                {
                                    string columnName = itemTooLongMatchV10.Groups[1].Value;
                                    string newLength = itemTooLongMatchV10.Groups[2].Value;

                                    resultTableFailedRow[columnName] = resultTableFailedRow[columnName].ToString().Substring(0, int.Parse(newLength));
                                    if (!this.retriableRows.ContainsKey(loadfileLineId))
                                    {
                                        this.retriableRows.Add(loadfileLineId, resultTableFailedRow);
                                    }
                                }
                                catch (Exception e)
                                {
                                    Console.WriteLine("Warning: Cannot patch line " + loadfileLineId + ", " + e.Message);
                                }
                            }

                            // Checked independently of the pattern above, for the other message
                            // wording. A message matching both would be truncated to the same
                            // length twice.
                            Match itemTooLongMatchV12 = itemTooLongRegexV12.Match(messageDescr);
                            if (itemTooLongMatchV12.Success)
                            {
                                try
                                {
                                    string columnName = itemTooLongMatchV12.Groups[1].Value;
                                    string newLength = itemTooLongMatchV12.Groups[2].Value;

                                    resultTableFailedRow[columnName] = resultTableFailedRow[columnName].ToString().Substring(0, int.Parse(newLength));
                                    if (!this.retriableRows.ContainsKey(loadfileLineId))
                                    {
                                        this.retriableRows.Add(loadfileLineId, resultTableFailedRow);
                                    }
                                }
                                catch (Exception e)
                                {
                                    Console.WriteLine("Warning: Cannot patch line " + loadfileLineId + ", " + e.Message);
                                }
                            }



                            // An invalid field value is replaced by an empty string, so the retry
                            // can go through without it.
                            Match invalidFieldMatch = invalidFieldRegex.Match(messageDescr);
                            if (invalidFieldMatch.Success)
                            {
                                try
                                {
                                    string columnName = invalidFieldMatch.Groups[1].Value;
                                    resultTableFailedRow[columnName] = "";
                                    if (!this.retriableRows.ContainsKey(loadfileLineId))
                                    {
                                        this.retriableRows.Add(loadfileLineId, resultTableFailedRow);
                                    }
                                }
                                catch (Exception e)
                                {
                                    Console.WriteLine("Warning: Cannot patch line " + loadfileLineId + ", " + e.Message);
                                }
                            }


                            // special treatment
                            if (messageDescr.Contains("One of the files specified for this document does not exist"))
                            {
                                // Clearing "File" lets the row be retried without its native file.
                                // As this is the last check, the returns only end the locked block
                                // early.
                                try
                                {
                                    resultTableFailedRow["File"] = "";
                                    if (!this.retriableRows.ContainsKey(loadfileLineId))
                                    {
                                        this.retriableRows.Add(loadfileLineId, resultTableFailedRow);
                                    }
                                    return;
                                }
                                catch (Exception e)
                                {
                                    Console.WriteLine("Warning: Cannot patch line " + loadfileLineId + ", " + e.Message);
                                    return;
                                }
                            }

                        }
                    }
                }
            }
        }

        /*
         * Stores the last fatal exception report details in this.
         */
        public void ImportJobOnFatalException(JobReport jobReport)
        {
            // Only the latest report is kept; a second fatal callback overwrites the first.
            this.fatalJobReport = jobReport;
            this.fatalErrorEncountered = true;
        }


        /// <summary>
        /// When logAsFatalError is set, the report and its row errors go to standard output with
        /// "exception:" and "fatal error:" prefixes; otherwise they go to standard error. Locking
        /// the report writer keeps this output from interleaving with error lines logged by other
        /// threads.
        /// </summary>
        public void PrintFatalException(bool logAsFatalError)
        {
            // print all fatal errors or exceptions
            lock (loadfileErrorReportTextWriter)
            {
                // Prints nothing if no fatal callback has arrived.
                if (this.fatalJobReport != null)
                {
                    if (!logAsFatalError)
                    {
                        Console.Error.WriteLine("[thread " + threadId + "] " + this.fatalJobReport.FatalException);
                    }
                    else
                    {
                        Console.WriteLine("exception: [thread " + threadId + "] " + this.fatalJobReport.FatalException);
                    }

                    foreach (JobReport.RowError rowError in this.fatalJobReport.ErrorRows)
                    {
                        if (!logAsFatalError)
                        {
                            Console.Error.WriteLine("[thread " + threadId + "] " + rowError);
                        }
                        else
                        {
                            Console.WriteLine("fatal error: [thread " + threadId + "] " + rowError);
                        }
                    }
                }

            }
        }

        /// <summary>
        /// threadAborted is set before Thread.Abort, so other code can tell a forced stop from an
        /// ordinary fatal error. fatalErrorEncountered is then set to mark the job as failed.
        /// </summary>
        public void Abort()
        {
            this.threadAborted = true;
            thread.Abort();
            this.fatalErrorEncountered = true;
        }

    }
}
