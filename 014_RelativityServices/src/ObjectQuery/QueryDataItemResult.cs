/*
 * Adds an array of permission types to a data item result.
 */
using Relativity.Services.Permission;

namespace Relativity.Services.ObjectQuery
{
	public class QueryDataItemResult : DataItemResult
	{
		public PermissionType[] Permissions { get; set; }
	}
}
