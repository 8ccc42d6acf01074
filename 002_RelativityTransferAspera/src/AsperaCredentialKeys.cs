namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Represents authorization data that will be passed to SDK.
	/// </summary>
	public static class AsperaCredentialKeys
	{
		/// <summary>
		/// The main URL key for the Aspera provider.
		/// </summary>
		public const string AsperaUrlKey = "url";

		/// <summary>
		/// The user name key for the Aspera provider.
		/// </summary>
		public const string AsperaAccountNameKey = "accountName";

		/// <summary>
		/// The password key for the Aspera provider.
		/// </summary>
		public const string AsperaAccountPasswordKey = "accountPassword";
	}
}
