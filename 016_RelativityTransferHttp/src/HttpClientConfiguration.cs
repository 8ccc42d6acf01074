namespace Relativity.Transfer.Http
{
	using System;
	using System.Collections.Generic;
	using System.Runtime.Serialization;

	/// <summary>
	/// Represents the HTTP client configuration.
	/// </summary>
	[Serializable]
	public class HttpClientConfiguration : ClientConfiguration
	{
		/// <summary>
		/// Directory creation is on unless the configuration sets it otherwise.
		/// </summary>
		public const bool DefaultCreateDirectories = true;

		/// <summary>
		/// Initializes a new instance of the <see cref="HttpClientConfiguration"/> class.
		/// </summary>
		public HttpClientConfiguration()
		{
			// The parameterless constructor overwrites the create-directories property with its
			// default.
			this.Initialize(true);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="HttpClientConfiguration"/> class.
		/// </summary>
		/// <param name="properties">The properties to add to the configuration.</param>
		public HttpClientConfiguration(IDictionary<string, object> properties)
			: base(properties)
		{
			// Constructing from a property dictionary keeps any supplied create-directories value
			// instead of overwriting it.
			this.Initialize(false);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="HttpClientConfiguration"/> class.
		/// </summary>
		/// <param name="configuration">The configuration.</param>
		public HttpClientConfiguration(ClientConfiguration configuration)
			: base(configuration)
		{
			this.Initialize(false);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="HttpClientConfiguration"/> class.
		/// </summary>
		/// <param name="info">The serialization information.</param>
		/// <param name="context">The streaming context.</param>
		protected HttpClientConfiguration(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Nothing is written here: the settings are restored only after construction.
		}

		/// <summary>
		/// Gets or sets a value indicating whether directories are created when transferring to the target path.
		/// </summary>
		[ConfigurationDoc("http-create-directories", "Enable or disable whether directories are created when transferring to the target path.", DefaultCreateDirectories)]
		public bool CreateDirectories
		{
			get
			{
				// A missing value reads as the default of true.
				return this.GetBooleanValue("http-create-directories", DefaultCreateDirectories);
			}

			set
			{
				// Stored as text, matching the string default written in Initialize.
				this["http-create-directories"] = value.ToString();
			}
		}

		/// <summary>
		/// Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo" />
		/// with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo" /> to populate with data.</param>
		/// <param name="context">The destination <see cref="T:System.Runtime.Serialization.StreamingContext" /> for this serialization.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		private void Initialize(bool overwrite)
		{
			// This ID must match the one used by the connection service and the transfer client
			// attributes.
			this.ClientId = new Guid("18F9E382-288C-4B6D-8AE8-FBA4D88CD841");
			this.Client = WellKnownTransferClient.Http;
			var properties = new Dictionary<string, object>
								 {
									 { "http-create-directories", DefaultCreateDirectories.ToString() },
								 };
			this.Copy(properties, overwrite);
		}
	}
}
