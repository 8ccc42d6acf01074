/*
 * Common base that lets CriteriaCollection.Conditions hold both single criteria and nested
 * collections.
 */
namespace Relativity.Services.Search
{
	#region CriteriaBase 
	public class CriteriaBase
	{
		public CriteriaBase()
		{	
		}
	}
	#endregion CriteriaBase
}
