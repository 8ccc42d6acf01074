/*
 * A file node that keeps the base absolute path after first computing it, so repeated lookups skip
 * rebuilding it; ExecutionAndPublication makes concurrent first calls run the base getter only
 * once.
 */
using System;
using System.Threading;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Adapters
{
    internal class CachedFileNode : FileNode
    {
        private readonly Lazy<string> _cachedAbsolutePath;

        internal CachedFileNode(string name, INode parentNode, DateTime modified, long size)
            : base(name, parentNode, modified, size)
        {
            _cachedAbsolutePath = new Lazy<string>(() => base.AbsolutePath, LazyThreadSafetyMode.ExecutionAndPublication);
        }

        public override string AbsolutePath => _cachedAbsolutePath.Value;
    }
}
