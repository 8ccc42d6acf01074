namespace Relativity.Transfer
{
    /// <summary>
    ///     Key names for the collection of diagnostic settings.
    /// </summary>
    internal static class DiagnosticConfigurationKeys
    {
        #region Constants

        /// <summary>
        /// Key names for diagnostic switches, read from the settings collection by these exact
        /// strings.
        /// </summary>
        public const string DeleteUploadTestFiles = "delete-upload-test-files";

        public const string DirectFileExistCheck = "direct-file-exist-check";

        public const string UploadValidation = "upload-validation";

        #endregion Constants
    }
}
