/*
 * Exercises two parts of the Azure Files client that run without any storage account.
 * AzureFilesUncPathResolver turns a UNC path under a configured root into a share-relative path.
 * AzureJob.Run, given an AzureFilesTransferCommand, checks the client settings before any file
 * moves. Each settings case expects a TransferException whose message is the resource string the
 * case names.
 */
namespace Backend.Tests.RelativityTransferAzureFiles
{
	using System.IO;
	using Backend.Tests.RelativityTransferAzureBlob;
	using Relativity.Transfer;
	using Relativity.Transfer.AzureFiles;
	using Relativity.Transfer.AzureFiles.Resources;
	using Xunit;

	/// <summary>The Azure Files client (job X10): no emulator here, so its path mapping and its settings check run.</summary>
	public class AzureFilesTests
	{
		[Theory]
		[InlineData(@"\\server\share\files\EDDS1\a.txt", "/files/EDDS1/a.txt")]
		[InlineData("/EDDS1/a.txt", "/EDDS1/a.txt")]
		public void UncPathsMapToFileSharePaths(string path, string expected)
		{
			// The root's last segment is kept, so \\server\share\files\EDDS1\a.txt becomes
			// /files/EDDS1/a.txt, and a path already in share form passes through unchanged.
			var resolver = new AzureFilesUncPathResolver(@"\\server\share\files");

			Assert.Equal(expected, resolver.ResolvePath(path));
			// A path above the configured root cannot be mapped and throws instead of returning a
			// partial path.
			Assert.Throws<TransferException>(() => resolver.ResolvePath(@"\\server\share"));
		}

		/// <summary>
		/// The third column holds a resource name rather than message text, so the expected message
		/// is looked up through the resource manager when it is compared.
		/// </summary>
		[Theory]
		[InlineData(null, "share", nameof(AzureFilesStrings.AzureStorageAccountInfoNotProvidedErrorMessage))]
		[InlineData("AccountName=x;Nonsense", "share", nameof(AzureFilesStrings.InvalidStorageAccountErrorMessage))]
		public void SettingsAreCheckedBeforeAnyFile(string connectionString, string shareName, string message)
		{
			var settings = new ClientConfiguration();
			settings[AzureFilesClientConfigurationKeys.StorageAccountConnectionString] = connectionString;
			settings[AzureFilesClientConfigurationKeys.FileShareName] = shareName;
			var configuration = new AzureFilesClientConfiguration(settings);
			// The request carries one real temp file, so the only thing that can fail is the
			// settings check.
			var request = TransferRequest.ForUpload(new[] { new TransferPath(Path.GetTempFileName()) }, "docs", new TransferContext());

			var e = Assert.Throws<TransferException>(() => AzureJob.Run(request, configuration, (log, service) => new AzureFilesTransferCommand(log, request, service, ServiceObjectLocator.GetService<IFileSystemService>(), configuration)));

			Assert.Equal(AzureFilesStrings.ResourceManager.GetString(message), e.Message);
			File.Delete(request.Paths[0].SourcePath);
		}
	}
}
