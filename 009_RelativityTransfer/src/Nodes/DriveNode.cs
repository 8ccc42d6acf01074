namespace Relativity.DataTransfer.Nodes
{
	/// <summary>
	/// A drive, the top of a tree of nodes: its name is its path ("C:\", "\\server\share" or "/").
	/// </summary>
	public class DriveNode : NodeBase, IDrive
	{
		private readonly NodeContext context;

		public DriveNode(string name, NodeContext context)
			: base(name, null)
		{
			this.context = context;
		}

		/// <inheritdoc />
		public override NodeContext Context => this.context;
	}
}
