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
		}
	}
}
