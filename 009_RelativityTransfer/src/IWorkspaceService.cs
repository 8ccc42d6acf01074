namespace Relativity.Transfer
{
	using System.Collections.Generic;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Encapsulates relativity workspace services.
	/// </summary>
	public interface IWorkspaceService
	{
		/// <summary>
		/// Gets a description of a client transfer connection to Relativity.
		/// </summary>
		RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets or sets a maximum number of retry attempts before a communication failure should be reported.
		/// </summary>
		int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets a maximum amount of time in seconds before a communication failure should be reported.
		/// </summary>
		double TimeoutSeconds { get; set; }

		/// <summary>
		/// Gets a list of workspaces.
		/// </summary>
		/// <returns>Workspaces.</returns>
		Task<IEnumerable<Workspace>> GetAllWorkspacesAsync();

		/// <summary>
		/// Gets a list of workspaces.
		/// </summary>
		/// <param name="details">
		/// How much information to retrieve.
		/// </param>
		/// <returns>Workspaces.</returns>
		Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(bool details);

		/// <summary>
		/// Gets a list of workspaces.
		/// </summary>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>Workspaces.</returns>
		Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(CancellationToken token);

		/// <summary>
		/// Gets a list of workspaces.
		/// </summary>
		/// <param name="details">
		/// How much information to retrieve.
		/// </param>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>Workspaces.</returns>
		Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(bool details, CancellationToken token);

		/// <summary>
		/// Gets a list of workspaces.
		/// </summary>
		/// <param name="condition">
		/// The condition.
		/// </param>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>Workspaces.</returns>
		Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(string condition, CancellationToken token);

		/// <summary>
		/// Gets a list of workspaces.
		/// </summary>
		/// <param name="condition">
		/// The condition.
		/// </param>
		/// <param name="details">
		/// How much information to retrieve.
		/// </param>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>Workspaces.</returns>
		Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(
			string condition,
			bool details,
			CancellationToken token);

		/// <summary>
		/// Gets a workspace.
		/// </summary>
		/// <returns>Workspace.</returns>
		Task<Workspace> GetWorkspaceAsync();

		/// <summary>
		/// Gets a workspace.
		/// </summary>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>Workspace.</returns>
		Task<Workspace> GetWorkspaceAsync(CancellationToken token);

		/// <summary>
		/// Gets a workspace.
		/// </summary>
		/// <param name="workspaceArtifactId">
		/// The workspace artifact identifier.
		/// </param>
		/// <returns>Workspace.</returns>
		Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId);

		/// <summary>
		/// Gets a workspace.
		/// </summary>
		/// <param name="workspaceArtifactId">
		/// The workspace artifact identifier.
		/// </param>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>Workspace.</returns>
		Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId, CancellationToken token);

		/// <summary>
		/// Gets file share resource servers.
		/// </summary>
		/// <returns>File share resource servers.</returns>
		Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync();

		/// <summary>
		/// Gets file share resource servers.
		/// </summary>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>File share resource servers.</returns>
		Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(CancellationToken token);

		/// <summary>
		/// Gets file share resource servers for a specific workspace.
		/// </summary>
		/// <param name="workspaceArtifactId">
		/// The workspace artifact identifier.
		/// </param>
		/// <returns>File share resource servers.</returns>
		Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(int workspaceArtifactId);

		/// <summary>
		/// Gets file share resource servers for a specific workspace.
		/// </summary>
		/// <param name="workspaceArtifactId">
		/// The workspace artifact identifier.
		/// </param>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>File share resource servers.</returns>
		Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(
			int workspaceArtifactId,
			CancellationToken token);

		/// <summary>
		/// Gets SQL resource servers.
		/// </summary>
		/// <returns>SQL resource servers.</returns>
		Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync();

		/// <summary>
		/// Gets SQL resource servers.
		/// </summary>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>SQL resource servers.</returns>
		Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync(CancellationToken token);

		/// <summary>
		/// Gets SQL resource servers for a specific workspace.
		/// </summary>
		/// <param name="workspaceArtifactId">
		/// The workspace artifact identifier.
		/// </param>
		/// <returns>SQL resource servers.</returns>
		Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync(int workspaceArtifactId);

		/// <summary>
		/// Gets SQL resource servers for a specific workspace.
		/// </summary>
		/// <param name="workspaceArtifactId">
		/// The workspace artifact identifier.
		/// </param>
		/// <param name="token">
		/// The token.
		/// </param>
		/// <returns>SQL resource servers.</returns>
		Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync(int workspaceArtifactId, CancellationToken token);
	}
}
