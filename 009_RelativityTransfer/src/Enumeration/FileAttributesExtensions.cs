using System.IO;

namespace Relativity.Transfer.Enumeration
{
	internal static class FileAttributesExtensions
	{
		internal static bool IsSymbolicLink(this FileAttributes fileAttributes)
		{
			// Be aware that reparse point is NOT just symbolic link.
			// IF WE CARE =>  http://msdn.microsoft.com/en-us/library/windows/desktop/dn265271%28v=vs.85%29.aspx (see Reparse Tag Values section) 
			return (fileAttributes & FileAttributes.ReparsePoint) == FileAttributes.ReparsePoint;
		}

		internal static bool IsDirectory(this FileAttributes fileAttributes)
		{
			return (fileAttributes & FileAttributes.Directory) == FileAttributes.Directory;
		}
	}
}
