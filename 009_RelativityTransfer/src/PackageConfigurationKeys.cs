/*
 * Names the string keys of package configuration settings, such as compression, file name, size
 * limit and password, so every lookup shares one spelling.
 */
namespace Relativity.Transfer
{
	internal static class PackageConfigurationKeys
	{
		public const string Compression = "compression";
		public const string DeletePackageFiles = "delete-package-files";
		public const string FileName = "filename";
		public const string MultiFileMaxBytes = "multi-file-max-bytes";
		public const string Name = "name";
		public const string PackageLibraryId = "package-library-id";
		public const string PackageLibrary = "package-library";
		public const string Password = "password";
	}
}
