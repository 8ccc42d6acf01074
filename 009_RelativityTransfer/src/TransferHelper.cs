using System;
using System.IO;

namespace Relativity.Transfer
{
    /// <summary>
    /// Static helper methods used throughout the transfer client.
    /// </summary>
    internal static class TransferHelper
    {
        private const string RelativityTransferFolder = "Relativity-Transfer";

        /// <summary>
        /// Calculates the transfer file level progress.
        /// </summary>
        /// <param name="totalSourcePaths">The total source paths.</param>
        /// <param name="totalTransferredFiles">The total transferred files.</param>
        /// <param name="totalFailedFiles">The total failed files.</param>
        /// <returns>The transfer progress as a percentage between 0 and 100.</returns>
        public static double CalculateFileLevelProgress(long totalSourcePaths, long totalTransferredFiles, long totalFailedFiles)
        {
            // Progress stays 0 until at least one file has transferred, even if some have already
            // failed. For example, 3 transferred and 1 failed out of 8 gives 50.
            if (totalTransferredFiles > 0 && totalSourcePaths > 0)
            {
                // The cap at 100 covers totals that grow past the source count, as on retries.
                return Math.Min(((totalTransferredFiles + (double)totalFailedFiles) / totalSourcePaths) * 100.0, 100.0);
            }

            return 0;
        }

        /// <summary>
        /// Calculates the transfer byte level progress.
        /// </summary>
        /// <param name="totalSourceBytes">The total source bytes.</param>
        /// <param name="totalTransferredBytes">The total transferred bytes.</param>
        /// <returns>The transfer progress as a percentage between 0 and 100.</returns>
        public static double CalculateByteLevelProgress(long totalSourceBytes, long totalTransferredBytes)
        {
            // For example, 512 of 2048 bytes gives 25; a zero or negative total gives 0 rather
            // than dividing by zero.
            if (totalTransferredBytes > 0 && totalSourceBytes > 0)
            {
                return Math.Min((totalTransferredBytes / (double)totalSourceBytes) * 100.0, 100.0);
            }

            return 0;
        }

        /// <summary>
        /// Calculates the transfer rate specified in Mbps.
        /// </summary>
        /// <param name="totalTransferredBytes">The total transferred bytes.</param>
        /// <param name="totalSeconds">The total time elapsed in seconds.</param>
        /// <returns>The transfer rate in Mbps if greater than 0; otherwise 0.</returns>
        public static double CalculateTransferRateMbps(long totalTransferredBytes, double totalSeconds)
        {
            // A zero or negative elapsed time gives 0 instead of infinity or NaN.
            if (totalSeconds <= 0)
            {
                return 0d;
            }

            // Bytes are converted to bits and then divided by 1024 * 1024. For example, 10,485,760
            // bytes in 10 seconds gives 8.
            return (totalTransferredBytes * 8.0) / (1024.0 * 1024.0) / totalSeconds;
        }

        /// <summary>
        /// Creates the root application directory.
        /// </summary>
        /// <returns>The path to the newly create root application directory.</returns>
        public static string CreateAppDataRootDirectory()
        {
            string result = Path.Combine(Path.GetTempPath(), RelativityTransferFolder);
            if (Directory.Exists(result) == false)
            {
                Directory.CreateDirectory(result);
            }

            return result;
        }

        /// <summary>
        /// Creates the transfer log directory.
        /// </summary>
        /// <param name="log">The transfer log.</param>
        /// <param name="fileSystemService">The transfer file system service.</param>
        /// <param name="transferLogDirectory">The location where to create the transfer log directory.</param>
        /// <param name="logFolder">The name of the transfer log folder. This will be located inside the transfer log directory.</param>
        /// <returns>The path to the newly create transfer job log directory if succeeded; otherwise empty string.</returns>
        public static string CreateTransferLogDirectory(ITransferLog log, IFileSystemService fileSystemService, string transferLogDirectory, string logFolder)
        {
            try
            {
                // Environment variables are expanded first, so a setting that expands to blank or
                // whitespace also falls back to the temp folder.
                transferLogDirectory = Environment.ExpandEnvironmentVariables(transferLogDirectory);
                if (string.IsNullOrWhiteSpace(transferLogDirectory))
                {
                    transferLogDirectory = TransferHelper.CreateAppDataRootDirectory();
                }

                transferLogDirectory = fileSystemService.Combine(transferLogDirectory, logFolder);
                if (!string.IsNullOrEmpty(transferLogDirectory) && !fileSystemService.DirectoryExists(transferLogDirectory))
                {
                    fileSystemService.CreateDirectory(transferLogDirectory);
                }

                return transferLogDirectory;
            }
            catch (Exception e)
            {
                // Non-fatal failures are logged and reported as an empty string, so callers must
                // handle the empty result.
                if (ExceptionHelper.IsFatalException(e))
                {
                    throw;
                }

                log.LogError(e, "Failed to create the transfer log directory.");
                return string.Empty;
            }
        }

        /// <summary>
        /// Calculates the total chunks.
        /// </summary>
        /// <param name="totalRequestBytes">The total request bytes.</param>
        /// <param name="chunkSize">Size of the chunk.</param>
        /// <returns>The total chunks.</returns>
        public static int CalculateTotalChunks(long totalRequestBytes, long chunkSize)
        {
            // A zero size or zero chunk length counts as one chunk, which also avoids dividing by
            // zero.
            if (totalRequestBytes == 0 || chunkSize == 0)
            {
                return 1;
            }

            // The count rounds up and is capped at int.MaxValue. For example, 10 bytes in chunks
            // of 4 gives 3.
            return Convert.ToInt32(Math.Min(Convert.ToInt64(Math.Ceiling((totalRequestBytes / (double)chunkSize))), int.MaxValue));
        }
    }
}
