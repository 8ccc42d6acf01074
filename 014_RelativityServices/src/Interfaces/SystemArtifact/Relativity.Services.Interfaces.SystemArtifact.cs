using Relativity.Kepler.Services;
using System;
using System.Threading.Tasks;

namespace Relativity.Services.Interfaces.SystemArtifact
{
	/// <summary>
	/// Represents the service for looking up system artifacts.
	/// </summary>
	[WebService("System Artifact Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace/{workspaceID:int}/systemartifacts")]
	public interface ISystemArtifactManager : IDisposable
	{
		/// <summary>
		/// Read the artifactID of a system artifact.
		/// </summary>
		/// <param name="workspaceID">The ArtifactID of the workspace the artifact is in.</param>
		/// <param name="identifier">The identifier of the system artifactID.</param>
		/// <returns>The artifactID of the system artifact.</returns>
		[HttpGet]
		[Route("{identifier}")]
		Task<int> ReadArtifactIDAsync(int workspaceID, string identifier);

		/// <summary>
		/// Read the artifactType of a system artifact.
		/// </summary>
		/// <param name="workspaceID">The ArtifactID of the workspace the artifact is in.</param>
		/// <param name="identifier">The identifier of the system artifactID.</param>
		/// <returns>The artifactType of the system artifact.</returns>
		[HttpGet]
		[Route("{identifier}/artifacttypeid")]
		Task<int> ReadArtifactTypeIDAsync(int workspaceID, string identifier);
	}
}
