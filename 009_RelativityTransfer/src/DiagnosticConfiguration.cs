namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Runtime.Serialization;

	/// <summary>
	/// Represents a transfer's diagnostic configuration.
	/// </summary>
	[Serializable]
	public sealed class DiagnosticConfiguration : Dictionary<string, object>
	{
		/// <summary>
		/// Gets or sets the default value of <see cref="DeleteUploadTestFiles"/>.
		/// </summary>
		public const bool DefaultDeleteUploadTestFiles = false;

		/// <summary>
		/// Gets the default value of <see cref="DirectFileExistCheck"/>.
		/// </summary>
		public const bool DefaultDirectFileExistCheck = false;

		/// <summary>
		/// Gets the default value of <see cref="UploadValidation"/>.
		/// </summary>
		public const bool DefaultUploadValidation = true;

		/// <summary>
		/// Initializes a new instance of the <see cref="DiagnosticConfiguration" /> class.
		/// </summary>
		public DiagnosticConfiguration()
		{
			// Seeds all three settings with their defaults, so a new instance always contains
			// every known key.
			this.Initialize(true);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DiagnosticConfiguration" /> class.
		/// </summary>
		/// <param name="dictionary">The dictionary.</param>
		public DiagnosticConfiguration(IDictionary<string, object> dictionary)
			: base(dictionary)
		{
			// Keeps the caller's entries and adds only the defaults that are missing. Keys use the
			// default case-sensitive comparer, so a differently cased key is a separate entry.
			this.Initialize(false);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DiagnosticConfiguration" /> class.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" /> to populate with data.</param>
		/// <param name="context">The destination (see <see cref="StreamingContext" />) for this serialization.</param>
		private DiagnosticConfiguration(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// Gets or sets a value indicating whether to delete upload test files.
		/// </summary>
		public bool DeleteUploadTestFiles
		{
			get
			{
				// This key string must match the one seeded in Initialize; the constant is the
				// fallback passed to GetBooleanValue.
				return this.GetBooleanValue("delete-upload-test-files", DefaultDeleteUploadTestFiles);
			}

			set
			{
				this["delete-upload-test-files"] = value;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether <see cref="P:Relativity.Transfer.TransferPath.FullName"/> will be checked for existence during discovery.
		/// </summary>
		/// <remarks>
		/// This setting is only applied to local path mappings in discovery and does not apply to server/target transfer host paths.
		/// </remarks>
		public bool DirectFileExistCheck
		{
			get
			{
				return this.GetBooleanValue("direct-file-exist-check", DefaultDirectFileExistCheck);
			}

			set
			{
				this["direct-file-exist-check"] = value;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to perform transfer validations.
		/// </summary>
		public bool UploadValidation
		{
			get
			{
				return this.GetBooleanValue("upload-validation", DefaultUploadValidation);
			}

			set
			{
				this["upload-validation"] = value;
			}
		}

		/// <summary>
		/// Copies the specified properties into this instance and overwrites exiting properties.
		/// </summary>
		/// <param name="properties">The properties.</param>
		/// <exception cref="ArgumentNullException"><paramref name="properties"/> is <c>null</c>.</exception>
		public void Copy(IDictionary<string, object> properties)
		{
			// Incoming values replace existing ones with the same key.
			this.Copy(properties, true);
		}

		/// <summary>
		/// Copies the specified properties into this instance.
		/// </summary>
		/// <param name="properties">The properties.</param>
		/// <param name="overwrite">Overwrite existing values if found.</param>
		/// <exception cref="ArgumentNullException"><paramref name="properties"/> is <c>null</c>.</exception>
		public void Copy(IDictionary<string, object> properties, bool overwrite)
		{
			if (properties == null)
			{
				throw new ArgumentNullException("properties");
			}

			foreach (KeyValuePair<string, object> pair in properties)
			{
				// Without overwrite, only keys not already present are added; null values are
				// copied as they are.
				if (overwrite || this.ContainsKey(pair.Key) == false)
				{
					this[pair.Key] = pair.Value;
				}
			}
		}

		private void Initialize(bool overwrite)
		{
			// The serialization constructor skips this seeding, so a deserialized instance holds
			// only the entries that were serialized.
			var properties = new Dictionary<string, object>
			{
				{ "delete-upload-test-files", DefaultDeleteUploadTestFiles },
				{ "upload-validation", DefaultUploadValidation },
				{ "direct-file-exist-check", DefaultDirectFileExistCheck }
			};

			this.Copy(properties, overwrite);
		}
	}
}
