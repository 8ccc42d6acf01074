namespace Relativity.Services.DashboardObject
{
	/// <summary>
	/// Dashboard adds layout data, ordering, object type and application links to a DashboardRef.
	/// </summary>
	public class Dashboard : DashboardRef
	{
		public Dashboard()
		{
		}

		/// <summary>
		/// DashboardData is kept as one opaque string.
		/// </summary>
		public string DashboardData { get; set; }

		/// <summary>
		/// Used for UI ordering. But before we need to make sure
		/// that default dashboard if always shown as first in the dropdown.
		/// </summary>
		public int? Order { get; set; }

		/// <summary>
		/// Artifact Type ID of entity whose context fieldData we should send to the server.
		/// This is also used during installation late when types exist already.
		/// <para>When passing object to the Kepler is is possible to pass 0 then the server will
		/// set it to matter context artifact type ID.</para>
		/// </summary>
		public int AssociatedObjectType { get; set; }

		/// <summary>
		/// Field to ensure dashboards can be installed in many applications and to support OOTB feature.
		/// </summary>
		public int[] RelativityApplications { get; set; }
	}
}
