namespace Relativity.Transfer
{
	/// <summary>
	/// Defines an instance of the class that contains file storage search context.
	/// </summary>
	public sealed class FileStorageSearchContext
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="FileStorageSearchContext" /> class.
		/// </summary>
		public FileStorageSearchContext()
		{
			// The defaults leave every filter unset. A plain new context therefore has WorkspaceId
			// 0 and goes to the all-pools search.
			this.ResourcePoolCondition = null;
			this.ResourcePoolName = null;
			this.ResourceServerId = 0;
			this.ResourceServerCondition = null;
			this.WorkspaceCondition = null;
			this.WorkspaceId = 0;
		}

		/// <summary>
		/// Gets the empty search context.
		/// </summary>
		/// <value>
		/// The empty context.
		/// </value>
		public static FileStorageSearchContext Empty => new FileStorageSearchContext { WorkspaceId = -1 };

		/// <summary>
		/// Gets the resource pool condition.
		/// </summary>
		/// <value>
		/// The resource pool condition.
		/// </value>
		public string ResourcePoolCondition { get; set; }

		/// <summary>
		/// Gets the resource pool name.
		/// </summary>
		/// <value>
		/// The resource pool name.
		/// </value>
		public string ResourcePoolName { get; set; }

		/// <summary>
		/// Gets the resource server condition.
		/// </summary>
		/// <value>
		/// The resource server condition.
		/// </value>
		public string ResourceServerCondition { get; set; }

		/// <summary>
		/// Gets the resource server artifact ID.
		/// </summary>
		/// <value>
		/// The resource server artifact ID.
		/// </value>
		public int ResourceServerId { get; set; }

		/// <summary>
		/// Gets the workspace condition.
		/// </summary>
		/// <value>
		/// The workspace condition.
		/// </value>
		public string WorkspaceCondition { get; set; }

		/// <summary>
		/// Gets the workspace artifact ID.
		/// </summary>
		/// <value>
		/// The workspace artifact ID.
		/// </value>
		public int WorkspaceId { get; set; }
	}
}
