/*
 * A directory node that computes its absolute path from the base implementation on first access
 * and then returns the stored value; the Lazy mode lets only one thread run that computation.
 */
using System;
using System.Threading;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Adapters
{
    internal class CachedDirectoryNode : DirectoryNode
    {
        private readonly Lazy<string> _cachedAbsolutePath;

        internal CachedDirectoryNode(string name, INode parentNode, DateTime modified)
            : base(name, parentNode, modified)
        {
            _cachedAbsolutePath = new Lazy<string>(() => base.AbsolutePath, LazyThreadSafetyMode.ExecutionAndPublication);
        }

        public override string AbsolutePath => _cachedAbsolutePath.Value;
    }
}
