namespace Relativity.Transfer.Http
{
    using System;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Represents custom data to associate with each <see cref="TransferPath"/> object.
    /// </summary>
    public sealed class HttpTransferPathData
    {
        /// <summary>
        /// The key under which the HTTP path data is stored in <see cref="TransferPath.Data"/>.
        /// </summary>
        public const string HttpTransferPathDataKey = "HttpTransferPathData";

        /// <summary>
        /// Initializes a new instance of the <see cref="HttpTransferPathData"/> class.
        /// </summary>
        public HttpTransferPathData()
        {
            // Defaults are zero ids, an empty remote fragment and a native-file export, so a new
            // instance never holds a null RemoteGuid.
            this.ArtifactId = 0;
            this.RemoteGuid = string.Empty;
            this.FileFieldArtifactId = 0;
            this.FileId = 0;
            this.LongTextFieldArtifactId = 0;
            this.ExportType = ExportType.NativeFile;
        }

        /// <summary>
        /// Gets or sets the document artifact id.
        /// </summary>
        public int ArtifactId { get; set; }

        /// <summary>
        /// Gets or sets the remote resource uri path fragment.
        /// </summary>
        public string RemoteGuid { get; set; }

        /// <summary>
        /// Gets or sets the artifact id of the file or image field.
        /// </summary>
        public int FileFieldArtifactId { get; set; }

        /// <summary>
        /// Gets or sets the file id of an individual file.
        /// </summary>
        public int FileId { get; set; }

        /// <summary>
        /// Gets or sets the artifact id of a long text field.
        /// </summary>
        public int LongTextFieldArtifactId { get; set; }

        /// <summary>
        /// Gets or sets the type of data to transfer.
        /// </summary>
        public ExportType ExportType { get; set; }

        /// <summary>
        /// Converts the <see cref="TransferPath.Data"/> to <see cref="HttpTransferPathData"/>.
        /// </summary>
        /// <param name="transferPath">
        /// The instance of <see cref="TransferPath"/>.
        /// </param>
        /// <returns>
        /// Returns <see cref="HttpTransferPathData"/> containing data for the HTTP transfer.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Incorrect analyzer: null check exists.")]
        public static HttpTransferPathData GetData(TransferPath transferPath)
        {
            // A null path is rejected. A null or missing data dictionary returns null instead, and
            // callers must handle that case.
            if (transferPath == null)
            {
                throw new ArgumentNullException(nameof(transferPath));
            }

            var data = transferPath.Data;

            if (data != null && data.ContainsKey(HttpTransferPathDataKey))
            {
                // The "as" cast yields null when the stored value under this key is not an
                // HttpTransferPathData, so a wrong type is indistinguishable from a missing entry.
                return data[HttpTransferPathDataKey] as HttpTransferPathData;
            }

            return null;
        }
    }
}
