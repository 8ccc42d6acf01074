/*
 * Public Kepler contract for workspace field operations: it reads Bates fields, view field IDs and
 * unique values, and sets filter type, overlay behavior and propagation targets.
 */
namespace Relativity.Services.FieldManager
{
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.DataContracts.DTOs.Results;
	using Relativity.Services.Field;

	[WebService("Field Manager Service")]
	[ServiceAudience(Relativity.Kepler.Services.Audience.Public)]
	public interface IFieldManager : System.IDisposable
	{
		Task<List<FieldRef>> RetrieveBeginBatesFieldsAsync(int workspaceArtifactId);

		/// <summary>
		/// Returns int?, so a null result must be handled before the value can serve as an int
		/// artifactViewFieldId.
		/// </summary>
		Task<int?> RetrieveArtifactViewFieldIdAsync(int workspaceArtifactId, int fieldArtifactId);

		Task UpdateFilterTypeAsync(int workspaceArtifactId, int artifactViewFieldId, string filterType);

		Task SetOverlayBehaviorAsync(int workspaceArtifactId, int fieldArtifactId, bool fieldOverlayBehavior);

		Task SetPropagateToAsync(
			int workspaceArtifactId,
			int fieldArtifactId,
			IEnumerable<int> relationalFieldArtifactIDs);

		Task<UniqueFieldValuesResult> RetrieveUniqueFieldValuesAsync(
			int workspaceId,
			int artifactTypeId,
			string fieldName);
	}
}
