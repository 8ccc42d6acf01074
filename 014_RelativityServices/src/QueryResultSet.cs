namespace Relativity.Services
{
	/// <summary>
	/// Base of the older managers' query result sets (FolderResultSet, ClientQueryResultSet, …);
	/// nothing in the tree reads a member of one, so it holds none.
	/// </summary>
	public class QueryResultSet<T>
	{
	}
}
