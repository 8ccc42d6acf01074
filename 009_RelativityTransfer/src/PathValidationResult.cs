namespace Relativity.Transfer
{
    using Relativity.Transfer.Resources;

    /// <summary>
    /// Represents a path validation result.
    /// </summary>
    public class PathValidationResult
    {
        /// <summary>
        /// The message defaults to empty rather than null, so Ok results always carry an empty
        /// string.
        /// </summary>
        private PathValidationResult(PathValidationStatus status, TransferPath validatedPath, string errorMessage = "")
        {
            this.Status = status;
            this.ErrorMessage = errorMessage;
            this.ValidatedPath = validatedPath;
        }

        /// <summary>
        /// Creates not error PathValidationResult.
        /// </summary>
        /// <returns>A successful result with an empty error message.</returns>
        public static PathValidationResult Ok(TransferPath transferPath)
        {
            return new PathValidationResult(PathValidationStatus.Ok, transferPath, "");
        }

        /// <summary>
        /// Creates error result base on provided path and error
        /// </summary>
        public static PathValidationResult Error(
            TransferPath validatedPath,
            PathValidationStatus status,
            string errorMessage)
        {
            return new PathValidationResult(status, validatedPath, errorMessage);
        }

        /// <summary>
        /// Gets the error message that can be displayed to the user.
        /// </summary>
        public string ErrorMessage { get; }

        /// <summary>
        /// Gets the path that failed validation.
        /// </summary>
        public TransferPath ValidatedPath { get; }

        /// <summary>
        /// Gets the validation status.
        /// </summary>
        public PathValidationStatus Status { get; }

        /// <summary>
        /// Gets whether the status is Ok.
        /// </summary>
        public bool IsOk => this.Status.Equals(PathValidationStatus.Ok);

        /// <summary>
        /// Creates the error path describing the failed validation.
        /// </summary>
        public ErrorPath CreatesErrorPath()
        {
            // Reports the path that the status refers to, using the message already stored on this
            // result.
            switch (this.Status)
            {
                case PathValidationStatus.SourcePathTooLong:
                    return new ErrorPath(this.ValidatedPath.SourcePath, this.ErrorMessage);
                case PathValidationStatus.TargetPathToLong:
                    // This is the TargetPath as given (usually a directory), not the combined path
                    // with the file name that was measured.
                    return new ErrorPath(this.ValidatedPath.TargetPath, this.ErrorMessage);
                case PathValidationStatus.WrongFileType:
                    return new ErrorPath(this.ValidatedPath.SourcePath, this.ErrorMessage);
                // Ok and any status not listed land here. The whole TransferPath is described with
                // ToString and a fixed unsupported-result text replaces ErrorMessage.
                default: 
                    return new ErrorPath(this.ValidatedPath.ToString(), CoreStrings.UnsupportedValidationResult);
            }
        }
    }
}
