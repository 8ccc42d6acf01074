namespace Relativity.Transfer.Http
{
	/// <summary>
	/// Http client configuration keys.
	/// </summary>
	public static class HttpClientConfigurationKeys
	{
		/// <summary>
		/// The create directories key.
		/// </summary>
		public const string CreateDirectories = "http-create-directories";
	}
}
