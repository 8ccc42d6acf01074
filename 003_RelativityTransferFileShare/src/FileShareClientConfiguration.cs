/*
 * Holds the file share client's settings as string entries in the dictionary the base
 * configuration provides, and exposes them as typed properties that convert on every read and
 * write. Each public constructor tags the configuration with the file share client id and kind and
 * seeds the three file share keys with their defaults. Deserialization leaves the entries to be
 * restored by the base dictionary. The UNC path entry starts empty, and FileShareAutoConfigService
 * fills it in when nothing else supplies it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Relativity.Transfer.FileShare
{
	[Serializable]
	public class FileShareClientConfiguration : ClientConfiguration
	{
		/// <summary>
		/// These constants are the fallbacks for the getters below and the values seeded by
		/// Initialize. They match the defaults named in the ConfigurationDoc attributes.
		/// </summary>
		public const bool DefaultCopyDirectories = true;
		public const bool DefaultCopySubDirectories = false;

		/// <summary>
		/// Public initializer.
		/// </summary>
		public FileShareClientConfiguration() : base()
		{
			// A fresh configuration has no caller settings, so the defaults are written with
			// overwrite true. The other constructors pass false because they start from settings
			// the caller supplied.
			this.Initialize(overwrite: true);
		}

		/// <summary>
		/// Public initializer with added transfer settings
		/// </summary>
		public FileShareClientConfiguration(IDictionary<string, object> properties)
			: base(properties)
		{
			this.Initialize(overwrite: false);
		}

		/// <summary>
		/// Public initializer with added client settings
		/// </summary>
		public FileShareClientConfiguration(ClientConfiguration configuration)
			: base(configuration)
		{
			this.Initialize(overwrite: false);
		}

		/// <inheritdoc />
		protected FileShareClientConfiguration([NotNull] SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// The settings are restored after this constructor (the dictionary's OnDeserialization), so
			// nothing is written here: an entry added now would be left behind as a null key.
		}

		[ConfigurationDoc("fileshare-copy-directories", "Enables or disables whether directories should be copied to the target path.", true)]
		public bool CopyDirectories
		{
			get
			{
				return ((IDictionary<string, object>)this).GetBooleanValue("fileshare-copy-directories", FileShareClientConfiguration.DefaultCopyDirectories);
			}
			// Booleans are stored as their ToString text, "True" or "False", which GetBooleanValue
			// reads back. A missing entry yields DefaultCopyDirectories.
			set
			{
				((IDictionary<string, object>)this)["fileshare-copy-directories"] = value.ToString();
			}
		}

		[ConfigurationDoc("fileshare-copy-subdirectories", "Enables or disables whether sub-directories should be copied to the target path.", false)]
		public bool CopySubDirectories
		{
			get
			{
				return ((IDictionary<string, object>)this).GetBooleanValue("fileshare-copy-subdirectories", FileShareClientConfiguration.DefaultCopySubDirectories);
			}
			set
			{
				((IDictionary<string, object>)this)["fileshare-copy-subdirectories"] = value.ToString();
			}
		}

		[ConfigurationDoc("fileshare-unc-path", "The optional file share UNC path. This should only be set when overriding the auto-configured default file share UNC path that's retrieved from the workspace when the client is first initialized.")]
		public string FileShareUncPath
		{
			get
			{
				return ((IDictionary<string, object>)this).GetStringValue("fileshare-unc-path", string.Empty);
			}
			set
			{
				((IDictionary<string, object>)this)["fileshare-unc-path"] = value;
			}
		}

		/// <inheritdoc cref="Object"/>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		private void Initialize(bool overwrite)
		{
			// This is the same id that FileShareConnectionService reports as its ClientId.
			this.ClientId = new Guid("0315D6C7-FF07-41E2-9C25-16573FC6B9DE");
			this.Client = WellKnownTransferClient.FileShare;


			var properties = new Dictionary<string, object>
			{
				{"fileshare-copy-directories", DefaultCopyDirectories.ToString()},
				{"fileshare-copy-subdirectories", DefaultCopySubDirectories.ToString()},
				{"fileshare-unc-path", string.Empty},
			};

			this.Copy(properties, overwrite);
		}
	}
}
