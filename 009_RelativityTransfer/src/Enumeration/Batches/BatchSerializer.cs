/*
 * Turns a buffer of enumerated nodes into transfer path records and writes them through
 * IFileSerializer as one batch file named transfer-batch-N.json in the serialization directory.
 * TransferPathFactory turns each node into a TransferPath, which is then converted to a DTO. The
 * file and byte counts come from the buffer, and the minimum and maximum source path ids come from
 * the converted paths. The returned SerializedBatch mirrors that summary and adds the file's full
 * path.
 */
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Relativity.Transfer.Dto;

namespace Relativity.Transfer.Enumeration.Batches
{
	internal class BatchSerializer
	{
		private const string _FILE_NAME_TEMPLATE = "transfer-batch-{0}.json";
		private readonly TransferPathFactory _transferPathFactory;
		private readonly BatchingParameters _parameters;
		private readonly IFileSerializer _fileSerializer;

		public BatchSerializer(BatchingParameters parameters, IFileSerializer fileSerializer)
		{
			_parameters = parameters;
			_fileSerializer = fileSerializer;
			_transferPathFactory = new TransferPathFactory(_parameters.TransferPathParameters);
		}

		public SerializedBatch SerializeBatch(BatchNodesBuffer buffer, int batchNumber, long totalFiles)
		{
			// Numbering continues from totalFiles: with totalFiles 100, the first node in this
			// buffer gets order 100 and the third gets 102.
			List<TransferPathDto> paths = buffer
				.GetNodes()
				.Select((node, index) =>
					_transferPathFactory.Create(
						node,
						_parameters.SourceRootDirectory,
						_parameters.TransferPathParameters.TransferDirection,
						totalFiles + index)).Select(TransferPathDto.ConvertToDto).ToList();

			var batchId = batchNumber;
			string serializationFileName = GetBatchFileName(batchId);

			// Holds the full file path, which is the directory's absolute path joined with the
			// batch file name.
			string serializationDirectory = Path.Combine(_parameters.BatchSerializationDirectory.AbsolutePath, serializationFileName);

			// An empty buffer gives 0 for both the minimum and the maximum, and a null
			// SourcePathId counts as 0. LocalPaths is true only for uploads, and TotalBatchCount
			// takes this batch's own number.
			SerializedPathsBatchDto serializedPathsBatch = new SerializedPathsBatchDto
			{
				BatchNumber = batchId,
				LocalPaths = _parameters.TransferPathParameters.TransferDirection == TransferDirection.Upload,
				MinSourcePathId = paths.Count > 0 ? paths.Min(x => x.SourcePathId ?? 0) : 0,
				MaxSourcePathId = paths.Count > 0 ? paths.Max(x => x.SourcePathId ?? 0) : 0,
				TotalBatchCount = batchId,
				TotalByteCount = buffer.CurrentBatchBytesSize,
				TotalDirectoryCount = buffer.DirectoriesInCurrentBatch,
				TotalFileCount = buffer.FilesInCurrentBatch,
			};

			serializedPathsBatch.Paths.AddRange(paths);

			_fileSerializer.Serialize(serializedPathsBatch, serializationDirectory);

			return new SerializedBatch()
			{
				BatchNumber = serializedPathsBatch.BatchNumber,
				File = serializationDirectory,
				LocalPaths = serializedPathsBatch.LocalPaths,
				MinSourcePathId = serializedPathsBatch.MinSourcePathId,
				MaxSourcePathId = serializedPathsBatch.MaxSourcePathId,
				TotalBatchCount = batchId,
				TotalByteCount = serializedPathsBatch.TotalByteCount,
				TotalDirectoryCount = serializedPathsBatch.TotalDirectoryCount,
				TotalFileCount = serializedPathsBatch.TotalFileCount
			};
		}

		private static string GetBatchFileName(int batchNumber)
		{
			return string.Format(CultureInfo.InvariantCulture, _FILE_NAME_TEMPLATE, batchNumber);
		}
	}
}
