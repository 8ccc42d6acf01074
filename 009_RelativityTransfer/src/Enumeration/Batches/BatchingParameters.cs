/*
 * Bundles the source root, the batch serialization directory and the target path settings. The
 * shorter constructors chain into the last one, defaulting preserveFolders to true and wrapping
 * the target directory and direction in a TransferPathParameters.
 */
using Relativity.DataTransfer.Nodes;
using System;

namespace Relativity.Transfer.Enumeration.Batches
{
	internal class BatchingParameters
	{
		public BatchingParameters(INode sourceRootDirectory, INode targetDirectory, IDirectory batchSerializationDirectory, TransferDirection direction) : this(sourceRootDirectory, targetDirectory, batchSerializationDirectory, true, direction)
		{
		}

		public BatchingParameters(INode sourceRootDirectory, INode targetDirectory, IDirectory batchSerializationDirectory, bool preserveFolders, TransferDirection direction)
			: this(sourceRootDirectory, batchSerializationDirectory, new TransferPathParameters(targetDirectory, preserveFolders, direction))
		{
		}

		public BatchingParameters(INode sourceRootDirectory, IDirectory batchSerializationDirectory, TransferPathParameters transferPathParameters)
		{
			// Rejects any source root that is neither an IDirectory nor an IDrive, so a single
			// file or a null node throws ArgumentException here.
			if (sourceRootDirectory is IDirectory == false && sourceRootDirectory is IDrive == false)
			{
				throw new ArgumentException("The source should be a directory or a disk drive.", nameof(sourceRootDirectory));
			}

			this.SourceRootDirectory = sourceRootDirectory;
			this.BatchSerializationDirectory = batchSerializationDirectory;
			this.TransferPathParameters = transferPathParameters;
		}

		public INode SourceRootDirectory { get; }

		/// <summary>
		/// Not stored on its own; it is always read through TransferPathParameters.
		/// </summary>
		public INode TargetDirectory => this.TransferPathParameters.TargetDirectory;

		public IDirectory BatchSerializationDirectory { get; }

		public TransferPathParameters TransferPathParameters { get; }
	}
}
