/*
 * Folder-move mass result that overrides TotalOperations with an auto-property that has its own
 * backing field.
 */
using Relativity.Services.Result;

namespace Relativity.Services.Folder
{
	public class FolderMoveResultSet : MassProcessResultSetBase
	{
		public override int TotalOperations { get; set; }
		public FolderMoveResultSet() : base()
		{
		}
	}
}
