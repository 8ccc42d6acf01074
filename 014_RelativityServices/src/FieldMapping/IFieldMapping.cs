namespace Relativity.Services.FieldMapping
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;

	/// <summary>
	/// Represents a field mapping service.
	/// </summary>
	[WebService("FieldMappingService")]
	[ServiceAudience(Relativity.Kepler.Services.Audience.Public)]
	public interface IFieldMapping : IDisposable
	{
		/// <summary>
		/// Clears cached field mapping data.
		/// </summary>
		Task ClearCachedDataAsync();

		/// <summary>
		/// Gets all mapped fields.
		/// </summary>
		/// <param name="workspaceArtifactId">The Workspace identifier.</param>
		/// <param name="fieldsToAppend">Field GUIDs.</param>
		/// <param name="dataSourceId">The Data Source identifier.</param>
		/// <returns>Array of <see cref="ExternalMapping"/> elements.</returns>
		Task<ExternalMapping[]> GetAllMappedFieldsAsync(int workspaceArtifactId, Guid[] fieldsToAppend, int dataSourceId);

		/// <summary>
		/// Get mapped field GUIDs.
		/// </summary>
		/// <param name="workspaceArtifactId">The Workspace identifier.</param>
		/// <returns>Field GUIDs.</returns>
		Task<Guid[]> GetAutomappedFieldGuidsAsync(int workspaceArtifactId);

		/// <summary>
		/// Gets the field mapping availability.
		/// </summary>
		/// <param name="workspaceArtifactId">The Workspace identifier.</param>
		/// <returns>The field mapping status.</returns>
		Task<bool> IsFieldMappingAvailableAsync(int workspaceArtifactId);

		/// <summary>
		/// Gets mappable source fields.
		/// </summary>
		/// <param name="workspaceArtifactId">The Workspace identifier.</param>
		/// <param name="catalogFieldsOnly">If true, include only fields present in the Catalog.</param>
		/// <returns>A list of <see cref="MappableSourceField"/> elements.</returns>
		Task<MappableSourceField[]> GetInvariantFieldsAsync(int workspaceArtifactId, bool catalogFieldsOnly = false);

		/// <summary>
		/// Gets mappable source fields.
		/// </summary>
		/// <param name="fieldMappingRequest">The <see cref="FieldMappingRequest" /> object with the search parameters.</param>
		/// <returns>
		/// The <see cref="FieldMappingResponse" /> object with the read data.
		/// </returns>
		Task<FieldMappingResponse> GetInvariantFieldsPaginatedAsync(FieldMappingRequest fieldMappingRequest);

		/// <summary>
		/// Reads a <see cref="ExternalMapping" />.
		/// </summary>
		/// <param name="workspaceArtifactId">The Workspace identifier.</param>
		/// <param name="fieldArtifactId">The Field Artifact identifier.</param>
		/// <param name="fieldSource">The field source.</param>
		/// <returns>The <see cref="ExternalMapping" /> object with the read data.</returns>
		Task<ExternalMapping> ReadExternalMappingAsync(int workspaceArtifactId, int fieldArtifactId, string fieldSource);

		/// <summary>
		/// Updates a <see cref="ExternalMapping" />.
		/// </summary>
		/// <param name="workspaceArtifactId">The Workspace identifier.</param>
		/// <param name="model">The update data request object.</param>
		/// <returns>Task.</returns>
		Task UpdateExternalMappingAsync(int workspaceArtifactId, ExternalMapping model);

		/// <summary>
		/// Updates a <see cref="ExternalMapping" />.
		/// </summary>
		/// <param name="workspaceArtifactId">The Workspace identifier.</param>
		/// <param name="model">The update data request object.</param>
		/// <returns>A boolean value indicating whether the update data was saved.
		/// If true, the update data object was saved.</returns>
		Task<bool> UpdateExternalMappingWithoutValidationAsync(int workspaceArtifactId, ExternalMapping model);
	}
}
