/*
 * An exception that carries a file share operation error code. The code is written to
 * serialization data as an int under the property name and read back from it. GetObjectData and
 * the serialization constructor must use the same key.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Runtime.Serialization;

	using Dto;

	[Serializable]
	internal class FileShareException : Exception
	{
		public FileShareOperationErrorCode FileShareOperationErrorCode { get; }

		public FileShareException(FileShareOperationErrorCode fileShareOperationErrorCode, string message)
			: base(message)
		{
			FileShareOperationErrorCode = fileShareOperationErrorCode;
		}

		public FileShareException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			FileShareOperationErrorCode = (FileShareOperationErrorCode)info.GetInt32(nameof(FileShareOperationErrorCode));
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue(nameof(FileShareOperationErrorCode), (int)FileShareOperationErrorCode, typeof(int));
		}
	}
}
