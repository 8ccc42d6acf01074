using Relativity.DataTransfer.Nodes;
using Relativity.Transfer.Paths;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Relativity.Transfer.Enumeration.Filters
{
	/// <summary>
	/// Filters out the <see cref="INode"/> for which there is not sufficient space in the directory structure of <see cref="TransferDirection.Upload"/> combined target path.
	/// </summary>
	public class R1PathSizeFilter : INodeFilter
	{
		private const int _R1_PATH_BYTES_LIMIT = 515;
		private const int _R1_FILE_BYTES_LIMIT = 255;

		private readonly int _targetPathSize;
		private readonly IEnumerable<INode> _sourceDirectories;
		private readonly int _separatorBetweenDirectoryAndFileNameByteSize = Encoding.UTF8.GetByteCount(PathConstants.DirectorySeparatorAsString);

		/// <summary>
		/// Constructor. Creates a new instance of the <see cref="R1PathSizeFilter"/> class.
		/// </summary>
		/// <param name="transferredNodes">The nodes being transferred.</param>
		/// <param name="targetDirectory">The target directory of the transfer.</param>
		public R1PathSizeFilter(IEnumerable<INode> transferredNodes, IDirectory targetDirectory)
		{
			var sourceDirs = GetUniquePaths(transferredNodes.Select(n => n.Parent));
			_sourceDirectories = sourceDirs;
			_targetPathSize = Encoding.UTF8.GetByteCount(targetDirectory.AbsolutePath);
		}

		/// <inheritdoc />
		public string Message
		{
			// ReSharper disable once LocalizableElement - not implemented client side
			get {
				return "The target path or the filename is too big to be transferred to R1. Shorten them, paying attention to the special or language-specific characters. " +
					// ReSharper disable once LocalizableElement - not implemented client side
					$"The overall size of a path should be less than {_R1_PATH_BYTES_LIMIT} bytes, " +
					// ReSharper disable once LocalizableElement - not implemented client side
					$"and a filename should be smaller than {_R1_FILE_BYTES_LIMIT} bytes.";
			}
		}

		/// <inheritdoc />
		public bool IsMet(INode item)
		{
			var relativeSourcePath = _sourceDirectories.Select(dir => dir.FindRelativePath(item)).FirstOrDefault(path => path != null);
			if (relativeSourcePath == null)
			{
				// ReSharper disable once LocalizableElement - not implemented client side
				throw new ArgumentException("The path is external to the defined source directories. Make sure you defined the filter with same nodes as your enumerator", nameof(item));
			}

			var relativePathSize = Encoding.UTF8.GetByteCount(relativeSourcePath);
			var fileNameSize = Encoding.UTF8.GetByteCount(item.Name);
			return _targetPathSize + relativePathSize + _separatorBetweenDirectoryAndFileNameByteSize + fileNameSize > _R1_PATH_BYTES_LIMIT ||
				   fileNameSize > _R1_FILE_BYTES_LIMIT;
		}

		private static IEnumerable<INode> GetUniquePaths(IEnumerable<INode> directories)
		{
			return directories
				.GroupBy(dir => dir.AbsolutePath)
				.Select(samePathGroup => samePathGroup.FirstOrDefault())
				.Where(dir => dir != null);
		}
	}
}
