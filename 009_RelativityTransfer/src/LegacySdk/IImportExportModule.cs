using Relativity.Kepler.Services;

namespace Relativity.DataTransfer.Legacy.SDK.ImportExport
{
	/// <summary>
	/// The module of the legacy import/export services: its route prefix, followed by the services' namespace
	/// version (v1), leads every service's route.
	/// </summary>
	[ServiceModule("Legacy Data Transfer Module")]
	[RoutePrefix("relativity-data-transfer-legacy", VersioningStrategy.Namespace)]
	public interface IImportExportModule
	{
	}
}
