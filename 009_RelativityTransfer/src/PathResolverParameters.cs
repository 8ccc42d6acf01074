namespace Relativity.Transfer
{
	/// <summary>
	/// Represents parameters passed to a path resolver's Resolve method.
	/// </summary>
	public sealed class PathResolverParameters
	{
		/// <summary>
		/// Gets or sets the workspace associated with a transfer. The Transfer Client uses information from the
		/// Workspace object should a PathResolver require it. Current use cases that require this include using
		/// SharePoint mapped network drives and resolving workspace file path locations in Relativity.
		/// </summary>
		public Workspace Workspace
		{
			get;
			// The setter is internal, so only code inside this assembly can attach the workspace;
			// callers outside it read what the client supplied.
			internal set;
		}
	}
}
