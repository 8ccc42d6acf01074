/*
 * Wraps one file share UNC path as a value whose equality ignores letter case, so cached
 * connections and newly built ones compare by path.
 */
using System;
using Relativity.Transfer.FileShare.Resources;

namespace Relativity.Transfer.FileShare
{
	public class FileShareConnectionInfo : IEquatable<FileShareConnectionInfo>
	{
		public FileShareConnectionInfo()
		{
			this.FileShareUncPath = string.Empty;
		}

		public FileShareConnectionInfo(string workspaceFileShare)
		{
			// Both null and empty paths are rejected, so an instance built from a path is defined
			// when it is created. Only the parameterless constructor gives IsDefined false.
			if (string.IsNullOrEmpty(workspaceFileShare))
			{
				throw new ArgumentNullException("workspaceFileShare", FileShareStrings.WorkspaceFileShareArgumentExceptionMessage);
			}

			this.FileShareUncPath = workspaceFileShare;
		}

		public string FileShareUncPath { get; set; }

		public bool IsDefined
		{
			get
			{
				return !string.IsNullOrEmpty(this.FileShareUncPath);
			}
		}

		public static bool operator ==(FileShareConnectionInfo x, FileShareConnectionInfo y)
		{
			// Reference equality covers the case of two nulls, and one null against an instance is
			// unequal. Otherwise \\Server\Share and \\server\share compare equal.
			if (object.ReferenceEquals(x, y))
			{
				return true;
			}
			if (((object)x == null) || ((object)y == null))
			{
				return false;
			}
			return string.Compare(x.FileShareUncPath, y.FileShareUncPath, StringComparison.OrdinalIgnoreCase) == 0;
		}

		public static bool operator !=(FileShareConnectionInfo x, FileShareConnectionInfo y)
		{
			return !(x == y);
		}

		public override int GetHashCode()
		{
			// Null and empty paths both hash to 0.
			if (string.IsNullOrEmpty(this.FileShareUncPath))
			{
				return 0;
			}
			return this.FileShareUncPath.GetHashCode();
		}

		public override bool Equals([CanBeNull] object obj)
		{
			return this.Equals(obj as FileShareConnectionInfo);
		}

		public bool Equals([CanBeNull] FileShareConnectionInfo other)
		{
			if (object.Equals(other, null))
			{
				return false;
			}

			if (object.ReferenceEquals(this, other))
			{
				return true;
			}

			return string.Compare(this.FileShareUncPath, other.FileShareUncPath, StringComparison.OrdinalIgnoreCase) == 0;
		}
	}
}
