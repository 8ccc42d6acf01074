namespace Relativity.DataTransfer.Nodes
{
	using System;

	/// <summary>
	/// A node whose path is its parent's path joined with its own name; two nodes are equal when they stand for
	/// the same path of the same file system.
	/// </summary>
	public abstract class NodeBase : INode
	{
		protected NodeBase(string name, INode parent)
		{
			this.Name = name;
			this.Parent = parent;
		}

		/// <inheritdoc />
		public string Name { get; }

		/// <inheritdoc />
		public INode Parent { get; }

		/// <inheritdoc />
		public NodeContext Context => this.Parent?.Context ?? NodeContext.Local;

		/// <inheritdoc />
		public virtual string AbsolutePath
		{
			get
			{
				if (this.Parent == null)
				{
					return this.Name;
				}

				// A parent ending with a separator (a root such as "C:\" or "/") is not given a second one.
				return this.Parent.AbsolutePath.TrimEnd(PathConstants.WindowsSingleCharDirectorySeparator, PathConstants.UnixDirectorySeparator[0])
					+ PathConstants.DirectorySeparatorAsString + this.Name;
			}
		}

		public override bool Equals(object obj)
		{
			return obj is INode node && ReferenceEquals(node.Context, this.Context)
				&& string.Equals(node.AbsolutePath, this.AbsolutePath, StringComparison.Ordinal);
		}

		public override int GetHashCode()
		{
			return this.AbsolutePath?.GetHashCode() ?? 0;
		}
	}
}
