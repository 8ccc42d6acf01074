/*
 * Adds the folder's full path text to a folder reference.
 */
namespace Relativity.Services.Folder
{
	public class FolderPath : FolderRef
	{
		public string FullPath { get; set; }
	}
}
