using Relativity.Transfer;
namespace Relativity.Transfer.Aspera
{
	using System;
	using System.Collections.Generic;
	using System.Runtime.Serialization;
	using Relativity.Transfer.Aspera.Resources;

	/// <summary>
	/// Provides a set of properties to configure an Aspera transfer.
	/// </summary>
	[Serializable]
	public class AsperaClientConfiguration : ClientConfiguration
	{
		/// <summary>
		/// The default value for the Aspera credential cache connection check.
		/// </summary>
		public const bool DefaultConnectionCheckAsperaCredentialCacheEnable = true;

		/// <summary>
		/// The default value for the <see cref="DocRootLevels" /> property.
		/// </summary>
		public const int DefaultDocRootLevels = 1;

		/// <summary>
		/// The default value for the <see cref="HealthCheckLogMaxLine" /> property.
		/// </summary>
		public const int DefaultHealthCheckLogMaxLine = 100;

		/// <summary>
		/// The default value for the <see cref="MetaThreadCount" /> property.
		/// </summary>
		public const int DefaultMetaThreadCount = 0;

		/// <summary>
		/// The default value for the <see cref="WriteThreadCount" /> property.
		/// </summary>
		public const int DefaultWriteThreadCount = 0;

		/// <summary>
		/// The default value for the <see cref="ScanThreadCount" /> property.
		/// </summary>
		public const int DefaultScanThreadCount = 0;

		/// <summary>
		/// The default value for the <see cref="ReadThreadCount" /> property.
		/// </summary>
		public const int DefaultReadThreadCount = 0;

		/// <summary>
		/// The default value for the <see cref="CreateDirectories" /> property.
		/// </summary>
		public const bool DefaultCreateDirectories = true;

		/// <summary>
		/// The default value for the <see cref="EncryptionCipher" /> property.
		/// </summary>
		public const string DefaultEncryptionCipher = "AES_256";

		/// <summary>
		/// The default value for the <see cref="FaspDebugEnabled" /> property.
		/// </summary>
		public const bool DefaultFaspDebugEnabled = false;

		/// <summary>
		/// The default value for the maximum number of non-fatal statistics retry attempts.
		/// </summary>
		public const int DefaultMaxNonFatalStatsRetryAttempts = 5;

		/// <summary>
		/// The default value for the <see cref="OverwritePolicy" /> property.
		/// </summary>
		public const string DefaultOverwritePolicy = "ALWAYS";

		/// <summary>
		/// The default value for the <see cref="PartialFileSuffix" /> property.
		/// </summary>
		public const string DefaultPartialFileSuffix = ".partial";

		/// <summary>
		/// The default value for the <see cref="ResumeSuffix" /> property.
		/// </summary>
		public const string DefaultResumeSuffix = ".aspx";

		/// <summary>
		/// The default value for the <see cref="Policy" /> property.
		/// </summary>
		public const string DefaultPolicy = "FAIR";

		/// <summary>
		/// The default value for the <see cref="ResumeCheck" /> property.
		/// </summary>
		public const string DefaultResumeCheck = "OFF";

		/// <summary>
		/// The default value for the <see cref="SaveBeforeOverwriteEnabled" /> property.
		/// </summary>
		public const bool DefaultSaveBeforeOverwriteEnabled = false;

		/// <summary>
		/// The default value for the <see cref="TcpPort" /> property.
		/// </summary>
		public const int DefaultTcpPort = 33001;

		/// <summary>
		/// The default value for the <see cref="UdpPortStartRange" /> property.
		/// </summary>
		public const int DefaultUdpPortStartRange = 33001;

		/// <summary>
		/// The default value for the <see cref="UdpPortEndRange" /> property.
		/// </summary>
		public const int DefaultUdpPortEndRange = 33050;

		/// <summary>
		/// The default value for the <see cref="TestConnectionDestinationPath" /> property.
		/// </summary>
		public const string DefaultTestConnectionDestinationPath = "/FTA/TestConnectionResults";

		/// <summary>
		/// The default value of the <see cref="AscpClientVersion"/> property.
		/// </summary>
		public const AscpVersion DefaultAscpVersion = AscpVersion.Stable;

		/// <summary>
		/// The default value of the <see cref="UseAscp4"/> property.
		/// </summary>
		public const bool DefaultUseAscp4 = false;

		/// <summary>
		/// The default value for the <see cref="DatagramSize" /> property.
		/// </summary>
		public const int DefaultDatagramSize = 0;

		/// <summary>
		/// File Datagram Minimum allowed value.
		/// </summary>
		private const int FaspMinAllowedDatagramValue = 296;

		/// <summary>
		/// File Datagram Maximum allowed value.
		/// </summary>
		private const int FaspMaxAllowedDatagramValue = 10000;

		/// <summary>
		/// The default value for the <see cref="ReportNotOverriddenFiles" /> property.
		/// </summary>
		private const bool DefaultReportNotOverriddenFiles = false;

		/// <summary>
		/// A packet size large enough to ensure a 1492 MTU will never be exceeded.
		/// </summary>
		private const int _DEFAULT_MAXIMUM_TRANSMISSION_UNIT = 1350;

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaClientConfiguration" /> class.
		/// </summary>
		public AsperaClientConfiguration() : base()
		{
			// Every constructor except the ClientConfiguration copy and the deserializing one runs
			// Initialize; the one taking properties copies them again over the defaults.
			this.Initialize();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaClientConfiguration" /> class.
		/// </summary>
		/// <param name="properties">
		/// An <see cref="IDictionary{String, Object}"/> which can be used to initialize the <see cref="AsperaClientConfiguration"/>.
		/// </param>
		public AsperaClientConfiguration(IDictionary<string, object> properties) : base(properties)
		{
			// Initialize runs after base(properties), so the caller-supplied values are copied
			// again on top of the defaults.
			this.Initialize();
			this.Copy(properties);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaClientConfiguration" /> class.
		/// </summary>
		/// <param name="configuration">
		/// The <see cref="ClientConfiguration"/> which can be used to initialize the <see cref="AsperaClientConfiguration"/>.
		/// </param>
		public AsperaClientConfiguration(ClientConfiguration configuration) : base(configuration)
		{
			// This check runs after base(configuration) has already received the argument, so it
			// applies only if the base constructor accepts null.
			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}

			// providing a constructor for deserialization by WebApi controllers
			this.Credential = configuration.Credential;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaClientConfiguration" /> class from serialized data.
		/// </summary>
		/// <param name="info">The serialization info.</param>
		/// <param name="context">The serialization context.</param>
		protected AsperaClientConfiguration(SerializationInfo info, StreamingContext context)
		    : base(info, context)
		{
			// No Initialize here: the base dictionary restores its entries only after construction.
		}

		/// <summary>
		/// Gets or sets the Aspera account username.
		/// </summary>
		[ConfigurationDoc("aspera-account-username", description: "The optional Aspera account username." + "This should only be set when overriding the auto-configured credential. " + "This is retrieved from the workspace's default file share when the client is first initialized.")]
		public string AccountUserName
		{
			get { return this.GetStringValue("aspera-account-username", null); }
			set { this["aspera-account-username"] = value; }
		}

		/// <summary>
		/// Gets or sets the Aspera account password.
		/// </summary>
		[ConfigurationDoc("aspera-account-password", description: "The optional Aspera account password. " + "This should only be set when overriding the auto-configured credential. " + "This is retrieved from the workspace's default file share when the client is first initialized.")]
		public string AccountPassword
		{
			get { return this.GetStringValue("aspera-account-password", null); }
			set { this["aspera-account-password"] = value; }
		}

		/// <summary>
		/// Gets or sets the Aspera doc root levels.
		/// </summary>
		[ConfigurationDoc("aspera-doc-root-levels", description: "The number of levels the Aspera doc root folder is relative to the File share Resource Server UNC path. " + "This should never be changed unless the server configuration has deviated from the default.", defaultValue: DefaultDocRootLevels)]
		public int DocRootLevels
		{
			get { return this.GetInt32Value("aspera-doc-root-levels", DefaultDocRootLevels); }
			set { this["aspera-doc-root-levels"] = value; }
		}

		/// <summary>
		/// Gets or sets the maximum number of lines retrieved from the Aspera transfer log on failures.
		/// </summary>
		[ConfigurationDoc("health-check-log-max-line", description: "The maximum number of lines to retrieve from the Aspera transfer log when performing a diagnostic check.", defaultValue: DefaultHealthCheckLogMaxLine)]
		public int HealthCheckLogMaxLine
		{
			get { return this.GetInt32Value("health-check-log-max-line", DefaultHealthCheckLogMaxLine); }
			set { this["health-check-log-max-line"] = value; }
		}

		/// <summary>
		/// Gets or sets the Aspera host name.
		/// </summary>
		[ConfigurationDoc("aspera-host", description: "The optional Aspera host name." + "This should only be set when overriding the auto-configured credential. " + "This is retrieved from the workspace's default file share when the client is first initialized.")]
		public Uri Host
		{
			get { return this.GetUriValue("aspera-host", null); }
			// The value is stored as a string, and the auto-config service reads "aspera-host"
			// back with an "as string" cast.
			set { this["aspera-host"] = value == null ? null : value.ToString(); }
		}

		/// <summary>
		/// Gets or sets if Aspera should create directories when they don't exist.
		/// </summary>
		[ConfigurationDoc("aspera-create-directories", description: "Enable or disable whether to automatically create directories when they don't already exist.", defaultValue: DefaultCreateDirectories)]
		public bool CreateDirectories
		{
			get { return this.GetBooleanValue("aspera-create-directories", DefaultCreateDirectories); }
			// Booleans are stored as strings here, but some other setters store raw bool values;
			// both must be readable by GetBooleanValue.
			set { this["aspera-create-directories"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets the Aspera encryption cipher.
		/// </summary>
		[ConfigurationDoc("aspera-encryption-cipher", description: "The cipher used to encrypt all transferred data. Accepted values include: NONE|AES_128|AES_192|AES_256.", defaultValue: DefaultEncryptionCipher, choices: "NONE|AES_128|AES_192|AES_256")]
		public string EncryptionCipher
		{
			get { return this.GetStringValue("aspera-encryption-cipher", DefaultEncryptionCipher); }
			set { this["aspera-encryption-cipher"] = value; }
		}

		/// <summary>
		/// Gets or sets if Aspera should log debug information.
		/// </summary>
		[ConfigurationDoc("aspera-fasp-debug-enabled", description: "Enable or disable whether to apply debug logging to the transfer logs.", defaultValue: DefaultFaspDebugEnabled)]
		public bool FaspDebugEnabled
		{
			get { return this.GetBooleanValue("aspera-fasp-debug-enabled", DefaultFaspDebugEnabled); }
			set { this["aspera-fasp-debug-enabled"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets thread count for writing meta data.
		/// </summary>
		[ConfigurationDoc("aspera-meta-threadcount", description: "The number of threads the Aspera receiver uses to create directories or 0 byte files. " + "It takes effect on both client and server, when acting as a receiver. " + "The default of zero causes the Aspera receiver to use its internal default, which may vary by operating system. " + "This is a performance-tuning parameter for an Aspera receiver.", defaultValue: DefaultMetaThreadCount)]
		public int MetaThreadCount
		{
			get { return this.GetInt32Value("aspera-meta-threadcount", DefaultMetaThreadCount); }
			set { this["aspera-meta-threadcount"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets the overwrite policy for existing files on the target paths (DIFFERENT|ALWAYS|DIFFERENT_AND_OLDER|NEVER|OLDER).
		/// </summary>
		[ConfigurationDoc("aspera-overwrite-policy", description: "The policy that determines whether to overwrite files at the target path. " + "The transfer job will fail when this option is disabled and target paths already exist.", defaultValue: DefaultOverwritePolicy, choices: "DIFFERENT|ALWAYS|DIFFERENT_AND_OLDER|NEVER|OLDER")]
		public string OverwritePolicy
		{
			get { return this.GetStringValue("aspera-overwrite-policy", DefaultOverwritePolicy); }
			set { this["aspera-overwrite-policy"] = value; }
		}

		/// <summary>
		/// Gets or sets the partial file suffix.
		/// </summary>
		[ConfigurationDoc("aspera-partialfile-suffix", description: "The filename extension on the destination computer while the file is being transferred. " + "Once the file has been completely transferred, this filename extension is removed. " + "This must be specified when the OverwritePolicy is set.", defaultValue: DefaultPartialFileSuffix)]
		public string PartialFileSuffix
		{
			get { return this.GetStringValue("aspera-partialfile-suffix", DefaultPartialFileSuffix); }
			set { this["aspera-partialfile-suffix"] = value; }
		}

		/// <summary>
		/// Gets or sets the resume file suffix.
		/// </summary>
		[ConfigurationDoc("aspera-resume-suffix", description: "Filename extension for aspera temporary transfer file that will be created for each file, while it's being transferred. " + "Once the file has been completely transferred, this file will be removed")]
		public string ResumeSuffix
		{
			get { return this.GetStringValue("aspera-resume-suffix", DefaultResumeSuffix); }
			set { this["aspera-resume-suffix"] = value; }
		}

		/// <summary>
		/// Gets or sets the transfer rate policy (FAIR|FIXED|HIGH|LOW).
		/// </summary>
		[ConfigurationDoc("aspera-policy", description: "The default transfer rate and bandwidth policy. " + "Care must be taken when deviating from the default FAIR policy since it can cause significant transfer errors if an overly aggressive setting is used.", defaultValue: DefaultPolicy, choices: "FAIR|FIXED|HIGH|LOW")]
		public string Policy
		{
			get { return this.GetStringValue("aspera-policy", DefaultPolicy); }
			set { this["aspera-policy"] = value; }
		}

		/// <summary>
		/// Gets or sets thread count for reading data.
		/// </summary>
		[ConfigurationDoc("aspera-read-threadcount", description: "The number of threads the Aspera sender uses to read file contents from the source disk drive. " + "It takes effect on both client and server when acting as a sender. " + "The default of zero causes the Aspera sender to use its internal default, which may vary by operating system. " + "This is a performance-tuning parameter for an Aspera sender.", defaultValue: DefaultReadThreadCount)]
		public int ReadThreadCount
		{
			get { return this.GetInt32Value("aspera-read-threadcount", DefaultReadThreadCount); }
			set { this["aspera-read-threadcount"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets the policy for resuming transfers (FILE_ATTRIBUTES|FULL_CHECKSUM|OFF|SPARSE_CHECKSUM). FILE_ATTRIBUTES Retry only when the file attributes don't match. FULL_CHECKSUM Retry only when each 10GB segment is complete Retry only when re-transmission checksums don't match source file checksums). SPARSE_CHECKSUM Retry only when around 128 * 10MB chunks are complete Retry only when re-transmission checksums don't match source file checksums. OFF (default) Never retry.
		/// </summary>
		[ConfigurationDoc("aspera-resume-check", description: "The resume policy for partially transferred files. " + "When specified, retry attempts can take longer if the dataset includes a large number of small files. " + "Accepted values include: FILE_ATTRIBUTES|FULL_CHECKSUM|OFF|SPARSE_CHECKSUM.", defaultValue: DefaultResumeCheck, choices: "FILE_ATTRIBUTES|FULL_CHECKSUM|OFF|SPARSE_CHECKSUM")]
		public string ResumeCheck
		{
			get { return this.GetStringValue("aspera-resume-check", DefaultResumeCheck); }
			set { this["aspera-resume-check"] = value; }
		}

		/// <summary>
		/// Gets or sets if Aspera should save existing files before overwriting.
		/// </summary>
		[ConfigurationDoc("aspera-save-before-overwrite-enabled", description: "Enable or disable whether to modify a filename that would overwrite an existing file " + "by renaming to filename.yyyy.mm.dd.hh.mm.ss.index.ext " + "(where index is set to 1 at the beginning of each new second and incremented for each file saved in this manner during the same second) " + "in the same directory before writing the new file. File attributes are maintained in the renamed file.", defaultValue: DefaultSaveBeforeOverwriteEnabled)]
		public bool SaveBeforeOverwriteEnabled
		{
			get { return this.GetBooleanValue("aspera-save-before-overwrite-enabled", DefaultSaveBeforeOverwriteEnabled); }
			set { this["aspera-save-before-overwrite-enabled"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets thread count for scanning directories.
		/// </summary>
		[ConfigurationDoc("aspera-scan-threadcount", description: "The number of threads the Aspera sender uses to scan directory contents. " + "It takes effect on both client and server, when acting as a sender. " + "The default of zero causes the Aspera sender to use its internal default. " + "This is a performance-tuning parameter for an Aspera sender.", defaultValue: DefaultScanThreadCount)]
		public int ScanThreadCount
		{
			get { return this.GetInt32Value("aspera-scan-threadcount", DefaultScanThreadCount); }
			set { this["aspera-scan-threadcount"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets the Aspera security token.
		/// </summary>
		[ConfigurationDoc("aspera-security-token", description: "The security token used to setup an ATS transfer.", defaultValue: "")]
		public string SecurityToken
		{
			// The getter falls back to an empty string, while the SSH key and passphrase getters
			// fall back to null.
			get { return this.GetStringValue("aspera-security-token", string.Empty); }
			set { this["aspera-security-token"] = value; }
		}

		/// <summary>
		/// Gets or sets the Aspera SSH private key.
		/// </summary>
		[ConfigurationDoc("aspera-ssh-private-key-file", description: "The SSH private key file used to support SSH public key authentication.", defaultValue: "")]
		public string SshPrivateKeyFile
		{
			get { return this.GetStringValue("aspera-ssh-private-key-file", null); }
			set { this["aspera-ssh-private-key-file"] = value; }
		}

		/// <summary>
		/// Gets or sets the Aspera SSH passphrase.
		/// </summary>
		[ConfigurationDoc("aspera-ssh-passphrase", description: "The optional SSH passphrase used to secure the private key.", defaultValue: "")]
		public string SshPassphrase
		{
			get { return this.GetStringValue("aspera-ssh-passphrase", null); }
			set { this["aspera-ssh-passphrase"] = value; }
		}

		/// <summary>
		/// Gets or sets the Aspera TCP port.
		/// </summary>
		[ConfigurationDoc("aspera-tcp-port", description: "The TCP port used for transfer initialization.", defaultValue: DefaultTcpPort)]
		public int TcpPort
		{
			get { return this.GetInt32Value("aspera-tcp-port", DefaultTcpPort); }
			set { this["aspera-tcp-port"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets the destination path used for testing the Aspera connection.
		/// </summary>
		[ConfigurationDoc("aspera-testconnection-destination-path", description: "The remote destination path where all test connection zero-byte files are transferred.", defaultValue: DefaultTestConnectionDestinationPath)]
		public string TestConnectionDestinationPath
		{
			get { return this.GetStringValue("aspera-testconnection-destination-path", DefaultTestConnectionDestinationPath); }
			set { this["aspera-testconnection-destination-path"] = value; }
		}

		/// <summary>
		/// Gets or sets the Aspera UDP port start range.
		/// </summary>
		[ConfigurationDoc("aspera-udp-port-start-range", description: "The UDP start port range used for transferring data.", defaultValue: DefaultUdpPortStartRange)]
		public int UdpPortStartRange
		{
			get { return this.GetInt32Value("aspera-udp-port-start-range", DefaultUdpPortStartRange); }
			set { this["aspera-udp-port-start-range"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets the Aspera UDP port end range.
		/// </summary>
		[ConfigurationDoc("aspera-udp-port-end-range", description: "The UDP end port range used for transferring data.", defaultValue: DefaultUdpPortEndRange)]
		public int UdpPortEndRange
		{
			get { return this.GetInt32Value("aspera-udp-port-end-range", DefaultUdpPortEndRange); }
			set { this["aspera-udp-port-end-range"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets thread count for writing data.
		/// </summary>
		[ConfigurationDoc("aspera-write-threadcount", description: "The number of threads the Aspera receiver uses to write the file contents to the destination disk drive. " + "It takes effect on both client and server, when acting as a receiver. " + "The default of zero causes the Aspera receiver to use its internal default, which may vary by operating system. " + "This is a performance-tuning parameter for an Aspera receiver.", defaultValue: DefaultWriteThreadCount)]
		public int WriteThreadCount
		{
			get { return this.GetInt32Value("aspera-write-threadcount", DefaultWriteThreadCount); }
			set { this["aspera-write-threadcount"] = value.ToString(); }
		}

		/// <summary>
		/// Gets or sets the Ascp version to use.
		/// </summary>
		[ConfigurationDoc("ascp-version", description: "Dictates should Ascp be used in Stable or Experimental version", defaultValue: DefaultAscpVersion)]
		public AscpVersion AscpClientVersion
		{
			get { return this.GetEnumValue("ascp-version", DefaultAscpVersion); }
			// The enum is stored unconverted, unlike the numeric settings, which are stored as
			// strings.
			set { this["ascp-version"] = value; }
		}

		/// <summary>
		/// Gets or sets whether Ascp4 is used instead of Ascp.
		/// </summary>
		[ConfigurationDoc("use-ascp4", description: "Dictates should Ascp or Ascp4 be used", defaultValue: DefaultUseAscp4)]
		public bool UseAscp4
		{
			get { return this.GetBooleanValue("use-ascp4", DefaultUseAscp4); }
			set { this["use-ascp4"] = value; }
		}

		/// <summary>
		/// Gets or sets the Datagram value.
		/// </summary>
		[ConfigurationDoc(
			"aspera-datagram-size",
			description: "Specify the datagram size(MTU) for fasp to use." +
			             "Otherwise fasp will automatically use the detected path MTU." +
			             "Default: 0(use detected)",
			defaultValue: DefaultDatagramSize)]
		public int DatagramSize
		{
			get
			{
				// An out-of-range value that reaches the dictionary through a constructor or
				// direct indexer makes this getter throw.
				int datagram = this.GetInt32Value("aspera-datagram-size",
					DefaultDatagramSize);
				ValidateDatagramSize(datagram);
				return datagram;
			}

			set
			{
				// Validation runs before storing, so a rejected value never replaces the current
				// one.
				ValidateDatagramSize(value);
				this["aspera-datagram-size"] = value.ToString();
			}
		}

		/// <summary>
		/// Remote host file report. Specify if not overridden file path be automatically reported.
		/// </summary>
		[ConfigurationDoc("aspera-report-skipped-files",
			description: "Specify if not overridden file path be automatically reported. " +
			             "Default: false",
			defaultValue: 0)]
		public bool ReportNotOverriddenFiles
		{
			get
			{
				return this.GetBooleanValue("aspera-report-skipped-files",
					DefaultReportNotOverriddenFiles);
			}

			// This stores a bool object, while the documented defaultValue is the integer 0.
			set { this["aspera-report-skipped-files"] = value; }
		}

		/// <summary>
		/// Specify if use legacy port test. Default: false
		/// </summary>
		[ConfigurationDoc(
			"aspera-legacy-port-check",
			description: "Specify if use legacy port test. " +
			             "Default: false",
			defaultValue: false)]
		public bool LegacyPortCheck
		{
			get
			{
				return this.GetBooleanValue("aspera-legacy-port-check",
					false);
			}

			set { this["aspera-legacy-port-check"] = value; }
		}

		/// <summary>
		/// Validate datagram size value.
		/// </summary>
		/// <param name="datagramValue">A caller defined Size for fasp datagram.</param>
		private static void ValidateDatagramSize(int datagramValue)
		{
			// Zero means use the detected path MTU and skips the range check; any other value must
			// lie between 296 and 10000 inclusive, so 295 and 10001 throw.
			if (datagramValue != 0)
			{
				if (datagramValue < FaspMinAllowedDatagramValue ||
				    datagramValue > FaspMaxAllowedDatagramValue)
				{
					throw new ArgumentOutOfRangeException(string.Format(AsperaStrings.DatagramOutOfRangeMessage,
						FaspMinAllowedDatagramValue,
						FaspMaxAllowedDatagramValue));
				}
			}
		}

		/// <summary>
		/// Contains all the serialized object data for the target <see cref="AsperaClientConfiguration"/>.
		/// </summary>
		/// <param name="info">The serialization info.</param>
		/// <param name="context">The serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		/// <summary>
		/// set all of the default AsperaClientConfiguration values.
		/// </summary>
		private void Initialize()
		{
			// The default is 1350, not the documented zero, and it sits within the 296 to 10000
			// range so the setter accepts it.
			this.DatagramSize = _DEFAULT_MAXIMUM_TRANSMISSION_UNIT;

			// Empty credential fields are set on purpose; the auto-config service treats empty
			// values as absent and goes on to the workspace credential.
			this.AccountPassword = string.Empty;
			this.AccountUserName = string.Empty;
			// A fixed identifier for this client type; changing it changes the ClientId every
			// configuration reports.
			this.ClientId = new Guid("812A70A5-7311-46CC-BE53-07BB8C5F9A7D");
			this.Client = WellKnownTransferClient.Aspera;
			this.CreateDirectories = DefaultCreateDirectories;
			this.DocRootLevels = DefaultDocRootLevels;
			this.EncryptionCipher = DefaultEncryptionCipher;
			this.FaspDebugEnabled = DefaultFaspDebugEnabled;
			this.Host = null;
			this.MetaThreadCount = DefaultMetaThreadCount;
			this.OverwritePolicy = DefaultOverwritePolicy;
			this.PartialFileSuffix = DefaultPartialFileSuffix;
			this.Policy = DefaultPolicy;
			this.ReadThreadCount = DefaultReadThreadCount;
			this.ResumeCheck = DefaultResumeCheck;
			this.SaveBeforeOverwriteEnabled = DefaultSaveBeforeOverwriteEnabled;
			this.ScanThreadCount = DefaultScanThreadCount;
			this.SshPassphrase = null;
			this.SshPrivateKeyFile = null;
			this.SecurityToken = string.Empty;
			this.TcpPort = DefaultTcpPort;
			this.TestConnectionDestinationPath = DefaultTestConnectionDestinationPath;
			// The port range is written as two independent values; nothing here checks that the
			// start is not above the end.
			this.UdpPortEndRange = DefaultUdpPortEndRange;
			this.UdpPortStartRange = DefaultUdpPortStartRange;
			this.WriteThreadCount = DefaultWriteThreadCount;
			this.LegacyPortCheck = false;
		}
	}
}
