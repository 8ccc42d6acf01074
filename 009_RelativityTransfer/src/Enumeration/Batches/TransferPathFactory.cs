/*
 * Maps an enumerated node to a TransferPath: a file keeps its name and size, a directory is marked
 * as an empty directory, and any other node type throws ArgumentException. The target is the
 * configured directory alone, or, when directories are preserved, that directory joined with the
 * node's path relative to the root, with separators converted to the target's Unix or Windows
 * style.
 */
using System;
using System.Text;
using Relativity.DataTransfer.Nodes;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.Enumeration.Batches
{
	internal class TransferPathFactory
	{
		private readonly TransferPathParameters _parameters;

		public TransferPathFactory(TransferPathParameters parameters)
		{
			_parameters = parameters;
		}

		public TransferPath Create(INode node, INode rootNode, TransferDirection direction, long fileNumber = 0)
		{
			switch (node)
			{
				case IDirectory directoryNode:
					return CreateTransferPathForEmptyDirectory(rootNode, directoryNode, fileNumber, direction);
				case IFile fileItem:
					return CreateFileTransferPath(rootNode, fileItem, fileNumber, direction);
				default:
					throw new ArgumentException(nameof(node));
			}
		}

		private TransferPath CreateFileTransferPath(INode rootNode, IFile fileItem, long fileNumber, TransferDirection direction)
		{
			string targetPath = GetTargetPath(rootNode, fileItem);

			// Convert.ToInt32 throws OverflowException when the number falls outside the int
			// range.
			TransferPath transferPath = new TransferPath(fileItem.AbsolutePath, TransferPathAttributes.File, targetPath, direction, fileItem.Name, fileItem.Size)
			{
				Order = Convert.ToInt32(fileNumber)
			};

			return transferPath;
		}

		private TransferPath CreateTransferPathForEmptyDirectory(INode rootNode, INode emptyDirectoryNode, long fileNumber, TransferDirection direction)
		{
			string targetPath = GetTargetPath(rootNode, emptyDirectoryNode);

			TransferPath transferPath = new TransferPath(emptyDirectoryNode.AbsolutePath, TransferPathAttributes.Directory | TransferPathAttributes.Empty, targetPath, direction)
			{
				Order = Convert.ToInt32(fileNumber)
			};

			return transferPath;
		}

		private string GetTargetPath(INode rootNode, INode node)
		{
			if (!_parameters.PreserveDirectories)
			{
				return _parameters.TargetDirectory.AbsolutePath;
			}

			string subDirectory = rootNode.FindRelativePath(node);

			return BuildTargetPath(_parameters.TargetDirectory.AbsolutePath, subDirectory);
		}

		private string BuildTargetPath(string targetPath, string subDirectory)
		{
			StringBuilder builder = new StringBuilder(targetPath);
			// An empty target path is returned as is, with no subdirectory appended and no
			// separators replaced.
			if (builder.Length <= 0)
			{
				return builder.ToString();
			}

			if (!string.IsNullOrEmpty(subDirectory))
			{
				builder.Append(PathConstants.DirectorySeparatorAsString);
				builder.Append(subDirectory);
			}

			// The replacement runs over the whole string, so it converts the separators already
			// inside the target and relative paths as well as the one just appended.
			if (_parameters.IsTargetPathUnix)
			{
				builder.Replace(PathConstants.DirectorySeparatorAsString, PathConstants.UnixDirectorySeparator);
			}
			else
			{
				builder.Replace(PathConstants.UnixDirectorySeparator, PathConstants.WindowsSingleCharDirectorySeparator.ToString());
			}

			return builder.ToString();
		}
	}
}
