using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	///     Represents a transfer request configuration.
	/// </summary>
	[Serializable]
	public sealed class TransferRequestConfiguration : Dictionary<string, object>
	{
		/// <summary>
		/// Defaults used when the matching keys are absent from the dictionary.
		/// </summary>
		public const TransferDirection DefaultDirection = TransferDirection.Upload;
		public const string DefaultName = "transfer-api";
		public const bool DefaultRemotePathsInUncFormat = true;
		public const double DefaultRetryWaitTimeSeconds = 0;
		public const bool DefaultSubmitApmMetrics = true;
		public const string DefaultTargetPath = null;

		/// <summary>
		///     Initializes a new instance of the <see cref="TransferRequestConfiguration" /> class.
		/// </summary>
		public TransferRequestConfiguration()
		{
			// A new configuration is filled with every default.
			Initialize(true);
		}

		/// <summary>
		///     Initializes a new instance of the <see cref="TransferRequestConfiguration" /> class.
		/// </summary>
		/// <param name="dictionary">A dictionary instance.</param>
		public TransferRequestConfiguration(IDictionary<string, object> dictionary)
			: base(dictionary)
		{
			// Defaults are added only for keys missing from the given dictionary, so supplied
			// values are kept.
			Initialize(false);
		}

		/// <summary>
		///     Initializes a new instance of the <see cref="TransferRequestConfiguration" /> class using serialized data.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" /> that holds the serialized object data.</param>
		/// <param name="context">The <see cref="StreamingContext" /> that contains contextual information about the source or destination.</param>
		/// <exception cref="ArgumentNullException">The <paramref name="info" /> parameter is null.</exception>
		private TransferRequestConfiguration(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		///		Gets or sets the application.
		/// </summary>
		public string Application
		{
			get { return this.GetStringValue("application", null); }
			set { this["application"] = value; }
		}

		/// <summary>
		///     Gets or sets a client request id.
		/// </summary>
		public Guid? ClientRequestId
		{
			get
			{
				return this.GetNullableGuidValue("client-request-id", null);
			}
			set
			{
				this["client-request-id"] = value;
			}
		}

		/// <summary>
		///     Gets or sets the direction of the job. Valid values are: <see cref="TransferDirection.Upload" /> or
		///     <see cref="TransferDirection.Download" />.
		/// </summary>
		public TransferDirection Direction
		{
			get { return this.GetEnumValue("direction", TransferDirection.Upload); }
			set { this["direction"] = value; }
		}

		/// <summary>
		///     Gets or sets the main job identifier.
		/// </summary>
		public Guid? JobId
		{
			get { return this.GetNullableGuidValue("job-id", null); }
			set { this["job-id"] = value; }
		}

		/// <summary>
		///     Gets or sets the name for the job.
		/// </summary>
		public string Name
		{
			get { return this.GetStringValue("name", DefaultName); }
			set { this["name"] = value; }
		}

		/// <summary>
		///     Gets or sets whether or not the remote paths should be formatted as a network share. If <c>true</c>, the remote path
		///     will be formatted similar to "\\RelativityTransfer\ClientName\Data\test.txt". Otherwise directories are
		///     not handled and only files are written on a network share, with the remote path 
		///     formatted similar to "\\RelativityTransfer\ClientName\Data-test.txt".
		/// </summary>
		public bool RemotePathsInUncFormat
		{
			// "remote-paths-in-unc-format" is not in Initialize's defaults, so this getter's
			// fallback of true is what applies until the key is set.
			get { return this.GetBooleanValue("remote-paths-in-unc-format", DefaultRemotePathsInUncFormat); }
			set { this["remote-paths-in-unc-format"] = value; }
		}
		
		/// <summary>
		///     Gets or sets the retry waiting time in seconds. Values can be set using the <see cref="RetryStrategies" /> class.
		/// </summary>
		public double RetryWaitTimeSeconds
		{
			get { return this.GetDoubleValue("retry-wait-time-seconds", DefaultRetryWaitTimeSeconds); }
			set { this["retry-wait-time-seconds"] = value; }
		}

		/// <summary>
		///     Gets or sets whether or not to submit APM metrics related to the job. The condition to log metrics is based on the
		///     <see cref="GlobalServicesConfiguration.ServiceMetricsDisabled" /> configuration; if it is <c>true</c> this property
		///     will be always <c>false</c> implementing an OR logic.
		/// </summary>
		public bool SubmitApmMetrics
		{
			// If the key is absent, the getter returns false even though DefaultSubmitApmMetrics
			// is true. Initialize normally adds the key, but a configuration built by
			// deserialization skips Initialize.
			get { return this.GetBooleanValue("submit-apm-metrics", false); }
			set { this["submit-apm-metrics"] = value; }
		}

		/// <summary>
		///     Gets or sets the target path(s) of the job. Can be an UNC path (e.g. \\server\share) or if operating in a multi-agent
		///     environment path-routing can be applicable by using the format [AGT:{ArtifactID}:{Direction}].
		/// </summary>
		public string TargetPath
		{
			get { return this.GetStringValue("target-path", null); }
			set { this["target-path"] = value; }
		}

		/// <summary>
		///     Copies the given dictionary into this configuration. If a given key already exists, it will be overwritten.
		/// </summary>
		/// <param name="properties">The configuration to copy from.</param>
		public void Copy(IDictionary<string, object> properties)
		{
			Copy(properties, true);
		}

		/// <summary>
		///     Copies the given dictionary into this configuration. If a given key already exists, it will be overwritten if set
		///     to true.
		/// </summary>
		/// <param name="properties">The configuration to copy from.</param>
		/// <param name="overwrite">If true overwrite an existing value in the dictionary.</param>
		public void Copy(IDictionary<string, object> properties, bool overwrite)
		{
			if (properties == null) throw new ArgumentNullException(nameof(properties));
			foreach (var item in properties)
			{
				// Without overwrite, existing keys win and only missing keys are copied.
				if (overwrite || !ContainsKey(item.Key))
				{
					this[item.Key] = item.Value;
				}
			}
		}

		/// <summary>
		///     Initializes a configuration with default values.
		/// </summary>
		/// <param name="overwrite">If true overwrite an existing value in the dictionary.</param>
		private void Initialize(bool overwrite)
		{
			// These defaults must match the getters' fallbacks; a mismatch changes what a freshly
			// built configuration reports.
			var defaults = new Dictionary<string, object>
			{
				{ "application", null },
				{ "client-request-id", null },
				{ "direction", TransferDirection.Upload },
				{ "job-id", null },
				{ "name", DefaultName },
				{ "retry-wait-time-seconds", DefaultRetryWaitTimeSeconds },
				{ "submit-apm-metrics", true },
				{ "target-path", null }
			};

			Copy(defaults, overwrite);
		}
	}
}
