/*
 * Checks how AzureBlobUncPathResolver maps UNC paths under a share root to blob paths, and which
 * paths it refuses.
 */
namespace Backend.Tests.RelativityTransferAzureBlob
{
	using Relativity.Transfer;
	using Relativity.Transfer.AzureBlob;
	using Xunit;

	public class AzureBlobUncPathTests
	{
		[Theory]
		[InlineData(@"\\server\share\files\EDDS1\a.txt", "/files/EDDS1/a.txt")]
		[InlineData("docs/a.txt", "docs/a.txt")]
		public void UncPathsMapToBlobPathsUnderTheShareRoot(string path, string expected)
		{
			// The last folder of the share root stays as the first blob folder, so
			// files\EDDS1\a.txt becomes /files/EDDS1/a.txt. A non-UNC path is returned unchanged.
			Assert.Equal(expected, new AzureBlobUncPathResolver(@"\\server\share\files\").ResolvePath(path));
		}

		[Fact]
		public void PathsNotUnderTheShareAreRefused()
		{
			// With no share root, any UNC path is refused, and the error is fatal.
			Assert.True(Assert.Throws<TransferException>(() => new AzureBlobUncPathResolver(null).ResolvePath(@"\\server\share\a.txt")).Fatal);
			Assert.Throws<TransferException>(() => new AzureBlobUncPathResolver(@"\\server\share\files\deep").ResolvePath(@"\\server\share\a.txt"));
			var checkedNames = new AzureBlobUncPathResolver(@"\\server\share\files") { ValidateFolderNames = true };
			// When folder names are validated, a different server name and different casing still
			// match, and the result keeps the input path's casing.
			Assert.Equal("/FILES/a.txt", checkedNames.ResolvePath(@"\\SERVER2\SHARE\FILES\a.txt"));
			Assert.Throws<TransferException>(() => checkedNames.ResolvePath(@"\\server\share\other\a.txt"));
		}
	}
}
