/*
 * Builds a node's directory path relative to a root by walking up its parent chain, joining
 * ancestor names only.
 */
namespace Relativity.Transfer.Paths
{
    using System;
    using System.Text;
    using Relativity.DataTransfer.Nodes;

    public static class NodeExtensions
    {
        public static string FindRelativePath(this INode rootNode, INode node)
        {
            if (!rootNode.Context.Equals(node.Context))
            {
                throw new ArgumentException("Nodes come from different contexts - it can be impossible to determine a relative path between them", nameof(node));
            }

            INode processedNode = node;
            StringBuilder builder = new StringBuilder();
            // For root/a/b/file the loop adds "b/" then "a/b/" and stops at root; trimming the
            // trailing separator gives "a/b".
            while (processedNode?.Parent != null && !processedNode.Parent.Equals(rootNode))
            {
                builder.Insert(0, processedNode.Parent.Name + PathConstants.DirectorySeparatorAsString);
                processedNode = processedNode.Parent;
            }

            if (builder.Length == 0)
            {
                return string.Empty;
            }

            builder.Remove(builder.Length - 1, 1); // remove the last /

            // The top was reached without meeting root, so no relative path exists; a parentless
            // node returns empty earlier.
            if (processedNode?.Parent == null)
            {
                return null;
            }

            return builder.ToString();
        }
    }
}
