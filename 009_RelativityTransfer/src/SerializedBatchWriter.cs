using System;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Writes the paths read from a transfer path reader into serialized batches.
	/// </summary>
	public class SerializedBatchWriter
	{
		private readonly ITransferPathReader reader;
		private readonly ITransferLog transferLog;

		/// <summary>
		/// Initializes a new instance of the <see cref="SerializedBatchWriter" /> class.
		/// </summary>
		/// <param name="reader">The transfer path reader.</param>
		/// <param name="log">The transfer log.</param>
		/// <exception cref="System.ArgumentNullException">reader cannot be null</exception>
		public SerializedBatchWriter(ITransferPathReader reader, ITransferLog log)
		{
			if (reader == null)
			{
				throw new ArgumentNullException("reader");
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			this.reader = reader;
			this.transferLog = log;
		}

		/// <summary>
		/// Reads all records and writes them into serialized batches.
		/// </summary>
		/// <param name="batchDirectory">The batch directory.</param>
		/// <param name="localPaths">if set to <c>true</c> [local paths].</param>
		/// <param name="token">The token.</param>
		/// <returns>Task.</returns>
		public Task<SerializedPathsResult> WriteAsync(string batchDirectory, bool localPaths, CancellationToken token)
		{
			// If the token is already cancelled, the task is cancelled without running the body.
			return Task.Run(() =>
				{
					var context = new PathEnumeratorContext();
					var searcher = new PathSearchStorage(context, new JsonFileSerializer(), this.transferLog, token)
					               {
						               BatchDirectory = batchDirectory,
						               LocalPaths = localPaths
					               };

					// Cancellation is checked once per record, so a slow Read call is not
					// interrupted.
					while (this.reader.Read())
					{
						token.ThrowIfCancellationRequested();

						TransferPathRecord record = this.reader.GetRecord();

						// Null records are skipped silently, but a record without a source path
						// stops the whole write.
						if (record != null)
						{
							if (string.IsNullOrEmpty(record.SourcePath))
							{
								throw new TransferException(CoreStrings.TransferPathReaderSourcePathExceptionMessage, true);
							}

							// Every record is added as a file; this writer never adds directories.
							searcher.Add(new TransferPath
							             {
								             Bytes = record.TotalBytes,
								             SourcePath = record.SourcePath,
								             SourcePathId = record.SourcePathId,
								             Tag = record.Tag,
								             TargetPath = record.TargetPath,
								             TargetFileName = record.TargetFileName,
								             PathAttributes = TransferPathAttributes.File
							             });
						}
					}

					// Save runs only after all records are read. A cancellation or exception
					// inside the loop leaves Save and the result unreached.
					searcher.Save(true);

					// Elapsed time uses local DateTime.Now against the searcher's start time.
					return new SerializedPathsResult(context.SearchPaths, searcher.SerializedPaths, searcher.PathErrors, true, DateTime.Now - searcher.StartTime);
				}, token);
		}
	}
}
