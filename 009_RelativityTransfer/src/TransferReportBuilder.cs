/*
 * Builds plain-text transfer reports from an ITransferResult. GetTransferReportMessage writes
 * request data, result counts, timings, rates, configuration values and host environment facts as
 * indented lines. When the result has issues, it adds two sub-lists from GetLatestTransferIssues
 * and GetUniqueTransferIssues with a wider left padding. Byte totals go through
 * ConvertToLargestByteSymbol so they print as whole numbers with a unit symbol. No state is kept
 * between calls; each method reads only its arguments and process-wide settings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Relativity.Transfer
{
    internal class TransferReportBuilder
    {
        /// <summary>
        /// Treats two issues as equal when both Code and Message match, so the unique-issues list
        /// folds repeats of the same error into one line.
        /// </summary>
        private class TransferIssueComparer : IEqualityComparer<ITransferIssue>
        {
            /// <summary>
            /// Two nulls count as equal and a single null never matches, so the member comparison
            /// below only runs on non-null issues.
            /// </summary>
            public bool Equals(ITransferIssue x, ITransferIssue y)
            {
                if (x == null && y == null)
                {
                    return true;
                }

                if (x == null || y == null)
                {
                    return false;
                }

                return x.Code == y.Code && x.Message == y.Message;
            }

            /// <summary>
            /// Mixes the Code hash, multiplied by 397, with the Message hash, so issues that Equals
            /// treats as equal get the same hash. The unchecked block lets the multiplication wrap
            /// on overflow instead of throwing.
            /// </summary>
            public int GetHashCode(ITransferIssue x)
            {
                unchecked
                {
                    return ((x.Code != null ? x.Code.GetHashCode() : x.Code.GetHashCode()) * 397) ^ (x.Message != null ? x.Message.GetHashCode() : 1);
                }
            }
        }

        /// <summary>
        /// Caps the latest-issues list; a result with 12 issues still lists only 5.
        /// </summary>
        private const int _LAST_TRANSFER_ISSUES_TO_BE_REPORTED = 5;

        /// <summary>
        /// Walks the issue list backwards from the end, so the newest issue prints first. With 7
        /// issues it prints indices 6, 5, 4, 3, 2, and with 2 issues it prints indices 1 and 0. An
        /// empty list gives an empty string.
        /// </summary>
        public static string GetLatestTransferIssues(ITransferResult result, int leftPaddingSize = 1)
        {
            int amountTransferIssues = result.Issues.Count < _LAST_TRANSFER_ISSUES_TO_BE_REPORTED
                ? result.Issues.Count
                : _LAST_TRANSFER_ISSUES_TO_BE_REPORTED;

            // leftPaddingSize is the number of leading spaces on each line; the report passes 10
            // to nest these lines under its own headings.
            var padding = new string(' ', leftPaddingSize);
            var issues = new StringBuilder();
            for (int i = 1; i <= amountTransferIssues; i++)
            {
                var issue = result.Issues[result.Issues.Count - i];
                issues.AppendLine(string.Format("{0}- Code: {1}, Message: {2}", padding, issue.Code, issue.Message));
            }

            return issues.ToString();
        }

        /// <summary>
        /// Keeps the first issue seen for each Code and Message pair, because a HashSet does not
        /// replace an equal element that is already stored. Lines are written in the set's
        /// enumeration order rather than in the order of result.Issues.
        /// </summary>
        public static string GetUniqueTransferIssues(ITransferResult result, int leftPaddingSize = 1)
        {
            var transferIssues = new HashSet<ITransferIssue>(new TransferIssueComparer());
            foreach (ITransferIssue item in result.Issues)
            {
                if (transferIssues.Contains(item)) continue;
                transferIssues.Add(item);
            }

            var padding = new string(' ', leftPaddingSize);
            var issues = new StringBuilder();
            foreach (var item in transferIssues)
            {
                issues.AppendLine(string.Format("{0}- Code: {1}, Message: {2}", padding, item.Code, item.Message));
            }

            return issues.ToString();
        }

        public static string GetTransferReportMessage(ITransferResult result)
        {
            // Uses the last statistics entry when there is one. Otherwise it builds a fresh
            // TransferStatistics from the request, because Last() would throw on an empty
            // collection.
            ITransferStatistics statistics =
                result.Statistics.Count == 0 ? new TransferStatistics(result.Request) : result.Statistics.Last();

            var builder = new StringBuilder("Transfer Report\n");
            builder.AppendLine("   - Request data: ");
            builder.AppendLine("      - JobID: " + result.Request.JobId);
            builder.AppendLine("      - Direction: " + result.Request.Direction);
            builder.AppendLine($"      - Batch: {result.Request.BatchNumber} of {result.Request.TotalBatchCount}");

            builder.AppendLine("   - Transfer result: ");
            builder.AppendLine($"      - Status: {result.Status}");
            builder.AppendLine($"      - Job Error Code: {statistics.JobErrorCode}");
            builder.AppendLine($"      - Job Error Message: {statistics.JobErrorMessage}");

            // Both issue sections are left out when there are no issues. Each helper's text
            // already ends in a newline, so AppendLine adds a blank line after each block.
            if (result.Issues.Count > 0)
            {
                builder.AppendLine("      - Latest issues: ");
                builder.AppendLine(GetLatestTransferIssues(result, 10));

                builder.AppendLine("      - Unique issues: ");
                builder.AppendLine(GetUniqueTransferIssues(result, 10));
            }

            // The diff is requested bytes minus transferred bytes and can be negative if more
            // bytes were moved than requested. For example, 100 requested and 80 transferred gives
            // a diff of 20.
            builder.AppendLine($"       - Total Bytes (Requested/Transferred/Diff): " 
                + $"{ConvertToLargestByteSymbol(statistics.TotalRequestBytes)}/" 
                + $"{ConvertToLargestByteSymbol(result.TotalTransferredBytes)}/" 
                + $"{ConvertToLargestByteSymbol(statistics.TotalRequestBytes - result.TotalTransferredBytes)}");

            builder.AppendLine($"       - Total Files (Requested/Transferred/Diff): "
                 + $"{statistics.TotalRequestFiles}/"
                 + $"{result.TotalTransferredFiles}/"
                 + $"{statistics.TotalRequestFiles - result.TotalTransferredFiles}");

            builder.AppendLine($"       - TotalBadPathErrors: {result.TotalBadPathErrors}");
            builder.AppendLine($"       - TotalFilePermissionErrors: {result.TotalFilePermissionErrors}");
            builder.AppendLine($"       - TotalFilesNotFound: {result.TotalFilesNotFound}");

            builder.AppendLine($"       - StartTime: {result.StartTime}");
            builder.AppendLine($"       - EndTime: {result.EndTime}");
            builder.AppendLine($"       - Elapsed: {result.Elapsed}");
            builder.AppendLine($"       - ElapsedSeconds: {result.Elapsed.TotalSeconds}");

            builder.AppendLine($"       - JobMinDataRateMbps: {result.MinDataRateMbps}");
            builder.AppendLine($"       - JobTargetDataRateMbps: {result.TargetDataRateMbps}");
            builder.AppendLine($"       - RetryAttempts: {result.RetryCount}");

            builder.AppendLine($"       - WeightedTransferRateMbps: {statistics.TransferRateMbps}");
            builder.AppendLine($"       - AverageTransferRateMbps: {result.TransferRateMbps}");

            builder.AppendLine("       - Client: " + result.Configuration.Client);
            builder.AppendLine($"       - ClientRequestId: {result.Request.ClientRequestId}");

            builder.AppendLine("   - Configuration: ");
            builder.AppendLine($"       - ConfigurationBadPathErrorsRetry: {result.Configuration.BadPathErrorsRetry}");
            builder.AppendLine($"       - ConfigurationFileNotFoundErrorsRetry: {result.Configuration.FileNotFoundErrorsRetry}");
            builder.AppendLine("       - ConfigurationFileTransferHint: " + result.Configuration.FileTransferHint);
            builder.AppendLine($"       - ConfigurationMinDataRateMbps: {result.Configuration.MinDataRateMbps}");
            builder.AppendLine($"       - ConfigurationMaxJobParallelism: {result.Configuration.MaxJobParallelism}");
            builder.AppendLine($"       - ConfigurationMaxJobRetryAttempts: {result.Configuration.MaxJobRetryAttempts}");
            builder.AppendLine($"       - ConfigurationOverwriteFiles: {result.Configuration.OverwriteFiles}");
            builder.AppendLine($"       - ConfigurationPermissionErrorsRetry: {result.Configuration.PermissionErrorsRetry}");
            builder.AppendLine($"       - ConfigurationPreserveDates: {result.Configuration.PreserveDates}"); 
            // This line reads the process-wide GlobalSettings instance rather than
            // result.Configuration.
            builder.AppendLine($"       - ConfigurationSkipTooLongPaths: {GlobalSettings.Instance.SkipTooLongPaths}");
            builder.AppendLine($"       - ConfigurationTargetDataRateMbps: {result.Configuration.TargetDataRateMbps}");
            builder.AppendLine($"       - ConfigurationTransferEmptyDirectories: {result.Configuration.TransferEmptyDirectories}");

            builder.AppendLine("   - Environment: ");
            builder.AppendLine("       - OperatingSystem: " + Environment.OSVersion);
            builder.AppendLine("       - OperatingSystemVersion: " + Environment.OSVersion.Version);
            builder.AppendLine($"       - OperatingSystem64Bit: {Environment.Is64BitOperatingSystem}");
            builder.AppendLine($"       - Process64Bit: {Environment.Is64BitProcess}");
            builder.AppendLine($"       - ProcessorCount: {Environment.ProcessorCount}");

            return builder.ToString();
        }

        /// <summary>
        /// ByteSize picks the largest unit in which the value is at least one whole unit. Its value
        /// is then formatted with "N0", which rounds to no decimals and adds the current culture's
        /// group separators, and the symbol is upper-cased.
        /// </summary>
        internal static string ConvertToLargestByteSymbol(long bytes)
        {
            var byteSize = new ByteSize(bytes);
            return byteSize.LargestWholeNumberValue.ToString("N0") + " " + byteSize.LargestWholeNumberSymbol.ToUpper();
        }
    }
}
