/*
 * Public Kepler contract for workspace folders: create, update, query, tree and path reads, moves,
 * and deletion of unused folders. Every call except QuerySubsetAsync takes the workspace artifact
 * ID first. Deletion has an overload that adds progress reporting, and moves have overloads that
 * add progress reporting, cancellation or both.
 */
namespace Relativity.Services.Folder
{
	using System;
	using System.Collections.Generic;
	using System.Threading;
	using System.Threading.Tasks;
	using Relativity.Services.DataContracts.DTOs.Folder;
	using Relativity.Kepler.Services;

	[WebService("Folder Manager")]
	[ServiceAudience(Audience.Public)]
	public interface IFolderManager : System.IDisposable
	{
		Task<int> CreateSingleAsync(int workspaceArtifactID, Folder model);

		Task UpdateSingleAsync(int workspaceArtifactID, Folder model);

		Task<FolderResultSet> QueryAsync(int workspaceArtifactID, Relativity.Services.Query query);

		Task<FolderResultSet> QueryAsync(int workspaceArtifactID, Relativity.Services.Query query, int length);

		/// <summary>
		/// Unlike the other members it has no workspace argument and is addressed only by token,
		/// start and length.
		/// </summary>
		Task<FolderResultSet> QuerySubsetAsync(string queryToken, int start, int length);

		Task<Folder> GetWorkspaceRootAsync(int workspaceArtifactID);

		Task<List<Folder>> GetChildrenAsync(int workspaceArtifactID, int parentId);

		Task<List<FolderPath>> GetFullPathListAsync(int workspaceArtifactID, List<int> artifactIDs);

		Task<List<Folder>> GetFolderTreeAsync(int workspaceArtifactId, List<int> expandedNodes);

		/// <summary>
		/// Same as the overload above, plus a selectedFolderId argument.
		/// </summary>
		Task<List<Folder>> GetFolderTreeAsync(
			int workspaceArtifactId, List<int> expandedNodes, int selectedFolderId);

		Task<List<Folder>> GetFilteredFolderTreeAsync(int workspaceArtifactId, string searchCondition);

		Task<FolderResultSet> DeleteUnusedFoldersAsync(int workspaceArtifactID);

		/// <summary>
		/// Reports ProcessStateProgress, whereas MoveFolderAsync reports MoveProcessStateProgress.
		/// </summary>
		Task<FolderResultSet> DeleteUnusedFoldersAsync(
			int workspaceArtifactID,
			IProgress<Relativity.Services.ProcessStateProgress> progress);

		Task<List<Folder>> GetFolderTreeWithAncestorsAsync(int workspaceArtifactID, List<int> artifactIDs);
		
		Task<FolderStatus> GetAccessStatusAsync(int workspaceArtifactID, int artifactID);

		/// <summary>
		/// The four MoveFolderAsync overloads differ only in the optional CancellationToken and
		/// IProgress parameters; this one has neither.
		/// </summary>
		Task<FolderMoveResultSet> MoveFolderAsync(int workspaceArtifactID, int artifactID, int destinationFolderID);

		Task<FolderMoveResultSet> MoveFolderAsync(
			int workspaceArtifactID,
			int artifactID,
			int destinationFolderID,
			CancellationToken cancel);

		Task<FolderMoveResultSet> MoveFolderAsync(
			int workspaceArtifactID,
			int artifactID,
			int destinationFolderID,
			IProgress<MoveProcessStateProgress> progress);

		Task<FolderMoveResultSet> MoveFolderAsync(
			int workspaceArtifactID,
			int artifactID,
			int destinationFolderID,
			CancellationToken cancel,
			IProgress<MoveProcessStateProgress> progress);
	}
}
