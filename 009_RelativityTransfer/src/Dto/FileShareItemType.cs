/*
 * Distinguishes file-share entries: files are 0, directories are 1.
 */
namespace Relativity.Transfer.Dto
{
	internal enum FileShareItemType
	{
		File = 0,
		Directory = 1,
	}
}
