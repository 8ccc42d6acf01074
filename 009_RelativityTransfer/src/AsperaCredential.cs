using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
namespace Relativity.Transfer
{
	using System.Diagnostics.CodeAnalysis;
	using System.Diagnostics.Contracts;
	using Relativity.Transfer.Resources;
	/// <summary>
	/// The Aspera credential type.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "We want the complicated Aspera-related methods isolated from the base Credentilas class.")]
	public sealed class AsperaCredential : IEquatable<AsperaCredential>
	{
		/// <summary>
		/// The Account User Name Key.
		/// </summary>
		public const string AsperaAccountNameKey = "accountName";
		/// <summary>
		/// The Account Password Key.
		/// </summary>
		public const string AsperaAccountPasswordKey = "accountPassword";
		/// <summary>
		/// The Aspera Url Key.
		/// </summary>
		public const string AsperaUrlKey = "url";
		/// <summary>
		/// The Manual Credential Artifact Id.
		/// </summary>
		public const int ManualCredentialArtifactId = 1;
		/// <summary>
		/// The Aspera transfer credential type.
		/// </summary>
		public const string AsperaTransferCredentialType = "Aspera";
		/// <summary>
		/// Hidden from the debugger so the protected user name bytes do not show in watch windows.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "It's a legacy decision that we keep for backwards compatibility. Creating a collection at this point would break the API.")]
		private readonly List<byte> accountUserNameData = new List<byte>();
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "It's a legacy decision that we keep for backwards compatibility. Creating a collection at this point would break the API.")]
		private readonly List<byte> accountPasswordData = new List<byte>();

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaCredential"/> class.
		/// </summary>
		public AsperaCredential()
		{
			// The parameterless form leaves every field empty and skips validation, unlike the
			// other constructors.
			this.ArtifactId = 0;
			this.CredentialType = null;
			this.Host = null;
			this.Name = null;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaCredential"/> class using the specified host, user name, password, and credential type.
		/// </summary>
		/// <param name="host">The host provider URL.</param>
		/// <param name="accountUserName">The user name to be used to connect to the <paramref name="host"/>.</param>
		/// <param name="accountPassword">The password to be used to connect to the <paramref name="host"/>.</param>
		/// <param name="credentialType">The credential type supported by Aspera.</param>
		/// <remarks>Uses the manual credential artifact Id.</remarks>
		public AsperaCredential(Uri host, string accountUserName, string accountPassword, string credentialType)
			: this(host, accountUserName, accountPassword, credentialType, ManualCredentialArtifactId)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaCredential"/> class using the specified host, user name, password, credential type, and artifact Id.
		/// </summary>
		/// <param name="host">The host provider URL.</param>
		/// <param name="accountUserName">The user name to be used to connect to the <paramref name="host"/>.</param>
		/// <param name="accountPassword">The password to be used to connect to the <paramref name="host"/>.</param>
		/// <param name="credentialType">The credential type supported by Aspera.</param>
		/// <param name="artifactId">The <paramref name="host"/>'s artifact id.</param>
		[SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "There are no other virtual method implementations being used.")]
		public AsperaCredential(Uri host, string accountUserName, string accountPassword, string credentialType, int artifactId)
		{
			// Validates before assigning anything, so an invalid argument leaves no partly built
			// object.
			Validate(host != null ? host.ToString() : null, accountUserName, accountPassword, credentialType);
			this.ArtifactId = artifactId;
			this.CredentialType = credentialType;
			this.Host = host;
			// Credentials built from a host and account always take the name "Default".
			this.Name = "Default";
			// Stored only in protected form; readers call UnprotectData to recover the text.
			this.ChangeAccountUserName(accountUserName);
			this.ChangeAccountPassword(accountPassword);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaCredential"/> class for a specified host's credential.
		/// </summary>
		/// <param name="credential">The credential to interrogate.</param>
		public AsperaCredential(Credential credential)
			: this(credential, true)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaCredential"/> class for a specified host's credential.
		/// </summary>
		/// <param name="credential">The credential to interrogate.</param>
		/// <param name="validate">Specifies whether the host URL should be validated.</param>
		[SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "There are no other virtual method implementations being used.")]
		internal AsperaCredential(Credential credential, bool validate)
		{
			if (credential == null)
			{
				throw new ArgumentNullException(nameof(credential));
			}

			if (validate)
			{
				// Skipping validation lets a credential with missing values be built;
				// GetSecretValue results are then protected as given.
				Validate(credential);
			}

			this.accountPasswordData.AddRange(credential.GetSecretValue(AsperaAccountPasswordKey).ProtectData());
			this.accountUserNameData.AddRange(credential.GetSecretValue(AsperaAccountNameKey).ProtectData());
			this.ArtifactId = credential.ArtifactId;
			this.CredentialType = credential.CredentialType;
			// Relative URIs are accepted, matching the RelativeOrAbsolute check in Validate.
			this.Host = new Uri(credential.GetSecretValue(AsperaUrlKey), UriKind.RelativeOrAbsolute);
			this.Name = credential.Name;
		}

		/// <summary>
		/// Gets the host provider user name.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public IReadOnlyList<byte> AccountUserName => this.accountUserNameData;

		/// <summary>
		/// Gets the host provider password.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public IReadOnlyList<byte> AccountPassword => this.accountPasswordData;

		/// <summary>
		/// Gets or sets the artifact id.
		/// </summary>
		public int ArtifactId { get; set; }

		/// <summary>
		/// Gets or sets the credential types, typically and 'Aspera' for this credential..
		/// </summary>
		public string CredentialType { get; set; }

		/// <summary>
		/// Gets or sets the host provider URL.
		/// </summary>
		public Uri Host { get; set; }

		/// <summary>
		/// Gets the host HTTP connection info.
		/// </summary>
		public HttpConnectionInfo HttpConnectionInfo
		{
			// A new connection info is built on each read, unprotecting the user name and password
			// every time.
			get
			{
				return new HttpConnectionInfo(this.Host, new BasicAuthenticationCredential(this.AccountUserName.UnprotectData(), this.AccountPassword.UnprotectData()));
			}
		}

		/// <summary>
		/// Gets the Name of the Credentials, typically 'Default'.
		/// </summary>
		public string Name { get; }

		/// <summary>
		/// Validates the credential.
		/// </summary>
		/// <param name="credential">The credential to validate.</param>
		[SuppressMessage("Microsoft.Usage", "CA2208:InstantiateArgumentExceptionsCorrectly", Justification = "We're validating the Aspera identifying information.")]
		public static void Validate(Credential credential)
		{
			if (credential == null)
			{
				throw new ArgumentNullException(nameof(credential));
			}

			// Secrets are read by the same keys the constructor uses, so the key constants must
			// stay in step.
			Validate(credential.GetSecretValue(AsperaUrlKey), credential.GetSecretValue(AsperaAccountNameKey), credential.GetSecretValue(AsperaAccountPasswordKey), credential.CredentialType);
		}

		/// <summary>
		/// Validates the specified Aspera host name and credential information.
		/// </summary>
		/// <param name="url">The credential identifier.</param>
		/// <param name="accountUserName">The account user name (or access key for Amazon S3 transfers).</param>
		/// <param name="accountPasssword">The account password (or secret access key for Amazon S3 transfers).</param>
		/// <param name="credentialType">The credential type (must be Aspera or the encryption key for the other cloud storage providers).</param>
		[SuppressMessage("Microsoft.Usage", "CA2208:InstantiateArgumentExceptionsCorrectly", Justification = "We're validating the Aspera identifying information.")]
		public static void Validate(string url, string accountUserName, string accountPasssword, string credentialType)
		{
			// Checks run in order: user name, password, URL, well-formedness, then type; the first
			// failure wins.
			if (string.IsNullOrEmpty(accountUserName))
			{
				throw new ArgumentException(CoreStrings.AsperaAccountUserNameArgumentExceptionMessage, nameof(accountUserName));
			}

			if (string.IsNullOrEmpty(accountPasssword))
			{
				throw new ArgumentException(CoreStrings.AsperaAccountPasswordArgumentExceptionMessage, nameof(accountPasssword));
			}

			Uri uri;
			// Relative URLs pass TryCreate here; only empty or unparsable strings fail at this
			// step.
			if (string.IsNullOrEmpty(url) || !Uri.TryCreate(url, UriKind.RelativeOrAbsolute, out uri))
			{
				throw new ArgumentException(CoreStrings.AsperaAccountHostArgumentExceptionMessage, AsperaUrlKey);
			}

			// Catches strings that parse but would need escaping, for example ones containing
			// spaces.
			if (!uri.IsWellFormedOriginalString())
			{
				throw new ArgumentException(CoreStrings.AsperaAccountHostNotWellFormedExceptionMessage, AsperaUrlKey);
			}

			if (string.IsNullOrEmpty(credentialType))
			{
				throw new ArgumentException(CoreStrings.AsperaAccountCredentialTypeArgumentExceptionMessage, AsperaUrlKey);
			}
		}

		/// <summary>
		/// Compares the Aspera credentials.
		/// </summary>
		/// <param name="x">The 'x' Aspera credentials value.</param>
		/// <param name="y">The 'y' Aspera credentials value.</param>
		/// <returns><c>true</c> if the credentials are equal.</returns>
		/// <remarks>Compares by host, user name, and password only.</remarks>
		public static bool operator ==(AsperaCredential x, AsperaCredential y)
		{
			// Covers both sides being null, which counts as equal.
			if (ReferenceEquals(x, y))
			{
				return true;
			}

			if (x is null)
			{
				return false;
			}

			if (y is null)
			{
				return false;
			}

			// Host uses Uri equality; user name and password compare case-insensitively, so
			// passwords differing only in case count as equal.
			return x.Host == y.Host && string.Compare(x.AccountUserName.UnprotectData(), y.AccountUserName.UnprotectData(), StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(x.AccountPassword.UnprotectData(), y.AccountPassword.UnprotectData(), StringComparison.OrdinalIgnoreCase) == 0;
		}

		/// <summary>
		/// Compares the Aspera credentials.
		/// </summary>
		/// <param name="x">The 'x' Aspera credentials value.</param>
		/// <param name="y">The 'y' Aspera credentials value.</param>
		/// <returns><c>true</c> if the credentials are not equal.</returns>
		/// <remarks>Compares by host, user name, and password only.</remarks>
		public static bool operator !=(AsperaCredential x, AsperaCredential y)
		{
			return !(x == y);
		}

		/// <summary>
		/// Creates the <see cref="Credential"/> object.
		/// </summary>
		/// <returns>The base credential class.</returns>
		public Credential CreateCredential()
		{
			// Rebuilds the plain-text secret dictionary under the same keys the Credential
			// constructor reads.
			Dictionary<string, string> data = new Dictionary<string, string>
			{
				{ AsperaAccountNameKey, this.AccountUserName.UnprotectData() },
				{ AsperaAccountPasswordKey, this.AccountPassword.UnprotectData() },
				{ AsperaUrlKey, this.Host?.ToString() }
			};
			return new Credential(this.ArtifactId, this.Name, this.CredentialType, data);
		}

		/// <summary>
		/// Changes account password.
		/// </summary>
		/// <param name="value">The value to change to.</param>
		public void ChangeAccountPassword(string value)
		{
			// Clearing first means a null or empty value leaves the password empty rather than
			// keeping the old one.
			this.accountPasswordData.Clear();
			if (!string.IsNullOrEmpty(value))
			{
				this.accountPasswordData.AddRange(value.ProtectData());
			}
		}

		/// <summary>
		/// Changes account user name.
		/// </summary>
		/// <param name="value">The value to change to.</param>
		public void ChangeAccountUserName(string value)
		{
			// A null or empty value leaves the user name empty rather than keeping the old one.
			this.accountUserNameData.Clear();
			if (!string.IsNullOrEmpty(value))
			{
				this.accountUserNameData.AddRange(value.ProtectData());
			}
		}

		/// <inheritdoc/>
		public override int GetHashCode()
		{
			// Hashes case-insensitively to stay consistent with Equals, so values equal ignoring
			// case share a hash; 397 mixes the three parts.
			return (((this.AccountUserName != null && this.AccountUserName.Count > 0 ? StringComparer.OrdinalIgnoreCase.GetHashCode(this.AccountUserName.UnprotectData()) : 0) * 397) ^ (this.AccountPassword != null && this.AccountPassword.Count > 0 ? StringComparer.OrdinalIgnoreCase.GetHashCode(this.AccountPassword.UnprotectData()) : 0)) * 397 ^ (this.Host != null ? this.Host.GetHashCode() : 0);
		}

		/// <summary>
		/// Checks to see whether the instance of a credential matches the credential argument. Checks type and delegates to the strongly typed version of <see cref="Equals(AsperaCredential)"/>.
		/// </summary>
		/// <param name="obj">The credential to compare with</param>
		/// <returns><c>true</c> if the credentials are equal.</returns>
		public override bool Equals(object obj)
		{
			return this.Equals(obj as AsperaCredential);
		}

		/// <summary>
		/// Checks to see whether the instance of a credential matches the credential argument.
		/// </summary>
		/// <param name="other">The credential to compare with</param>
		/// <returns><c>true</c> if the credentials are equal.</returns>
		/// <remarks>Only checks the host, user name and password.</remarks>
		public bool Equals(AsperaCredential other)
		{
			if (other is null)
			{
				return false;
			}

			if (ReferenceEquals(this, other))
			{
				return true;
			}

			return this.Host == other.Host && string.Compare(this.AccountUserName.UnprotectData(), other.AccountUserName.UnprotectData(), StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(this.AccountPassword.UnprotectData(), other.AccountPassword.UnprotectData(), StringComparison.OrdinalIgnoreCase) == 0;
		}

		/// <summary>
		/// Checks to see whether the instance of a credential matches the credential argument.
		/// </summary>
		/// <param name="other">The credential to compare with</param>
		/// <returns><c>true</c> if the credentials are equal.</returns>
		/// <remarks>Only checks the host, credential type, user name and password.</remarks>
		public bool Equals(Credential other)
		{
			if (other == null)
			{
				return false;
			}

			// Only credentials of type "Aspera" (any case) can match; other types return false
			// before secrets are read.
			if (string.Compare(other.CredentialType, AsperaTransferCredentialType, StringComparison.OrdinalIgnoreCase) != 0)
			{
				return false;
			}

			string accountUserName = other.GetSecretValue(AsperaAccountNameKey);
			string accountPassword = other.GetSecretValue(AsperaAccountPasswordKey);
			string host = other.GetSecretValue(AsperaUrlKey);

			// The host string is parsed here, so a missing URL secret throws instead of returning
			// false.
			return this.Host == new Uri(host, UriKind.RelativeOrAbsolute) && string.Compare(this.AccountUserName.UnprotectData(), accountUserName, StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(this.AccountPassword.UnprotectData(), accountPassword, StringComparison.OrdinalIgnoreCase) == 0;
		}
	}
}
