// The route areas of the stand-in; each area's file registers its own routes.
namespace ServerStandIn
{
	public partial class StandInServer
	{
		partial void MapRoutes()
		{
			this.MapWorkspaceRoutes();
			this.MapStagingRoutes();
			this.MapLegacyWebApiRoutes();
		}
	}
}
