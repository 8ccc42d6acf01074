namespace Relativity.Transfer
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;

	using Relativity.Transfer.Resources;

	/// <summary>
	/// Represents a Transfer Path.
	/// </summary>
	public class TransferPath : IEquatable<TransferPath>
	{
		/// <summary>
		/// The default transfer path attributes.
		/// </summary>
		private const TransferPathAttributes _DEFAULT_TRANSFER_PATH_ATTRIBUTES =
			TransferPathAttributes.File;

		/// <summary>
		/// The transfer path's source path.
		/// </summary>
		private string sourcePath;

		/// <summary>
		/// The transfer path's target path.
		/// </summary>
		private string targetPath;

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		public TransferPath()
		{
			// Every path defaults to a file of zero bytes with no direction.
			this.Bytes = 0;
			this.Data = null;
			this.Direction = TransferDirection.None;
			this.PathAttributes = _DEFAULT_TRANSFER_PATH_ATTRIBUTES;
			this.Order = 0;
			this.PreResolvedSourcePath = null;
			this.PreResolvedTargetPath = null;
			this.SourcePath = null;
			this.SourcePathId = null;
			this.Tag = null;
			this.TargetFileName = null;
			this.TargetPath = null;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// The  source path.
		/// </param>
		public TransferPath(string sourcePath)
			: this(sourcePath, string.Empty, TransferDirection.None)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// The  source path.
		/// </param>
		/// <param name="pathAttributes">
		/// The path attributes.
		/// </param>
		public TransferPath(string sourcePath, TransferPathAttributes pathAttributes)
			: this(sourcePath, pathAttributes, string.Empty, TransferDirection.None)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// The  source path.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
		/// </param>
		public TransferPath(string sourcePath, string targetPath)
			: this(sourcePath, targetPath, TransferDirection.None)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// The  source path.
		/// </param>
		/// <param name="pathAttributes">
		/// The path attributes.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
		/// </param>
		public TransferPath(string sourcePath, TransferPathAttributes pathAttributes, string targetPath)
			: this(sourcePath, pathAttributes, targetPath, TransferDirection.None)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// The  source path.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
		/// </param>
		/// <param name="direction">
		/// The transfer direction.
		/// </param>
		public TransferPath(string sourcePath, string targetPath, TransferDirection direction)
			: this(sourcePath, targetPath, direction, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// Gets the source file path.
		/// </param>
		/// <param name="pathAttributes">
		/// The path attributes.
		/// </param>
		/// <param name="targetPath">
		/// The target target path.
		/// </param>
		/// <param name="direction">
		/// The transfer direction.
		/// </param>
		public TransferPath(string sourcePath, TransferPathAttributes pathAttributes, string targetPath, TransferDirection direction)
			: this(sourcePath, pathAttributes, targetPath, direction, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// The source path.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
		/// </param>
		/// <param name="direction">
		/// The direction.
		/// </param>
		/// <param name="targetFileName">
		/// The target file name associated with the target path.
		/// </param>
		public TransferPath(string sourcePath, string targetPath, TransferDirection direction, string targetFileName)
			: this(sourcePath, TransferPathAttributes.File, targetPath, direction, targetFileName)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// The source path.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
		/// </param>
		/// <param name="direction">
		/// The direction.
		/// </param>
		/// <param name="bytes">
		/// The size of the path in bytes.
		/// </param>
		public TransferPath(string sourcePath, string targetPath, TransferDirection direction, long bytes)
			: this(sourcePath, TransferPathAttributes.File, targetPath, direction, null, bytes)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// Gets the source file path.
		/// </param>
		/// <param name="pathAttributes">
		/// The path attributes.
		/// </param>
		/// <param name="targetPath">
		/// The target target path.
		/// </param>
		/// <param name="direction">
		/// The transfer direction.
		/// </param>
		/// <param name="targetFileName">
		/// The target file name associated with the target path.
		/// </param>
		public TransferPath(string sourcePath, TransferPathAttributes pathAttributes, string targetPath, TransferDirection direction, string targetFileName)
			: this(sourcePath, pathAttributes, targetPath, direction, targetFileName, 0)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="sourcePath">
		/// The  source path.
		/// </param>
		/// <param name="pathAttributes">
		/// The path attributes.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
		/// </param>
		/// <param name="direction">
		/// Gets the transfer direction.
		/// </param>
		/// <param name="targetFileName">
		/// The target file name associated with the target path.
		/// </param>
		/// <param name="bytes">
		/// Gets or sets the size of the path in bytes.
		/// </param>
		public TransferPath(string sourcePath, TransferPathAttributes pathAttributes, string targetPath, TransferDirection direction, string targetFileName, long bytes)
		{
			// SourcePath and TargetPath go through their setters, which leave the pre-resolved
			// values null until a path is assigned a second time.
			this.Data = null;
			this.Direction = direction;
			this.Bytes = bytes;
			this.Order = 0;
			this.PathAttributes = pathAttributes;
			this.PreResolvedSourcePath = null;
			this.PreResolvedTargetPath = null;
			this.SourcePath = sourcePath;
			this.SourcePathId = null;
			this.Tag = null;
			this.TargetFileName = targetFileName;
			this.TargetPath = targetPath;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferPath"/> class.
		/// </summary>
		/// <param name="source">The object to copy.</param>
		public TransferPath(TransferPath source)
		{
			if (source == null)
			{
				throw new ArgumentNullException(nameof(source));
			}

			this.Bytes = source.Bytes;
			// Data gets its own dictionary, so later AddData calls on either copy do not affect
			// the other; the stored values themselves are shared.
			this.Data = source.Data != null ? new ConcurrentDictionary<string, object>(source.Data) : null;
			this.Direction = source.Direction;
			this.PathAttributes = source.PathAttributes;
			this.Order = source.Order;
			this.SourcePath = source.SourcePath;
			this.SourcePathId = source.SourcePathId;
			this.Tag = source.Tag;
			this.TargetFileName = source.TargetFileName;
			this.TargetPath = source.TargetPath;
			// The pre-resolved paths are assigned after SourcePath and TargetPath, because those
			// setters would otherwise overwrite them with the copy's earlier null values.
			this.PreResolvedSourcePath = source.PreResolvedSourcePath;
			this.PreResolvedTargetPath = source.PreResolvedTargetPath;
		}

		/// <summary>
		/// Gets or sets the size of the path in bytes.
		/// </summary>
		public long Bytes { get; set; }

		/// <summary>
		/// Gets the data associated with the path.
		/// </summary>
		public IReadOnlyDictionary<string, object> Data { get; private set; }

		/// <summary>
		/// Gets or sets the transfer direction.
		/// </summary>
		public TransferDirection Direction { get; set; }

		/// <summary>
		/// Gets or sets the order.
		/// </summary>
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets the path attributes.
		/// </summary>
		public TransferPathAttributes PathAttributes { get; set; }

		/// <summary>
		/// Gets or sets the source file path.
		/// </summary>
		public string SourcePath
		{
			get
			{
				return this.sourcePath;
			}

			set
			{
				// Only the first value replaced is remembered: set to "a", then "b", then "c" and
				// PreResolvedSourcePath stays "a".
				if (string.IsNullOrEmpty(this.PreResolvedSourcePath))
				{
					this.PreResolvedSourcePath = this.sourcePath;
				}

				this.sourcePath = value;
			}
		}

		/// <summary>
		/// Gets or sets the source path identifier.
		/// </summary>
		public long? SourcePathId { get; set; }

		/// <summary>
		/// Gets or sets the object that has additional data.
		/// </summary>
		public object Tag { get; set; }

		/// <summary>
		/// Gets or sets the target file or folder path.
		/// </summary>
		public string TargetPath
		{
			get
			{
				return this.targetPath;
			}

			set
			{
				// As with SourcePath, only the first replaced target value is kept as the
				// pre-resolved target path.
				if (string.IsNullOrEmpty(this.PreResolvedTargetPath))
				{
					this.PreResolvedTargetPath = this.targetPath;
				}

				this.targetPath = value;
			}
		}

		/// <summary>
		/// Gets or sets the target file name associated with the target path.
		/// </summary>
		public string TargetFileName { get; set; }

		/// <summary>
		/// Gets or sets the pre resolved source path.
		/// </summary>
		internal string PreResolvedSourcePath { get; set; }

		/// <summary>
		/// Gets or sets the pre resolved target path.
		/// </summary>
		internal string PreResolvedTargetPath { get; set; }

		/// <summary>
		/// Tests equality of the given Transfer Paths.
		/// </summary>
		/// <param name="x">
		/// The left Transfer Path.
		/// </param>
		/// <param name="y">
		/// The right Transfer Path.
		/// </param>
		/// <returns>
		/// True if both Transfer Paths are equal; otherwise false.
		/// </returns>
		public static bool operator ==(TransferPath x, TransferPath y)
		{
			if (ReferenceEquals(x, y))
			{
				return true;
			}

			if ((object)x == null)
			{
				return false;
			}

			if ((object)y == null)
			{
				return false;
			}

			// Strings compare ordinally ignoring case; Order, SourcePathId, Tag and the
			// pre-resolved paths do not take part in equality.
			return x.Direction == y.Direction &&
				x.Bytes == y.Bytes &&
				Convert.ToUInt64(x.PathAttributes) == Convert.ToUInt64(y.PathAttributes) &&
				String.Compare(x.SourcePath, y.SourcePath, StringComparison.OrdinalIgnoreCase) == 0 &&
				String.Compare(x.TargetFileName, y.TargetFileName, StringComparison.OrdinalIgnoreCase) == 0 &&
				String.Compare(x.TargetPath, y.TargetPath, StringComparison.OrdinalIgnoreCase) == 0 &&
				((x.Data == null && y.Data == null) ||
					DictionaryExtensions.IsEqual(
						(ConcurrentDictionary<string, object>)x.Data,
						(ConcurrentDictionary<string, object>)y.Data));
		}

		/// <summary>
		/// Tests inequality of the given Transfer Paths.
		/// </summary>
		/// <param name="x">
		/// The left Transfer Path.
		/// </param>
		/// <param name="y">
		/// The right Transfer Path.
		/// </param>
		/// <returns>
		/// True if both Transfer Paths are not equal; otherwise false.
		/// </returns>
		public static bool operator !=(TransferPath x, TransferPath y)
		{
			return !(x == y);
		}

		/// <summary>
		/// Adds data to the path.
		/// </summary>
		/// <param name="key">The data key.</param>
		/// <param name="value">The data value.</param>
		public void AddData(string key, object value)
		{
			// An empty key is rejected the same way as a null key.
			if (string.IsNullOrEmpty(key))
			{
				throw new ArgumentNullException(nameof(key));
			}

			if (this.Data == null)
			{
				this.Data = new ConcurrentDictionary<string, object>();
			}

			// TryAdd keeps the first value stored for a key; a second AddData with the same key is
			// ignored.
			var data = this.Data as ConcurrentDictionary<string, object>;
			data.TryAdd(key, value);
		}

		/// <summary>
		/// Gets a hash code for the object.
		/// </summary>
		/// <returns>
		/// The hash code for the object.
		/// </returns>
		public override int GetHashCode()
		{
			// Unchecked lets the multiply and xor steps wrap on overflow instead of throwing.
			unchecked
			{
				var result = this.SourcePath != null ? StringComparer.OrdinalIgnoreCase.GetHashCode(this.SourcePath) : 0;
				result = (result * 397) ^ this.Bytes.GetHashCode();
				result = (result * 397) ^ this.Direction.GetHashCode();
				result = (result * 397) ^ this.PathAttributes.GetHashCode();
				result = (result * 397) ^ (!string.IsNullOrEmpty(this.TargetFileName) ? StringComparer.OrdinalIgnoreCase.GetHashCode(this.TargetFileName) : 0);
				result = (result * 397) ^ (!string.IsNullOrEmpty(this.TargetPath) ? StringComparer.OrdinalIgnoreCase.GetHashCode(this.TargetPath) : 0);

				// Data adds to the hash only when present, so paths without data hash from their
				// fields alone.
				if (this.Data != null)
				{
					result = result ^ this.Data.Count;
				}

				return result;
			}
		}

		/// <summary>
		/// Creates a copy of this transfer path.
		/// </summary>
		/// <returns>Returns a deep copy of this transfer path object.</returns>
		public TransferPath DeepCopy()
		{
			return new TransferPath(this);
		}

		/// <summary>
		/// Tests whether the Transfer Path is equal to another object.
		/// </summary>
		/// <param name="obj">
		/// An object to compare to this Transfer Path.
		/// </param>
		/// <returns>
		/// True if the object is equivalent to this version of Transfer Path; else false.
		/// </returns>
		public override bool Equals(object obj)
		{
			return this.Equals(obj as TransferPath);
		}

		/// <summary>
		/// Compares this Transfer Path to another.
		/// </summary>
		/// <param name="other">
		/// The Transfer Path to compare to this path.
		/// </param>
		/// <returns>
		/// Returns true if both Transfer Paths are the same; otherwise false.
		/// </returns>
		public bool Equals(TransferPath other)
		{
			// A null argument is never equal, even though == treats two nulls as equal.
			if (ReferenceEquals(other, null))
			{
				return false;
			}

			if (ReferenceEquals(this, other))
			{
				return true;
			}

			return this.Direction == other.Direction &&
				this.Bytes == other.Bytes &&
				Convert.ToUInt64(this.PathAttributes) == Convert.ToUInt64(other.PathAttributes) &&
				String.Compare(this.SourcePath, other.SourcePath, StringComparison.OrdinalIgnoreCase) == 0 &&
				String.Compare(this.TargetFileName, other.TargetFileName, StringComparison.OrdinalIgnoreCase) == 0 &&
				String.Compare(this.TargetPath, other.TargetPath, StringComparison.OrdinalIgnoreCase) == 0 &&
				((this.Data == null && other.Data == null) ||
					DictionaryExtensions.IsEqual(
						(ConcurrentDictionary<string, object>)this.Data,
						(ConcurrentDictionary<string, object>)other.Data));
		}

		/// <summary>
		/// Reverts paths to the pre-resolved paths.
		/// </summary>
		public void RevertPaths()
		{
			// After reverting, SourcePath and PreResolvedSourcePath hold the same value; an empty
			// pre-resolved value leaves the current path in place.
			if (!string.IsNullOrEmpty(this.PreResolvedSourcePath))
			{
				this.SourcePath = this.PreResolvedSourcePath;
				this.PreResolvedSourcePath = this.SourcePath;
			}

			if (!string.IsNullOrEmpty(this.PreResolvedTargetPath))
			{
				this.TargetPath = this.PreResolvedTargetPath;
				this.PreResolvedTargetPath = this.TargetPath;
			}
		}

		/// <summary>
		/// Validates the transfer path attributes.
		/// </summary>
		/// <exception cref="TransferPathAttributeException">
		/// Thrown if an attributes state is invalid.
		/// </exception>
		public void ValidateAttributes()
		{
			// A path must carry exactly one of File or Directory and must not carry None.
			if (!this.PathAttributes.HasFlag(TransferPathAttributes.File) &&
				!this.PathAttributes.HasFlag(TransferPathAttributes.Directory) ||
				this.PathAttributes.HasFlag(TransferPathAttributes.None))
			{
				throw new TransferPathAttributeException(
					CoreStrings.TransferPathMustBeFileOrDirectoryExceptionMessage);
			}

			if (this.PathAttributes.HasFlag(TransferPathAttributes.File) &&
				this.PathAttributes.HasFlag(TransferPathAttributes.Directory))
			{
				throw new TransferPathAttributeException(
					CoreStrings.TransferPathCannotBeFileAndDirectoryExceptionMessage);
			}

			// A File path may not also be marked Empty; that combination is only allowed for a
			// Directory.
			if (this.PathAttributes.HasFlag(TransferPathAttributes.File) &&
				this.PathAttributes.HasFlag(TransferPathAttributes.Empty))
			{
				throw new TransferPathAttributeException(
					CoreStrings.TransferPathEmptyFileExceptionMessage);
			}
		}
	}
}
