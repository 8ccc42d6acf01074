/*
 * Runs the built import tool end to end under Mono as a separate process and checks the JSON
 * document files it writes into a workspace folder under a per-test temporary directory. Two
 * further tests call the tool's error handler directly. The constructor lays out the workspace's
 * field definitions and a column mapping, and Dispose deletes the whole tree afterwards. Helpers
 * build load files, run the tool with a fixed argument order, seed existing documents and read
 * results back. xUnit creates a new instance for each test, so each test gets its own Guid-named
 * directory.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Backend.Tests.RelativityClient
{
    /// <summary>
    /// The jobs run the built RelativityClient.exe under Mono (its constructor ends in
    /// Environment.Exit) against a workspace store laid out in a temporary folder.
    /// </summary>
    public class RelativityClientTests : IDisposable
    {
        /// <summary>
        /// Delimiters of the DAT load files built by Dat: Q wraps every field and D sits between
        /// adjacent fields.
        /// </summary>
        const string D = "\u0014", Q = "\u00fe";
        /// <summary>
        /// The "N" format gives 32 hex digits without hyphens, so tests running in parallel never
        /// share a folder.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "rc-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The folder's name matches the workspace id 1000001 that Import passes. Doc and Seed read
        /// and write documents beneath it.
        /// </summary>
        string Ws => Path.Combine(dir, "store", "1000001");

        public RelativityClientTests()
        {
            Directory.CreateDirectory(Ws);
            // Title's Length of 10 is what P6 relies on when a 20-character title comes back as
            // "Far too lo". Extracted Text has no Length.
            File.WriteAllText(Path.Combine(Ws, "fields.json"), @"[
                { ""Id"": 1003667, ""Name"": ""DocID"", ""Type"": ""Identifier"", ""Length"": 20 },
                { ""Id"": 1003668, ""Name"": ""Title"", ""Type"": ""Text"", ""Length"": 10 },
                { ""Id"": 1003669, ""Name"": ""Pages"", ""Type"": ""WholeNumber"" },
                { ""Id"": 1003671, ""Name"": ""Extracted Text"", ""Type"": ""Text"" } ]");
            // NATIVE maps to "File", which has no entry in fields.json. P4 and P5 find the native
            // under the document's "Native" property rather than in Fields.
            File.WriteAllText(Path.Combine(dir, "mapping.json"), @"{ ""FieldList"": [
                { ""loadfileColumn"": ""BEGDOC"", ""workspaceColumn"": ""DocID"", ""identifier"": true },
                { ""loadfileColumn"": ""TITLE"", ""workspaceColumn"": ""Title"" },
                { ""loadfileColumn"": ""PAGES"", ""workspaceColumn"": ""Pages"" },
                { ""loadfileColumn"": ""NATIVE"", ""workspaceColumn"": ""File"" },
                { ""loadfileColumn"": ""TEXT"", ""workspaceColumn"": ""Extracted Text"" } ] }");
        }

        /// <summary>
        /// The recursive delete also removes the load files, error reports and error-line files
        /// that the tool writes next to them.
        /// </summary>
        public void Dispose() => Directory.Delete(dir, true);

        string Write(string name, string text)
        {
            string path = Path.Combine(dir, name);
            // Creates missing parent folders, so names such as "natives/A1.pdf" work. The full
            // path is returned for use as a tool argument.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, text);
            return path;
        }

        /// <summary>
        /// The file is named after the overwrite mode, e.g. "Append.json". The tests rely on the
        /// TEXT column holding paths whose file contents end up in Extracted Text.
        /// </summary>
        string Settings(string mode) => Write(mode + ".json", @"{ ""TextFieldIsFilePath"": true, ""NativeCopyMode"": ""CopyFiles"", ""OverwriteMode"": """ + mode + @""" }");

        /// <summary>
        /// Example: row "A1|First" becomes Q A1 Q D Q First Q. Rows are joined by CRLF with a
        /// trailing CRLF. The output is always load.dat, so the error files start with "load_".
        /// </summary>
        string Dat(params string[] rows) => Write("load.dat", string.Join("\r\n", rows.Select(r => Q + r.Replace("|", Q + D + Q) + Q)) + "\r\n");

        static string Run(params string[] args)
        {
            // Each argument is wrapped in double quotes so paths with spaces stay one argument.
            // Embedded quotes are not escaped.
            var start = new ProcessStartInfo("mono", string.Join(" ", new[] { Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RelativityClient.exe") }.Concat(args).Select(a => "\"" + a + "\"")))
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            // MONO_IOMAP=all lets Mono resolve the backslash paths written in the load files, such
            // as natives\A1.pdf, on a Unix file system.
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process process = Process.Start(start))
            {
                // Standard output and standard error are concatenated in that order. Callers
                // search the combined text.
                string output = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
                process.WaitForExit();
                return output;
            }
        }

        /// <summary>
        /// Fixed argument order: command, store URL, credentials, mapping, settings, load file,
        /// workspace 1000001, folder 1003697 (P4 finds it as FolderArtifactId), thread count, then
        /// "60" and "0".
        /// </summary>
        string Import(string mapping, string settings, string loadFile, string threads) =>
            Run("import", new Uri(Path.Combine(dir, "store")).AbsoluteUri, "jsmith", "Secret1234", mapping, settings, loadFile, "1000001", "1003697", threads, "60", "0");

        /// <summary>
        /// Throws if the tool did not write the document, so a missing file fails the test here.
        /// </summary>
        JObject Doc(string id) => JObject.Parse(File.ReadAllText(Path.Combine(Ws, "documents", id + ".json")));

        /// <summary>
        /// Writes a prior document with only DocID and Title. The title is concatenated unescaped,
        /// so it must not contain double quotes.
        /// </summary>
        void Seed(string id, string title) => Write(Path.Combine(Ws, "documents", id + ".json"), "{ \"Fields\": { \"DocID\": \"" + id + "\", \"Title\": \"" + title + "\" } }");

        [Fact]
        public void P3_NoArguments_PrintsUsage()
        {
            Assert.Contains("usage: RelativityClient import|imageImport <URL>", Run());
        }

        [Fact]
        public void P4_DatOverTwoThreads_LoadsDocumentsNativesAndText()
        {
            Write(@"natives/A1.pdf", "pdf A1");
            Write(@"text/A1.txt", "text of A1");
            Write(@"text/A2.txt", "text of A2");
            // A2's PAGES and NATIVE are empty fields (Q Q), so only its text and folder are
            // asserted.
            string dat = Dat("BEGDOC|TITLE|PAGES|NATIVE|TEXT", @"A1|First|3|natives\A1.pdf|text\A1.txt", @"A2|Second|||text\A2.txt");
            Import(Path.Combine(dir, "mapping.json"), Settings("Append"), dat, "2");

            Assert.Equal("First", (string)Doc("A1")["Fields"]["Title"]);
            Assert.Equal("3", (string)Doc("A1")["Fields"]["Pages"]);
            Assert.Equal("text of A1", (string)Doc("A1")["Fields"]["Extracted Text"]);
            // Native holds a path relative to the workspace folder.
            Assert.Equal("pdf A1", File.ReadAllText(Path.Combine(Ws, (string)Doc("A1")["Native"])));
            Assert.Equal("text of A2", (string)Doc("A2")["Fields"]["Extracted Text"]);
            Assert.Equal(1003697, (int)Doc("A2")["FolderArtifactId"]);
        }

        [Fact]
        public void P5_CsvWithoutMapping_OverlaysByColumnNames()
        {
            Seed("A1", "Old");
            Write("n1.docx", "new native");
            Write("t1.txt", "new text");
            // The quoted "New, too" checks CSV quoting of an embedded comma. A9 is not in the
            // store, and the Overlay mode must not create it.
            string csv = Write("overlay.csv", "Item DocID,Title,ITEMPATH,TEXTPATH\r\nA1,\"New, too\",n1.docx,t1.txt\r\nA9,Missing,,\r\n");
            Import("none", Settings("Overlay"), csv, "1");

            JObject a1 = Doc("A1");
            Assert.Equal("New, too", (string)a1["Fields"]["Title"]);
            Assert.Equal("new text", (string)a1["Fields"]["Extracted Text"]);
            Assert.Equal("new native", File.ReadAllText(Path.Combine(Ws, (string)a1["Native"])));
            Assert.False(File.Exists(Path.Combine(Ws, "documents", "A9.json")));
        }

        [Fact]
        public void P4_SettingsNone_ImportsWithTheDefaultSettings()
        {
            // With "none" for both mapping and settings, the header names DocID and Title match
            // the field names directly.
            Import("none", "none", Dat("DocID|Title", "B1|Plain"), "1");

            Assert.Equal("Plain", (string)Doc("B1")["Fields"]["Title"]);
        }

        [Fact]
        public void P6_RejectedRows_AreReportedWrittenOutAndRetriedPatched()
        {
            // Expected outcome of each row: A1's 20-character title exceeds Length 10, A2's pages
            // "x" is not a number, A3's native and A4's text file do not exist, A5 already exists
            // under Append, and A6 is valid.
            Seed("A5", "Kept");
            foreach (string id in new[] { "A1", "A2", "A4" }) Write("text/" + id + ".txt", "text " + id);
            string dat = Dat("BEGDOC|TITLE|PAGES|NATIVE|TEXT",
                @"A1|Far too long a title|1||text\A1.txt", @"A2|Bad pages|x||text\A2.txt", @"A3|No native|1|natives\none.pdf|",
                @"A4|No text|1||text\none.txt", @"A5|Duplicate|1||", @"A6|Fine|2||");
            Import(Path.Combine(dir, "mapping.json"), Settings("Append"), dat, "2");

            string[] report = File.ReadAllLines(Directory.GetFiles(dir, "load_ErrorReport_2*.csv").Single());
            Assert.Equal("Line Number,Message,Identifier", report[0]);
            // Keeps only the first and last CSV field (line number, identifier) of each report
            // line. Data rows are numbered from 1 after the header.
            Assert.Equal(new[] { "1,A1", "2,A2", "3,A3", "4,A4", "5,A5" }, report.Skip(1).Select(l => l.Split(',')[0] + "," + l.Split(',').Last()).OrderBy(l => l));
            // The message field is CSV-quoted with its inner quotes doubled.
            Assert.Contains("2,\"Error in row 1, field \"\"Pages\"\". The value \"\"x\"\" is not a valid whole number.\",A2", report);
            string[] lines = File.ReadAllLines(Directory.GetFiles(dir, "load_ErrorLines_*.dat").Single());
            // The header plus the five rejected rows are exactly the DAT's first six lines, in
            // their original order.
            Assert.Equal(File.ReadAllLines(dat).Take(6), lines);

            // After the retry the patched values show: the title is cut to Length 10, pages and
            // text are blanked, and the native is dropped. A5 keeps its seeded title.
            Assert.Equal("Far too lo", (string)Doc("A1")["Fields"]["Title"]);
            Assert.Equal("", (string)Doc("A2")["Fields"]["Pages"]);
            Assert.Null((string)Doc("A3")["Native"]);
            Assert.Equal("", (string)Doc("A4")["Fields"]["Extracted Text"]);
            Assert.Equal("Kept", (string)Doc("A5")["Fields"]["Title"]);
            Assert.Equal("Fine", (string)Doc("A6")["Fields"]["Title"]);
        }

        [Fact]
        public void P7_OptImages_StripFirstPageSuffixAndReportMissingImage()
        {
            Seed("A1", "One");
            Seed("A2", "Two");
            foreach (string page in new[] { "A1_001", "A1_002", "A2" }) Write("images/" + page + ".tif", "tif " + page);
            // Y marks each document's first page. A2 claims two pages, but A2_002.tif is never
            // written, so that row must be rejected.
            string opt = Write("images.opt", "A1_001,V1,images\\A1_001.tif,Y,,,2\r\nA1_002,V1,images\\A1_002.tif,,,,\r\nA2,V1,images\\A2.tif,Y,,,2\r\nA2_002,V1,images\\A2_002.tif,,,,\r\n");
            // In the slot where Import passes the folder id, this passes 1003667, which is the
            // DocID field's Id in fields.json.
            Run("imageImport", new Uri(Path.Combine(dir, "store")).AbsoluteUri, "jsmith", "Secret1234", "none", "none", opt, "1000001", "1003667", "2", "60", "0");

            // The first page's Bates "A1_001" is stored as "A1", while the later page keeps its
            // suffix.
            Assert.Equal(new[] { "A1", "A1_002" }, Doc("A1")["Images"].Select(p => (string)p["Bates"]));
            Assert.Equal("tif A1_001", File.ReadAllText(Path.Combine(Ws, (string)Doc("A1")["Images"][0]["File"])));
            Assert.Equal(new[] { "A2" }, Doc("A2")["Images"].Select(p => (string)p["Bates"]));
            // "4" is A2_002's line in the OPT file, counted from 1 since an OPT file has no
            // header.
            Assert.StartsWith("4,One of the files specified", File.ReadAllLines(Directory.GetFiles(dir, "images_ErrorReport_2*.csv").Single())[1]);
            Assert.Equal(new[] { "A2_002,V1,images\\A2_002.tif,,,," }, File.ReadAllLines(Directory.GetFiles(dir, "images_ErrorLines_*.opt").Single()));
        }

        [Fact]
        public void UnknownWorkspace_IsReportedAsFatalError()
        {
            // Workspace 999 has no folder under the store.
            string output = Run("import", new Uri(Path.Combine(dir, "store")).AbsoluteUri, "jsmith", "Secret1234", "none", Settings("Append"), Dat("DocID", "A1"), "999", "0", "1", "60", "0");
            Assert.Contains("exception: [thread 1] System.InvalidOperationException: Workspace 999 does not exist", output);
        }

        [Theory]
        [InlineData("The input value from the Title source field has a length of 6 character(s). This exceeds the limit for the Title destination field, which is currently set to 4 character(s)", "Title", "Titl")]
        [InlineData("The maximum length of the \"Title\" field is currently set to 4 character(s)", "Title", "Titl")]
        [InlineData("Error in row 1, field \"Pages\". The value is not valid", "Pages", "")]
        [InlineData("The extracted text file specified does not exist", "Extracted Text", "")]
        [InlineData("One of the files specified for this document does not exist", "File", "")]
        public void OnError_PatchesTheRowAndQueuesItForRetry(string message, string column, string patched)
        {
            // The handler is built with hand-made state, so no process or store is involved.
            var table = new DataTable();
            foreach (string name in new[] { "DocID", "Title", "Pages", "File", "Extracted Text" }) table.Columns.Add(name);
            table.Rows.Add("A1", "Title1", "x", "a.pdf", "a.txt");
            var retriable = new Dictionary<int, DataRow>();
            var report = new StringWriter();
            var handler = new Fentaza.Relativity.Client.EventHandler
            {
                dataTable = table, tableLineIdToLoadfileLineId = new List<int> { 6 }, loadfileErrorReportTextWriter = report,
                loadfileLineIdsWithErrors = new HashSet<int>(), loadfileLineErrorColumns = new Dictionary<int, HashSet<int>>(), retriableRows = retriable,
            };
            // Trace: Line Number 1 selects table row 0, whose load-file id 6 is reported as 7 in
            // the report, retriableRows and loadfileLineIdsWithErrors.
            handler.ImportJobOnError(new Hashtable { { "Line Number", 1 }, { "Message", message }, { "Identifier", "A1" } });

            // Each message selects the column to patch. Length messages truncate to the stated
            // limit (4 gives "Titl"), and the others clear the value.
            Assert.Equal(patched, table.Rows[0][column]);
            Assert.Same(table.Rows[0], retriable[7]);
            Assert.Contains(7, handler.loadfileLineIdsWithErrors);
            Assert.StartsWith("7,", report.ToString());
        }

        [Fact]
        public void OnError_WithoutALineNumber_IsReportedAndPatchesNothing()
        {
            var table = new DataTable();
            table.Columns.Add("DocID");
            table.Rows.Add("A1");
            var retriable = new Dictionary<int, DataRow>();
            var report = new StringWriter();
            var handler = new Fentaza.Relativity.Client.EventHandler
            {
                dataTable = table, tableLineIdToLoadfileLineId = new List<int> { 0 }, loadfileErrorReportTextWriter = report,
                loadfileLineIdsWithErrors = new HashSet<int>(), loadfileLineErrorColumns = new Dictionary<int, HashSet<int>>(), retriableRows = retriable,
            };
            handler.ImportJobOnError(new Hashtable { { "Message", "The extracted text file specified does not exist" }, { "Identifier", "A1" } });

            // Without a line number the report line starts with an empty field, and nothing is
            // patched or queued.
            Assert.Equal(",The extracted text file specified does not exist,A1", report.ToString().Trim());
            Assert.Empty(retriable);
            Assert.Empty(handler.loadfileLineIdsWithErrors);
        }
    }
}
