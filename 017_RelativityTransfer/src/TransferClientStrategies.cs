namespace Relativity.Transfer
{
	/// <summary>
	/// Well known transfer client strategies.
	/// </summary>
	public static class TransferClientStrategies
	{
		/// <summary>
		/// Default well known Transfer client strategy:
		/// 1st preference: Aspera,
		/// 2nd preference: FileShare,
		/// 3rd preference: Http
		/// </summary>
		public static ITransferClientStrategy DefaultStrategy => new TransferClientStrategy(); // use default preference
	}
}
