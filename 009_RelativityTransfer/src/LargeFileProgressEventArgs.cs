namespace Relativity.Transfer
{
    using System;

    /// <summary>
    /// The large file progress event.
    /// </summary>
    public class LargeFileProgressEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LargeFileProgressEventArgs"/> class.
        /// </summary>
        /// <param name="path">The transfer path object.</param>
        /// <param name="totalTransferredBytes">The total transferred bytes.</param>
        /// <param name="totalBytes">The total bytes.</param>
        /// <param name="progress">The progress.</param>
        public LargeFileProgressEventArgs(TransferPath path, long totalTransferredBytes, long totalBytes, double progress)
        {
            // This overload leaves ChunkNumber at 0. Reports built with it are therefore never
            // published by LargeFileProgress.
            if (path == null)
            {
                throw new ArgumentNullException(nameof(path));
            }

            this.Path = path;
            this.TotalBytes = totalBytes;
            this.TotalTransferredBytes = totalTransferredBytes;
            this.Progress = progress;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LargeFileProgressEventArgs"/> class.
        /// </summary>
        /// <param name="path">The transfer path object.</param>
        /// <param name="totalTransferredBytes">The total transferred bytes.</param>
        /// <param name="totalBytes">The total bytes.</param>
        /// <param name="chunkNumber">The chunk number.</param>
        /// <param name="totalChunks">The total chunks.</param>
        public LargeFileProgressEventArgs(TransferPath path, long totalTransferredBytes, long totalBytes, int chunkNumber, int totalChunks)
        {
            if (path == null)
            {
                throw new ArgumentNullException(nameof(path));
            }

            this.Path = path;
            this.ChunkNumber = chunkNumber;
            this.TotalChunks = totalChunks;
            this.TotalTransferredBytes = totalTransferredBytes;
            this.TotalBytes = totalBytes;

            // Zero total chunks means there is nothing to divide by yet, so progress stays 0.
            if (this.TotalChunks == 0)
            {
                // In Wait state. Chunk returns 0 and TotalChunks 0
                this.Progress = 0;
            }
            else
            {
                // Byte-level progress is preferred. Counting by chunks is used only when the byte
                // totals are not yet known.
                if (this.TotalTransferredBytes > 0 && this.TotalBytes > 0)
                {
                    this.Progress = TransferHelper.CalculateByteLevelProgress(this.TotalBytes, this.TotalTransferredBytes);
                }
                else
                {
                    // Chunk counts are passed in the byte-count argument positions: total chunks
                    // as the total and the chunk number as the amount transferred.
                    this.Progress = TransferHelper.CalculateByteLevelProgress(this.TotalChunks, this.ChunkNumber);
                }
            }
        }

        /// <summary>
        /// Gets the transfer path object.
        /// </summary>
        public TransferPath Path { get; }

        /// <summary>
        /// Gets the chunk number.
        /// </summary>
        public int ChunkNumber { get; }

        /// <summary>
        /// Gets the progress.
        /// </summary>
        public double Progress { get; }

        /// <summary>
        /// Gets the total bytes.
        /// </summary>
        public long TotalBytes { get; }

        /// <summary>
        /// Gets the total chunks.
        /// </summary>
        public int TotalChunks { get; }

        /// <summary>
        /// Gets the total transferred bytes.
        /// </summary>
        public long TotalTransferredBytes { get; }
    }
}
