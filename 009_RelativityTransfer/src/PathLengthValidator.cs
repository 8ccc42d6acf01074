/*
 * Checks transfer paths against the transfer client's maximum supported path length, either as a
 * single TransferPath or as a batch of search paths plus one target path. For a single
 * TransferPath, the source path is tested first, then a target path built from the target folder
 * and a file name; the first failure goes to CreateErrorResult. That method consults the global
 * SkipTooLongPaths setting: when it is on, a too-long path produces a non-Ok result and a warning
 * log; otherwise it produces an error log and a PathTooLongException. The batch overload has no
 * skip mode and throws on the first too-long non-empty path.
 */
namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    using Relativity.Transfer.Resources;

    internal class PathLengthValidator : IPathValidator
    {
        private const int MAX_LOG_STRING_LENGTH = 200;

        private readonly ClientLimits clientLimits;

        private readonly IFileSystemService fileSystemService;

        private readonly ITransferLog logger;

        public PathLengthValidator(ClientLimits clientLimits, IFileSystemService fileSystemService, ITransferLog log)
        {
            this.fileSystemService = fileSystemService;
            this.clientLimits = clientLimits;
            this.logger = log;
        }

        /// <summary>
        ///     Validate if the transfer path doesn't exceed maximum length.
        /// </summary>
        public PathValidationResult Validate(TransferPath transferPath)
        {
            if (transferPath == null)
            {
                throw new ArgumentNullException(nameof(transferPath));
            }

            // The source is checked before the target is resolved, so a too-long source ends
            // validation without any call into the file system service.
            if (!this.IsPathValid(transferPath.SourcePath))
            {
                return this.CreateErrorResult(transferPath, transferPath.SourcePath, PathValidationStatus.SourcePathTooLong);
            }

            string targetPath = this.ResolveTargetPath(transferPath);
            if (!this.IsPathValid(targetPath))
            {
                return this.CreateErrorResult(transferPath, targetPath, PathValidationStatus.TargetPathToLong);
            }


            return PathValidationResult.Ok(transferPath);
        }

        /// <summary>
        /// Validates if the paths don't exceed the maximum path length
        /// </summary>
        public void Validate(IEnumerable<string> searchPaths, string targetPath)
        {
            // Copying into a new list lets the target be appended without altering the caller's
            // sequence. Null or empty entries, including a null target, are skipped rather than
            // checked.
            List<string> allpaths = searchPaths.ToList();
            allpaths.Add(targetPath);
            foreach (string path in allpaths)
            {
                if (!string.IsNullOrEmpty(path) && !this.IsPathValid(path))
                {
                    this.logger.LogError(
                        CoreStrings.TransferPathProvidedTooLongExceptionMessage,
                        path.Truncate(MAX_LOG_STRING_LENGTH),
                        path.Length,
                        this.clientLimits.MaxSupportedPathLength,
                        LogRedaction.OnPositions(0));

                    throw new PathTooLongException(this.CreateErrorMessage(path.Length));
                }
            }
        }

        private PathValidationResult CreateErrorResult(
            TransferPath transferPath,
            string validatedPath,
            PathValidationStatus errorStatus)
        {
            var errorMessage = this.CreateErrorMessage(validatedPath.Length);
            // A non-Ok result lets PathValidationProvider stop at this validator and hand the
            // failure back, so the caller can skip the path instead of aborting.
            if (GlobalSettings.Instance.SkipTooLongPaths)
            {
                // The truncated path is the first format argument, and position 0 is the one
                // marked for redaction.
                this.logger.LogWarning(
                    CoreStrings.TransferPathProvidedTooLongExceptionMessage,
                    validatedPath.Truncate(MAX_LOG_STRING_LENGTH),
                    validatedPath.Length,
                    this.clientLimits.MaxSupportedPathLength,
                    LogRedaction.OnPositions(0));
                return PathValidationResult.Error(transferPath, errorStatus, errorMessage);
            }

            this.logger.LogError(
                CoreStrings.TransferPathProvidedTooLongExceptionMessage,
                validatedPath.Truncate(MAX_LOG_STRING_LENGTH),
                validatedPath.Length,
                this.clientLimits.MaxSupportedPathLength,
                LogRedaction.OnPositions(0));
            throw new PathTooLongException(errorMessage);
        }

        private bool IsPathValid(string path)
        {
            // The limit is inclusive: with a limit of 260, a 260-character path passes and a
            // 261-character path fails.
            if (path.Length <= this.clientLimits.MaxSupportedPathLength)
            {
                return true;
            }

            return false;
        }

        private string CreateErrorMessage(int pathLength)
        {
            return
                $"The transfer path is too long. The path length is {pathLength} but the maximum supported path length for the transfer client is {this.clientLimits.MaxSupportedPathLength}. Check logs for more details";
        }

        private string ResolveTargetPath(TransferPath transferPath)
        {
            string fileName;
            // An explicit target file name wins; otherwise the source's own file name is reused.
            // For example, target folder "out" and source "in/a.txt" give "a.txt" combined with
            // "out".
            if (!string.IsNullOrEmpty(transferPath.TargetFileName))
            {
                fileName = transferPath.TargetFileName;
            }
            else
            {
                fileName = this.fileSystemService.GetFileName(transferPath.SourcePath);
            }

            // With no target folder, only the file name's length is compared against the limit.
            if (string.IsNullOrEmpty(transferPath.TargetPath))
            {
                return fileName;
            }

            return this.fileSystemService.Combine(transferPath.TargetPath, fileName);
        }
    }
}
