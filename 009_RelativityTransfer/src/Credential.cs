namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics;
	using System.Globalization;
	using System.Linq;

	using Relativity.Transfer.Resources;

	/// <summary>
	/// Represents a Relativity credential containing secrets that are referenced to create a transfer client.
	/// </summary>
	[DebuggerStepThrough]
	public sealed class Credential
	{
		/// <summary>
		/// The secured secret values.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private readonly Dictionary<string, byte[]> securedSecrets = new Dictionary<string, byte[]>();

		/// <summary>
		/// Initializes a new instance of the <see cref="Credential"/> class.
		/// </summary>
		/// <param name="artifactId">
		/// The artifact identifier.
		/// </param>
		/// <param name="name">
		/// The friendly name.
		/// </param>
		/// <param name="credentialType">
		/// The Relativity credential type or client type. 
		/// </param>
		/// <param name="secrets">
		/// The credential secrets.
		/// </param>
		public Credential(int artifactId, string name, string credentialType, IDictionary<string, string> secrets)
		{
			// Artifact ids below 1 are rejected.
			if (artifactId < 1)
			{
				string message = string.Format(CultureInfo.CurrentCulture, CoreStrings.ArtifactOutOfRangeExceptionMessage, "Credential");
				throw new ArgumentOutOfRangeException(nameof(artifactId), message);
			}

			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			if (string.IsNullOrEmpty(credentialType))
			{
				throw new ArgumentNullException(nameof(credentialType));
			}

            // An empty secrets dictionary is allowed and yields a credential with no secrets.
            if (secrets == null)
			{
				throw new ArgumentNullException("secrets");
			}

			this.ArtifactId = artifactId;
			this.Name = name;
			this.CredentialType = credentialType;
			
			foreach (string key in secrets.Keys)
			{
				// Secrets are stored only in protected form; plain values are recovered on demand
				// by GetSecretValue.
				this.securedSecrets.Add(key, secrets[key].ProtectData().ToArray());
			}
		}

		/// <summary>
		/// Gets the credential artifact identifier.
		/// </summary>
		public int ArtifactId { get; }

		/// <summary>
		/// Gets the Relativity credential type or client type.
		/// </summary>
		public string CredentialType { get; }

		/// <summary>
		/// Gets the friendly name.
		/// </summary>
		public string Name { get; }

		/// <summary>
		/// Gets the credential secret values.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal IReadOnlyDictionary<string, byte[]> SecretValues => this.securedSecrets;

		internal string GetSecretValue(string key)
		{
			// A missing key returns null instead of throwing.
			return this.SecretValues.ContainsKey(key) ? this.SecretValues[key].UnprotectData() : null;
		}
	}
}
