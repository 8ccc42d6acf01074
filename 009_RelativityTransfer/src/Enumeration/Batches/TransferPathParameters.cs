/*
 * Validates and holds the settings for building transfer paths. The target must be a directory or
 * a drive, or the constructor throws ArgumentException, and whether it is a Unix path is worked
 * out once from its absolute path.
 */
using System;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Batches
{
	internal class TransferPathParameters
	{
		public TransferPathParameters(INode targetDirectory, bool preserveDirectories, TransferDirection transferDirection)
		{
			if (!targetDirectory.IsDirectory() && !targetDirectory.IsDrive())
			{
				throw new ArgumentException("The target should be a directory or a disk drive.", nameof(targetDirectory));
			}

			TargetDirectory = targetDirectory;
			IsTargetPathUnix = PathHelper.IsUnixPath(targetDirectory.AbsolutePath);
			PreserveDirectories = preserveDirectories;
			TransferDirection = transferDirection;
		}

		public INode TargetDirectory { get; }

		public bool IsTargetPathUnix { get; }

		public bool PreserveDirectories { get; }

		public TransferDirection TransferDirection { get; }
	}
}
