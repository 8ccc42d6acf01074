/*
 * A cached directory node that also records whether the directory is empty, fixed at construction,
 * for users of IExtendedDirectory.
 */
using System;
using Relativity.Transfer.Enumeration.Interfaces;

namespace Relativity.Transfer.Enumeration.Adapters
{
    internal sealed class ExtendedDirectoryNode : CachedDirectoryNode, IExtendedDirectory
    {
        public bool IsEmpty { get; }

        internal ExtendedDirectoryNode(string name, Relativity.DataTransfer.Nodes.INode parentNode, DateTime modified, bool isEmpty)
            : base(name, parentNode, modified)
        {
            IsEmpty = isEmpty;
        }
    }
}
