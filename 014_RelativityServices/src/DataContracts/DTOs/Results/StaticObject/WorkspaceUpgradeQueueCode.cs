/*
 * Plain id-and-name pair.
 */
namespace Relativity.Services.DataContracts.DTOs.Results.StaticObject
{
	public class WorkspaceUpgradeQueueCode
	{
		/// <summary>
		/// Typed object, so callers must cast it back to read the value.
		/// </summary>
		public object Id { get; set; }

		public string Name { get; set; }
	}
}
