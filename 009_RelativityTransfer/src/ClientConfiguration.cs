namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Net;
	using System.Reflection;
	using System.Runtime.Serialization;

	/// <summary>
	/// The settings of a transfer client, kept as a dictionary under the keys of
	/// <see cref="ClientConfigurationKeys"/>; the clients' configurations derive from it and add their own keys.
	/// </summary>
	[Serializable]
	public class ClientConfiguration : Dictionary<string, object>
	{
		public const bool DefaultBadPathErrorsRetry = false;

		public const string DefaultBcpRootFolder = "BCPPath";

		public const WellKnownTransferClient DefaultClient = WellKnownTransferClient.Unassigned;

		public static readonly Guid DefaultClientId = Guid.Empty;

		public const bool DefaultFileNotFoundErrorsDisabled = false;

		public const bool DefaultFileNotFoundErrorsRetry = true;

		public const int DefaultFileSystemChunkSize = 1048576;

		public const FileTransferHint DefaultFileTransferHint = FileTransferHint.Natives;

		public const int DefaultHttpChunkSize = 1048576;

		public const double DefaultHttpTimeoutSeconds = 300;

		public const int DefaultMaxHttpRetryAttempts = 5;

		public const int DefaultMaxJobParallelism = 10;

		public const int DefaultMaxJobRetryAttempts = 3;

		public const int DefaultMinDataRateMbps = 0;

		public const bool DefaultOverwriteFiles = true;

		public const bool DefaultPermissionErrorsRetry = false;

		public const bool DefaultPreserveDates = true;

		public const bool DefaultSavingMemoryMode = false;

		public const string DefaultSupportCheckPath = null;

		public const int DefaultTargetDataRateMbps = 100;

		public const bool DefaultTransferEmptyDirectories = false;

		public const string DefaultTransferLogDirectory = "";

		public const bool DefaultUseLegacyWebApi = false;

		public const bool DefaultValidateSourcePaths = true;

		/// <summary>
		/// The key under which a job's memory-saving pre-calculation of its size is kept.
		/// </summary>
		private const string PreCalculateJobSizeKey = "pre-calculate-job-size";

		public ClientConfiguration()
		{
			this.Initialize(true);
		}

		public ClientConfiguration(IDictionary<string, object> properties)
			: base(properties ?? throw new ArgumentNullException(nameof(properties)))
		{
			this.Initialize(false);
		}

		/// <summary>
		/// Copies the settings and the credential, cookie container and target file share of another configuration.
		/// </summary>
		public ClientConfiguration(ClientConfiguration configuration)
			: base(configuration ?? throw new ArgumentNullException(nameof(configuration)))
		{
			this.CookieContainer = configuration.CookieContainer;
			this.Credential = configuration.Credential;
			this.TargetFileShare = configuration.TargetFileShare;
			this.Initialize(false);
		}

		protected ClientConfiguration(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.CookieContainer = new CookieContainer();
		}

		/// <summary>
		/// Gets or sets the cookies shared by the client's HTTP requests.
		/// </summary>
		public CookieContainer CookieContainer { get; set; }

		/// <summary>
		/// Gets or sets the credential of the transfer target, when the client needs one.
		/// </summary>
		public Credential Credential { get; set; }

		/// <summary>
		/// Gets or sets the file share the transfer goes to, when it is given instead of looked up.
		/// </summary>
		public RelativityFileShareBase TargetFileShare { get; set; }

		/// <summary>
		/// Gets or sets whether a job calculates its total size before the transfer starts.
		/// </summary>
		public bool PreCalculateJobSize
		{
			get { return this.GetBooleanValue(PreCalculateJobSizeKey, false); }
			set { this[PreCalculateJobSizeKey] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.BadPathErrorsRetry, "Retries the paths that fail with a bad path error.", DefaultBadPathErrorsRetry)]
		public bool BadPathErrorsRetry
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.BadPathErrorsRetry, DefaultBadPathErrorsRetry); }
			set { this[ClientConfigurationKeys.BadPathErrorsRetry] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.BcpRootFolder, "The bulk-load (BCP) folder under the file share.", DefaultBcpRootFolder)]
		public string BcpRootFolder
		{
			get { return this.GetStringValue(ClientConfigurationKeys.BcpRootFolder, DefaultBcpRootFolder); }
			set { this[ClientConfigurationKeys.BcpRootFolder] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.Client, "The transfer client the configuration is for.", DefaultClient)]
		public WellKnownTransferClient Client
		{
			get { return this.GetEnumValue(ClientConfigurationKeys.Client, DefaultClient); }
			set { this[ClientConfigurationKeys.Client] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.ClientId, "The identifier of the transfer client the configuration is for.")]
		public Guid ClientId
		{
			get { return this.GetNullableGuidValue(ClientConfigurationKeys.ClientId, DefaultClientId).Value; }
			set { this[ClientConfigurationKeys.ClientId] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.FileNotFoundErrorsDisabled, "Treats missing source files as warnings instead of errors.", DefaultFileNotFoundErrorsDisabled)]
		public bool FileNotFoundErrorsDisabled
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.FileNotFoundErrorsDisabled, DefaultFileNotFoundErrorsDisabled); }
			set { this[ClientConfigurationKeys.FileNotFoundErrorsDisabled] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.FileNotFoundErrorsRetry, "Retries the paths whose source file is not found.", DefaultFileNotFoundErrorsRetry)]
		public bool FileNotFoundErrorsRetry
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.FileNotFoundErrorsRetry, DefaultFileNotFoundErrorsRetry); }
			set { this[ClientConfigurationKeys.FileNotFoundErrorsRetry] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.FileSystemChunkSize, "The file system buffer size in bytes.", DefaultFileSystemChunkSize)]
		public int FileSystemChunkSize
		{
			get { return this.GetInt32Value(ClientConfigurationKeys.FileSystemChunkSize, DefaultFileSystemChunkSize); }
			set { this[ClientConfigurationKeys.FileSystemChunkSize] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.FileTransferHint, "What is transferred: natives or bulk-load files.", DefaultFileTransferHint)]
		public FileTransferHint FileTransferHint
		{
			get { return this.GetEnumValue(ClientConfigurationKeys.FileTransferHint, DefaultFileTransferHint); }
			set { this[ClientConfigurationKeys.FileTransferHint] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.HttpChunkSize, "The HTTP buffer size in bytes.", DefaultHttpChunkSize)]
		public int HttpChunkSize
		{
			get { return this.GetInt32Value(ClientConfigurationKeys.HttpChunkSize, DefaultHttpChunkSize); }
			set { this[ClientConfigurationKeys.HttpChunkSize] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.HttpTimeoutSeconds, "The HTTP request time-out in seconds.", DefaultHttpTimeoutSeconds)]
		public double HttpTimeoutSeconds
		{
			get { return this.GetDoubleValue(ClientConfigurationKeys.HttpTimeoutSeconds, DefaultHttpTimeoutSeconds); }
			set { this[ClientConfigurationKeys.HttpTimeoutSeconds] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.MaxHttpRetryAttempts, "How many times an HTTP request is retried after a transient failure.", DefaultMaxHttpRetryAttempts)]
		public int MaxHttpRetryAttempts
		{
			get { return this.GetInt32Value(ClientConfigurationKeys.MaxHttpRetryAttempts, DefaultMaxHttpRetryAttempts); }
			set { this[ClientConfigurationKeys.MaxHttpRetryAttempts] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.MaxJobParallelism, "The most paths transferred at the same time.", DefaultMaxJobParallelism)]
		public int MaxJobParallelism
		{
			get { return this.GetInt32Value(ClientConfigurationKeys.MaxJobParallelism, DefaultMaxJobParallelism); }
			set { this[ClientConfigurationKeys.MaxJobParallelism] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.MaxJobRetryAttempts, "How many times a job is retried.", DefaultMaxJobRetryAttempts)]
		public int MaxJobRetryAttempts
		{
			get { return this.GetInt32Value(ClientConfigurationKeys.MaxJobRetryAttempts, DefaultMaxJobRetryAttempts); }
			set { this[ClientConfigurationKeys.MaxJobRetryAttempts] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.MinDataRateMbps, "The minimum data rate in Mbps.", DefaultMinDataRateMbps)]
		public int MinDataRateMbps
		{
			get { return this.GetInt32Value(ClientConfigurationKeys.MinDataRateMbps, DefaultMinDataRateMbps); }
			set { this[ClientConfigurationKeys.MinDataRateMbps] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.OverwriteFiles, "Overwrites a target file that exists already.", DefaultOverwriteFiles)]
		public bool OverwriteFiles
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.OverwriteFiles, DefaultOverwriteFiles); }
			set { this[ClientConfigurationKeys.OverwriteFiles] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.PermissionErrorsRetry, "Retries the paths that fail for lack of permissions.", DefaultPermissionErrorsRetry)]
		public bool PermissionErrorsRetry
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.PermissionErrorsRetry, DefaultPermissionErrorsRetry); }
			set { this[ClientConfigurationKeys.PermissionErrorsRetry] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.PreserveDates, "Keeps the source's creation, modification and access dates on the target.", DefaultPreserveDates)]
		public bool PreserveDates
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.PreserveDates, DefaultPreserveDates); }
			set { this[ClientConfigurationKeys.PreserveDates] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.SavingMemoryMode, "Keeps only counts of the transferred paths to save memory.", DefaultSavingMemoryMode)]
		public bool SavingMemoryMode
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.SavingMemoryMode, DefaultSavingMemoryMode); }
			set { this[ClientConfigurationKeys.SavingMemoryMode] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.SupportCheckPath, "A path to check before a copy; empty means no check.", DefaultSupportCheckPath)]
		public string SupportCheckPath
		{
			get { return this.GetStringValue(ClientConfigurationKeys.SupportCheckPath, DefaultSupportCheckPath); }
			set { this[ClientConfigurationKeys.SupportCheckPath] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.TargetDataRateMbps, "The target data rate in Mbps.", DefaultTargetDataRateMbps)]
		public int TargetDataRateMbps
		{
			get { return this.GetInt32Value(ClientConfigurationKeys.TargetDataRateMbps, DefaultTargetDataRateMbps); }
			set { this[ClientConfigurationKeys.TargetDataRateMbps] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.TransferEmptyDirectories, "Transfers empty directories.", DefaultTransferEmptyDirectories)]
		public bool TransferEmptyDirectories
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.TransferEmptyDirectories, DefaultTransferEmptyDirectories); }
			set { this[ClientConfigurationKeys.TransferEmptyDirectories] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.TransferLogDirectory, "The directory the client's transfer log files go to.", DefaultTransferLogDirectory)]
		public string TransferLogDirectory
		{
			get { return this.GetStringValue(ClientConfigurationKeys.TransferLogDirectory, DefaultTransferLogDirectory); }
			set { this[ClientConfigurationKeys.TransferLogDirectory] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.UseLegacyWebApi, "Talks to the server through the legacy web API instead of the REST services.", DefaultUseLegacyWebApi)]
		public bool UseLegacyWebApi
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.UseLegacyWebApi, DefaultUseLegacyWebApi); }
			set { this[ClientConfigurationKeys.UseLegacyWebApi] = value; }
		}

		[ConfigurationDoc(ClientConfigurationKeys.ValidateSourcePaths, "Checks each source path before it is transferred.", DefaultValidateSourcePaths)]
		public bool ValidateSourcePaths
		{
			get { return this.GetBooleanValue(ClientConfigurationKeys.ValidateSourcePaths, DefaultValidateSourcePaths); }
			set { this[ClientConfigurationKeys.ValidateSourcePaths] = value; }
		}

		/// <summary>
		/// Lists the documented settings of a configuration: every property carrying a <see cref="ConfigurationDocAttribute"/>.
		/// </summary>
		public static IEnumerable<ConfigurationDocItem> GetReflectedDocItems(ClientConfiguration configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			return configuration.GetType()
				.GetProperties(BindingFlags.Public | BindingFlags.Instance)
				.Select(property => property.GetCustomAttribute<ConfigurationDocAttribute>())
				.Where(attribute => attribute != null)
				.Select(attribute => new ConfigurationDocItem(attribute))
				.OrderBy(item => item.Key, StringComparer.OrdinalIgnoreCase)
				.ToList();
		}

		public void Copy(IDictionary<string, object> properties)
		{
			this.Copy(properties, true);
		}

		/// <summary>
		/// Copies the given settings into this configuration; an existing key is replaced only when overwrite is true.
		/// </summary>
		public void Copy(IDictionary<string, object> properties, bool overwrite)
		{
			if (properties == null)
			{
				throw new ArgumentNullException(nameof(properties));
			}

			// A copy of the entries is read, so a configuration can be copied into itself (a client's
			// auto-configuration copies its settings back into the configuration they came from).
			foreach (var item in properties.ToList())
			{
				if (overwrite || !this.ContainsKey(item.Key))
				{
					this[item.Key] = item.Value;
				}
			}
		}

		private void Initialize(bool overwrite)
		{
			this.CookieContainer = this.CookieContainer ?? new CookieContainer();
			var defaults = new Dictionary<string, object>
			{
				{ ClientConfigurationKeys.BadPathErrorsRetry, DefaultBadPathErrorsRetry },
				{ ClientConfigurationKeys.BcpRootFolder, DefaultBcpRootFolder },
				{ ClientConfigurationKeys.Client, DefaultClient },
				{ ClientConfigurationKeys.ClientId, DefaultClientId },
				{ ClientConfigurationKeys.FileNotFoundErrorsDisabled, DefaultFileNotFoundErrorsDisabled },
				{ ClientConfigurationKeys.FileNotFoundErrorsRetry, DefaultFileNotFoundErrorsRetry },
				{ ClientConfigurationKeys.FileSystemChunkSize, DefaultFileSystemChunkSize },
				{ ClientConfigurationKeys.FileTransferHint, DefaultFileTransferHint },
				{ ClientConfigurationKeys.HttpChunkSize, DefaultHttpChunkSize },
				{ ClientConfigurationKeys.HttpTimeoutSeconds, DefaultHttpTimeoutSeconds },
				{ ClientConfigurationKeys.MaxHttpRetryAttempts, DefaultMaxHttpRetryAttempts },
				{ ClientConfigurationKeys.MaxJobParallelism, DefaultMaxJobParallelism },
				{ ClientConfigurationKeys.MaxJobRetryAttempts, DefaultMaxJobRetryAttempts },
				{ ClientConfigurationKeys.MinDataRateMbps, DefaultMinDataRateMbps },
				{ ClientConfigurationKeys.OverwriteFiles, DefaultOverwriteFiles },
				{ ClientConfigurationKeys.PermissionErrorsRetry, DefaultPermissionErrorsRetry },
				{ ClientConfigurationKeys.PreserveDates, DefaultPreserveDates },
				{ ClientConfigurationKeys.SavingMemoryMode, DefaultSavingMemoryMode },
				{ ClientConfigurationKeys.SupportCheckPath, DefaultSupportCheckPath },
				{ ClientConfigurationKeys.TargetDataRateMbps, DefaultTargetDataRateMbps },
				{ ClientConfigurationKeys.TransferEmptyDirectories, DefaultTransferEmptyDirectories },
				{ ClientConfigurationKeys.TransferLogDirectory, DefaultTransferLogDirectory },
				{ ClientConfigurationKeys.UseLegacyWebApi, DefaultUseLegacyWebApi },
				{ ClientConfigurationKeys.ValidateSourcePaths, DefaultValidateSourcePaths },
			};

			this.Copy(defaults, overwrite);
		}
	}
}
