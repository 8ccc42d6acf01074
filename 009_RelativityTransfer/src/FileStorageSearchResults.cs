namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using Resources;

	/// <summary>
	/// Defines an instance of the class that contains file storage search results.
	/// </summary>
	public sealed class FileStorageSearchResults
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="FileStorageSearchResults" /> class.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// connectionInfo
		/// or
		/// fileShares
		/// or
		/// invalidFileShares
		/// or
		/// bulkLoadFileShares
		/// or
		/// invalidBulkLoadFileShares
		/// </exception>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="cloudInstance">if set to <langword>true</langword> a Relativity cloud instance; otherwise <langword>false</langword> for an on-premises instance.</param>
		/// <param name="fileShares">The file shares.</param>
		/// <param name="invalidFileShares">The invalid file shares.</param>
		/// <param name="bulkLoadFileShares">The bulk load file shares.</param>
		/// <param name="invalidBulkLoadFileShares">The invalid bulk load file shares.</param>
		/// <exception cref="ArgumentNullException">
		/// connectionInfo
		/// or
		/// fileShares
		/// or
		/// invalidFileShares
		/// or
		/// bulkLoadFileShares
		/// or
		/// invalidBulkLoadFileShares
		/// </exception>
		internal FileStorageSearchResults(
			RelativityConnectionInfo connectionInfo, 
			bool cloudInstance, 
			IEnumerable<RelativityFileShare> fileShares, 
			IEnumerable<RelativityFileShare> invalidFileShares,
			IEnumerable<RelativityBulkLoadFileShare> bulkLoadFileShares,
			IEnumerable<RelativityBulkLoadFileShare> invalidBulkLoadFileShares)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			if (fileShares == null)
			{
				throw new ArgumentNullException(nameof(fileShares));
			}

			if (invalidFileShares == null)
			{
				throw new ArgumentNullException(nameof(invalidFileShares));
			}

			if (bulkLoadFileShares == null)
			{
				throw new ArgumentNullException(nameof(bulkLoadFileShares));
			}

			if (invalidBulkLoadFileShares == null)
			{
				throw new ArgumentNullException(nameof(invalidBulkLoadFileShares));
			}

			// Each input is copied into a new list, so later changes to the caller's collections
			// do not show here.
			this.BulkLoadFileShares = new List<RelativityBulkLoadFileShare>(bulkLoadFileShares);
			this.ConnectionInfo = connectionInfo;
			this.CloudInstance = cloudInstance;
			this.FileShares = new List<RelativityFileShare>(fileShares);
			this.InvalidFileShares = new List<RelativityFileShare>(invalidFileShares);
			this.InvalidBulkLoadFileShare = new List<RelativityBulkLoadFileShare>(invalidBulkLoadFileShares);
		}

		/// <summary>
		/// Gets the bulk load file shares.
		/// </summary>
		/// <value>
		/// The bulk load file shares list.
		/// </value>
		public IReadOnlyCollection<RelativityBulkLoadFileShare> BulkLoadFileShares { get; internal set; }

		/// <summary>
		/// Gets a value indicating whether this <see cref="FileStorageSearchResults" /> is a Relativity cloud instance.
		/// </summary>
		/// <value>
		///   <c>true</c> if cloud instance; otherwise, <c>false</c> if on-premises instance.
		/// </value>
		public bool CloudInstance { get; }

		/// <summary>
		/// Gets the connection information.
		/// </summary>
		/// <value>
		/// The connection information.
		/// </value>
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets the invalid file shares.
		/// </summary>
		/// <value>
		/// The invalid file shares list.
		/// </value>
		public IReadOnlyCollection<RelativityFileShare> InvalidFileShares { get; internal set; }

		/// <summary>
		/// Gets the invalid bulk load file shares.
		/// </summary>
		/// <value>
		/// The invalid bulk load file shares.
		/// </value>
		public IReadOnlyCollection<RelativityBulkLoadFileShare> InvalidBulkLoadFileShare { get; internal set; }

		/// <summary>
		/// Gets the file shares.
		/// </summary>
		/// <value>
		/// The file shares.
		/// </value>
		public IReadOnlyCollection<RelativityFileShare> FileShares { get; internal set; }

		/// <summary>
		/// Gets the relativity bulk load file share by the transfer credentials. The retrieval is not case sensitive.
		/// </summary>
		/// <param name="credential">The credentials.</param>
		/// <returns>The relativity bulk load file shares or <langword>null</langword> if not found.</returns>
		/// <exception cref="System.ArgumentNullException">credential.</exception>
		/// <exception cref="ArgumentNullException">credential.</exception>
		public RelativityBulkLoadFileShare GetRelativityBulkLoadFileShare(AsperaCredential credential)
		{
			if (credential == null)
			{
				throw new ArgumentNullException(nameof(credential));
			}

			// These early returns only skip the sort; an empty list would give null anyway.
			if (this.BulkLoadFileShares.Count == 0)
			{
				return null;
			}

			// Shares are checked in ascending Number order, so when two shares hold equal
			// credentials, the lowest number wins.
			foreach (var fileShare in this.BulkLoadFileShares.OrderBy(x => x.Number).ToList())
			{
				// A share with no credential never matches. This comparison uses the credential's
				// Equals.
				if (fileShare.AsperaCredential != null && credential.Equals(fileShare.AsperaCredential))
				{
					return fileShare;
				}
			}

			return null;
		}

		/// <summary>
		/// Gets the relativity bulk load file share by the file share path or file share name. The retrieval is not case sensitive.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns>The relativity bulk load file share or <langword>null</langword> if not found.</returns>
		/// <exception cref="System.ArgumentNullException">value</exception>
		/// <exception cref="ArgumentNullException">value.</exception>
		public RelativityBulkLoadFileShare GetRelativityBulkLoadFileShare(string value)
		{
			if (string.IsNullOrEmpty(value))
			{
				throw new ArgumentNullException(nameof(value));
			}

			if (this.BulkLoadFileShares.Count == 0)
			{
				return null;
			}

			// Path match and name match are tested together for each share in Number order, so a
			// lower-numbered share matched by path beats a higher one matched by name. The name
			// test ignores case.
			return this.BulkLoadFileShares.OrderBy(x => x.Number).ToList().FirstOrDefault(fileShare => fileShare.IsBaseOf(value) || string.Compare(fileShare.Name, value, StringComparison.OrdinalIgnoreCase) == 0);
		}

		/// <summary>
		/// Gets the relativity bulk load file share by the file share artifact ID or number.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns>The relativity bulk load file share or <langword>null</langword> if not found.</returns>
		/// <exception cref="System.ArgumentOutOfRangeException">value - Please specify a valid Relativity file share artifact ID or number.</exception>
		/// <exception cref="ArgumentOutOfRangeException">value - CoreStrings.RelativityFileShareValueOutOfRangeExceptionMessage.</exception>
		public RelativityBulkLoadFileShare GetRelativityBulkLoadFileShare(int value)
		{
			// Zero and negative values are rejected because valid artifact IDs and numbers start
			// at 1.
			if (value < 1)
			{
				throw new ArgumentOutOfRangeException(nameof(value), CoreStrings.RelativityFileShareValueOutOfRangeExceptionMessage);
			}

			if (this.BulkLoadFileShares.Count == 0)
			{
				return null;
			}

			// This lookup is not sorted. It returns the first share in list order whose artifact
			// ID or number equals the value, so an ID that equals another share's number can pick
			// either one, depending on list order.
			return this.BulkLoadFileShares.FirstOrDefault(fileShare => fileShare.ArtifactId == value || fileShare.Number == value);
		}

		/// <summary>
		/// Gets the relativity file share by the transfer credentials. The retrieval is not case sensitive.
		/// </summary>
		/// <param name="credential">The credentials.</param>
		/// <returns>The relativity file share or <langword>null</langword> if not found.</returns>
		/// <exception cref="System.ArgumentNullException">credential</exception>
		/// <exception cref="ArgumentNullException">credential.</exception>
		public RelativityFileShare GetRelativityFileShare(AsperaCredential credential)
		{
			if (credential == null)
			{
				throw new ArgumentNullException(nameof(credential));
			}

			if (this.FileShares.Count == 0)
			{
				return null;
			}

			// Ordered by Number, so the lowest-numbered share with equal credentials is returned.
			return this.FileShares.OrderBy(x => x.Number).ToList().FirstOrDefault(fileShare => fileShare.AsperaCredential != null && credential.Equals(fileShare.AsperaCredential));
		}

		/// <summary>
		/// Gets the relativity file share by the artifact Id or number.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns>
		/// The relativity file share or <langword>null</langword> if not found.
		/// </returns>
		/// <exception cref="ArgumentOutOfRangeException">value - Please specify a valid Relativity file share artifact ID or number.</exception>
		public RelativityFileShare GetRelativityFileShare(int value)
		{
			if (value < 1)
			{
				throw new ArgumentOutOfRangeException(nameof(value), CoreStrings.RelativityFileShareValueOutOfRangeExceptionMessage);
			}

			if (this.FileShares.Count == 0)
			{
				return null;
			}

			// This one is unsorted, unlike the credential and name lookups. If one share's
			// artifact ID equals another's number, list order decides which is returned.
			return this.FileShares.FirstOrDefault(fileShare => fileShare.ArtifactId == value || fileShare.Number == value);
		}

		/// <summary>
		/// Gets the relativity file share by the name or path to directory .
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns>
		/// The relativity file share or <langword>null</langword> if not found.
		/// </returns>
		/// <exception cref="ArgumentNullException">value.</exception>
		public RelativityFileShare GetRelativityFileShare(string value)
		{
			// Both null and empty throw ArgumentNullException, not ArgumentException, for an empty
			// string.
			if (string.IsNullOrEmpty(value))
			{
				throw new ArgumentNullException(nameof(value));
			}

			if (this.FileShares.Count == 0)
			{
				return null;
			}

			// Shares are tried in ascending Number order. Each is matched on being the base of the
			// given path, or on an ordinal name match that ignores case.
			return this.FileShares.OrderBy(x => x.Number).ToList().FirstOrDefault(fileShare => fileShare.IsBaseOf(value) || string.Compare(fileShare.Name, value, StringComparison.OrdinalIgnoreCase) == 0);
		}
	}
}
