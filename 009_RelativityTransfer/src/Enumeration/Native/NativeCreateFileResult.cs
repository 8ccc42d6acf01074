namespace Relativity.Transfer.Enumeration.Native
{
	internal class NativeCreateFileResult
	{
		public NativeCreateFileResult(SafeFindHandle handle, int errorCode)
		{
			this.Handle = handle;
			this.ErrorCode = errorCode;
		}

		internal SafeFindHandle Handle { get; }

		internal int ErrorCode { get; }
	}
}
