using Relativity.Transfer.Aspera.Resources;

namespace Relativity.Transfer.Aspera
{
	using System;

	/// <summary>
	/// Represents a connection information for Aspera client.
	/// </summary>
	public class AsperaConnectionInfo : IEquatable<AsperaConnectionInfo>
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaConnectionInfo" /> class.
		/// </summary>
		public AsperaConnectionInfo()
		{
			// A parameterless instance starts undefined, and IsDefined stays false until Host,
			// user name and password are all set.
			this.AccountUserName = null;
			this.AccountPassword = null;
			this.Host = null;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaConnectionInfo" /> class.
		/// </summary>
		/// <param name="host">the Aspera Faspex host.</param>
		/// <param name="userName">the Aspera Faspex user name.</param>
		/// <param name="password">the Aspera Faspex password.</param>
		public AsperaConnectionInfo(Uri host, string userName, string password)
		{
			if (host == null)
			{
				throw new ArgumentNullException(nameof(host), AsperaStrings.AsperaAccountHostArgumentExceptionMessage);
			}

			// An empty user name or password is rejected the same way as null, so IsDefined is
			// true for every instance built by this constructor.
			if (string.IsNullOrEmpty(userName))
			{
				throw new ArgumentNullException(nameof(userName), AsperaStrings.AsperaAccountUserNameArgumentExceptionMessage);
			}

			if (string.IsNullOrEmpty(password))
			{
				throw new ArgumentNullException(nameof(password), AsperaStrings.AsperaAccountPasswordArgumentExceptionMessage);
			}

			this.AccountUserName = userName;
			this.AccountPassword = password;
			this.Host = host;
		}

		/// <summary>
		/// Gets or sets the Aspera Faspex general password.
		/// </summary>
		public string AccountPassword { get; set; }

		/// <summary>
		/// Gets or sets the Aspera Faspex user name.
		/// </summary>
		public string AccountUserName { get; set; }

		/// <summary>
		/// Gets a value indicating whether the object is fully defined as far as required properties are concerned.
		/// </summary>
		public bool IsDefined => Host != null && !string.IsNullOrEmpty(AccountUserName) && !string.IsNullOrEmpty(AccountPassword);

		/// <summary>
		/// Gets or sets the Aspera Faspex host.
		/// </summary>
		public Uri Host { get; set; }

		/// <summary>
		/// Equals operator.
		/// </summary>
		/// <param name="x">the x argument.</param>
		/// <param name="y">the y argument.</param>
		/// <returns>true if the parameters are equal; otherwise, false.</returns>
		public static bool operator ==(AsperaConnectionInfo x, AsperaConnectionInfo y)
		{
			if (ReferenceEquals(x, y))
			{
				return true;
			}

			// The cast to object forces a reference null test; comparing with == on the typed
			// value would call this operator again and recurse without end.
			if ((object)x == null)
			{
				return false;
			}

			if ((object)y == null)
			{
				return false;
			}

			// Host compares by Uri equality, while user name and password compare ordinally
			// ignoring case, so credentials that differ only in letter case count as equal.
			return x.Host == y.Host && string.Compare(x.AccountUserName, y.AccountUserName, StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(x.AccountPassword, y.AccountPassword, StringComparison.OrdinalIgnoreCase) == 0;
		}

		/// <summary>
		/// Not equal operator.
		/// </summary>
		/// <param name="x">the x argument.</param>
		/// <param name="y">the y argument.</param>
		/// <returns>true if the parameters are not equal; otherwise, false.</returns>
		public static bool operator !=(AsperaConnectionInfo x, AsperaConnectionInfo y)
		{
			return !(x == y);
		}

		/// <summary>
		/// Gets a hash code for the object.
		/// </summary>
		/// <returns>Returns a hash code for the object.</returns>
		public override int GetHashCode()
		{
			unchecked
			{
				// Hashing uses the same case-insensitive comparer as equality, so two instances
				// that compare equal always produce the same hash; null and empty strings both
				// hash to 0.
				int hash = !string.IsNullOrEmpty(this.AccountUserName) ? StringComparer.OrdinalIgnoreCase.GetHashCode(this.AccountUserName) : 0;
				hash = (hash * 397) ^ (!string.IsNullOrEmpty(this.AccountPassword) ? StringComparer.OrdinalIgnoreCase.GetHashCode(this.AccountPassword) : 0);
				// Multiplying by 397 before each XOR keeps field order significant, and unchecked
				// lets the product wrap instead of throwing on overflow.
				hash = (hash * 397) ^ (this.Host != null ? this.Host.GetHashCode() : 0);
				return hash;
			}
		}

		/// <summary>
		/// The equals method.
		/// </summary>
		/// <param name="obj">the object to compare</param>
		/// <returns>value indicating whether the objects are equal.</returns>
		public override bool Equals(object obj)
		{
			return Equals(obj as AsperaConnectionInfo);
		}

		/// <summary>
		/// The equals method.
		/// </summary>
		/// <param name="other">the object to compare</param>
		/// <returns>value indicating whether the objects are equal.</returns>
		public bool Equals(AsperaConnectionInfo other)
		{
			// This goes through the overloaded == operator, which returns false when exactly one
			// side is null, so a null argument ends here without dereferencing it.
			if (other == null)
			{
				return false;
			}

			if (ReferenceEquals(this, other))
			{
				return true;
			}

			return this.Host == other.Host
				&& string.Compare(this.AccountUserName, other.AccountUserName, StringComparison.OrdinalIgnoreCase) == 0
				&& string.Compare(this.AccountPassword, other.AccountPassword, StringComparison.OrdinalIgnoreCase) == 0;
		}
	}
}
