/*
 * Names a QueryResultSet of FolderRef items and adds no members of its own.
 */
namespace Relativity.Services.Folder
{
	public class FolderResultSet : QueryResultSet<FolderRef>
	{
		public FolderResultSet(){}
	}
}
