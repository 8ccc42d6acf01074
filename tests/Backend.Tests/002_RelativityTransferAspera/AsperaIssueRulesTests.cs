/*
 * These tests check the rules the Aspera client uses to judge transfer results.
 * AsperaPathStatusResolver turns a file's state and engine error code into a TransferPathStatus.
 * AsperaTransferIssueBuilder, given that resolver and a RetryablePathStatusChecker over the same
 * configuration, builds issues whose code, message and retryability follow that status.
 * Session-level issues are built from SessionStats. The path validation provider must refuse a
 * folder once it holds a file with the engine's ".partial" working extension.
 */
namespace Backend.Tests.RelativityTransferAspera
{
	using System;
	using System.IO;
	using Aspera.Transfer;
	using Backend.Tests.RelativityTransfer;
	using Relativity.Transfer;
	using Relativity.Transfer.Aspera;
	using Relativity.Transfer.Aspera.Issues;
	using Relativity.Transfer.Aspera.Paths;
	using Relativity.Transfer.Paths;
	using Xunit;

	/// <summary>
	/// The rules of the Aspera path statuses and issues taken from the engine's statistics, and of the folders refused for
	/// the engine's working files.
	/// </summary>
	public class AsperaIssueRulesTests
	{
		[Theory]
		// Without an error the builder leaves the issue as it was (code 0, no message, the default retryable).
		[InlineData(FileState.Completed, AsperaErrorCodes.NoError, true, TransferPathStatus.Successful, true)]
		[InlineData(FileState.Skipped, AsperaErrorCodes.NoError, true, TransferPathStatus.Skipped, true)]
		[InlineData(FileState.Failed, AsperaErrorCodes.NoSuchFileError, true, TransferPathStatus.FileNotFound, true)]
		[InlineData(FileState.Failed, AsperaErrorCodes.NoPermissionsError, true, TransferPathStatus.PermissionsError, true)]
		[InlineData(FileState.Failed, AsperaErrorCodes.NoPermissionsError, false, TransferPathStatus.Fatal, false)]
		[InlineData(FileState.Failed, AsperaErrorCodes.BadPathError, true, TransferPathStatus.BadPathError, true)]
		[InlineData(FileState.Failed, AsperaErrorCodes.FilePathTooLongError, true, TransferPathStatus.Fatal, false)]
		[InlineData(FileState.Failed, AsperaErrorCodes.UserCancelError, true, TransferPathStatus.Canceled, false)]
		[InlineData(FileState.Failed, AsperaErrorCodes.DiskWriteError, true, TransferPathStatus.Failed, true)]
		public void EachErrorCodeClassGivesItsPathStatusAndIssue(FileState state, int code, bool retry, TransferPathStatus expected, bool retryable)
		{
			// One flag drives all three retry options. The row with false shows NoPermissionsError
			// turning into Fatal and not retryable, while the same code with true gives
			// PermissionsError and stays retryable.
			var configuration = new AsperaClientConfiguration { FileNotFoundErrorsRetry = retry, PermissionErrorsRetry = retry, BadPathErrorsRetry = retry };
			// errDescription "engine text" is the description the expected message is built from
			// below.
			var file = new FileStats { name = "/data/a.txt", state = state, errCode = code, errDescription = "engine text" };
			var resolver = new AsperaPathStatusResolver(configuration);
			Assert.Equal(expected, resolver.Resolve(file));

			// The builder gets the same resolver, so an issue's retryability follows the status
			// just checked, e.g. UserCancelError gives Canceled and is not retryable.
			ITransferIssue issue = new AsperaTransferIssueBuilder(new RetryablePathStatusChecker(configuration), resolver).CreateFromStatistics(file).Build();
			Assert.Equal(code, issue.Code);
			// With NoError the message stays null; any other code is expected to match
			// AsperaErrorHelper's message for that code and description.
			Assert.Equal(code == AsperaErrorCodes.NoError ? null : AsperaErrorHelper.GetErrorMessage(code, "engine text"), issue.Message);
			Assert.Equal(retryable, issue.IsRetryable);
		}

		/// <summary>
		/// AuthenticationError and LicenseExpiredError give non-retryable session issues, while
		/// ConnectionError stays retryable.
		/// </summary>
		[Theory]
		[InlineData(AsperaErrorCodes.AuthenticationError, false)]
		[InlineData(AsperaErrorCodes.LicenseExpiredError, false)]
		[InlineData(AsperaErrorCodes.ConnectionError, true)]
		public void AFatalSessionsIssueIsNotRetryable(int code, bool retryable)
		{
			var configuration = new AsperaClientConfiguration();
			ITransferIssue issue = new AsperaTransferIssueBuilder(new RetryablePathStatusChecker(configuration), new AsperaPathStatusResolver(configuration))
				.CreateFromStatistics(new SessionStats { ErrorCode = code, ErrorDescription = "engine text" })
				.Build();
			Assert.Equal(code, issue.Code);
			// The engine's description is expected after " Details: " at the end of the message.
			Assert.EndsWith(" Details: engine text", issue.Message);
			Assert.Equal(retryable, issue.IsRetryable);
		}

		[Fact]
		public void AFolderHoldingTheEnginesWorkingFilesIsRefused()
		{
			// A unique temp folder keeps parallel runs apart and is deleted in the finally block.
			string root = Path.Combine(Path.GetTempPath(), "aspera-types-" + Guid.NewGuid().ToString("N"));
			try
			{
				Directory.CreateDirectory(Path.Combine(root, "sub"));
				File.WriteAllText(Path.Combine(root, "a.txt"), "a");
				IPathValidationProvider provider = new AsperaPathValidationFactory(new ListLog(), new ClientConfiguration()).CreatePathValidationProvider();
				// With only a.txt present, validation returns without throwing.
				provider.Validate(new[] { root }, "/upload");

				// The .partial file sits in a subfolder, yet the refusal counts it and names the
				// root, so the folder check reaches subfolders.
				File.WriteAllText(Path.Combine(root, "sub", "b.pdf.partial"), "b");
				var refused = Assert.Throws<TransferException>(() => provider.Validate(new[] { root }, "/upload"));
				Assert.Equal($"Working directory contains files with unsupported extension: '.partial'. Found 1 file(s) with unsupported extension in '{root}'.", refused.Message);
			}
			finally
			{
				Directory.Delete(root, true);
			}
		}
	}
}
