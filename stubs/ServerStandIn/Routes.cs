// The route areas of the stand-in; each area's file registers its own routes.
namespace ServerStandIn
{
	public partial class StandInServer
	{
		/// <summary>
		/// Registers each area's routes.
		/// </summary>
		partial void MapRoutes()
		{
			this.MapInstanceSettingRoutes();
			this.MapWorkspaceRoutes();
			this.MapStagingRoutes();
			this.MapLegacyWebApiRoutes();
			this.MapFileIoRoutes();
			this.MapChoiceRoutes();
		}
	}
}
