/*
 * Adds a long ID to the inherited pivot settings.
 */
namespace Relativity.Services.PivotProfile
{
	public class PivotProfileRef : PivotBase
	{
		public long ID { get; set; }
	}
}
