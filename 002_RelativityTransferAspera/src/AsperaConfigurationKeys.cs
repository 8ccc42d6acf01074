namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Defines framework configuration keys for Aspera.
	/// </summary>
	public static class AsperaConfigurationKeys
	{
		/// <summary>
		/// The user name key for the Aspera account user name.
		/// </summary>
		public const string AccountUserNameKey = "AsperaAccountUserName";

		/// <summary>
		/// The password key for the Aspera account user name.
		/// </summary>
		public const string AccountPasswordKey = "AsperaAccountPassword";

		/// <summary>
		/// The client ID key for the Aspera account.
		/// </summary>
		public const string ClientIdKey = "ClientId";

		/// <summary>
		/// The create directories flag.
		/// </summary>
		public const string CreateDirectoriesKey = "AsperaCreateDirectories";

		/// <summary>
		/// The point-to-point encryption cipher.
		/// </summary>
		public const string EncryptionCipherKey = "AsperaEncryptionCipher";

		/// <summary>
		///  control of FASP tracing. FASP traces written to the client/server logs are supported by IBM technical support to diagnose problems.
		/// </summary>
		public const string FaspDebugEnabledKey = "AsperaFaspDebugEnabled";

		/// <summary>
		/// The host key for the Aspera server URI.
		/// </summary>
		public const string HostKey = "AsperaHost";

		/// <summary>
		/// The maximum number of retry attempts key for the original Aspera statistics event (hoping to avoid two instances of transfer errors for files that were actually successful).
		/// </summary>
		public const string MaxNonFatalStatsRetryAttemptsKey = "AsperaMaxNonFatalStatsRetryAttempts";

		/// <summary>
		/// The metadata thread count key for the Aspera client.
		/// </summary>
		public const string MetaThreadCountKey = "AsperaMetaThreadCount";

		/// <summary>
		/// The overwrite policy key for the Aspera client.
		/// </summary>
		public const string OverwritePolicyKey = "AsperaOverwritePolicy";

		/// <summary>
		/// The partial file suffix key for the Aspera client.
		/// </summary>
		public const string PartialFileSuffixKey = "AsperaPartialFileSuffix";

		/// <summary>
		/// The policy key for the Aspera client.
		/// </summary>
		public const string PolicyKey = "AsperaPolicyKey";

		/// <summary>
		/// The read thread count key for the Aspera client.
		/// </summary>
		public const string ReadThreadCountKey = "AsperaReadThreadCount";

		/// <summary>
		///  Defines how to validate an existing transferred file when resume is enabled.
		///  none Always reject transferred data.
		///  attributes Accept transferred data only if file modification time and size match.
		///  sparse_csum Accept transferred data only if file attributes and checksum of sparse checksum blocks match.
		///  full_csum  Accept transferred data only if file attributes and checksum of entire file match.
		/// </summary>
		public const string ResumeCheckKey = "AsperaResumeCheckKey";

		/// <summary>
		/// The save before overwrite key for the Aspera client.
		/// </summary>
		public const string SaveBeforeOverwriteEnabled = "AsperaSaveBeforeOverwriteEnabled";

		/// <summary>
		/// The scan thread count key for the Aspera client.
		/// </summary>
		public const string ScanThreadCountKey = "AsperaScanThreadCount";

		/// <summary>
		/// The TCP port key for the Aspera client.
		/// </summary>
		public const string TcpPortKey = "AsperaTcpPort";

		/// <summary>
		/// The test connection destination path key for the Aspera client.
		/// </summary>
		public const string TestConnectionDestinationPathKey = "AsperaTestConnectionDestinationPath";

		/// <summary>
		/// The UDP port start range key for the Aspera client.
		/// </summary>
		public const string UdpPortStartRangeKey = "AsperaUdpPortStartRange";

		/// <summary>
		/// The UDP port end range key for the Aspera client.
		/// </summary>
		public const string UdpPortEndRangeKey = "AsperaUdpPortEndRange";

		/// <summary>
		/// The write thread count key for the Aspera client.
		/// </summary>
		public const string WriteThreadCountKey = "AsperaWriteThreadCount";
	}
}
