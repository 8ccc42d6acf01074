/*
 * Checks transfer rules that work without a server or a job: path status retry and resolution,
 * Unix path helpers, path length validation, throttled statistics events, deep copies,
 * TransferPath equality and the transfer report's issue lists and byte sizes.
 */
namespace Backend.Tests.RelativityTransfer
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using Relativity.Transfer;
	using Relativity.Transfer.Paths;
	using Xunit;

	public class TransferRulesTests
	{
		/// <summary>
		/// Failed is always retried. FileNotFound is retried only when FileNotFoundErrorsRetry is
		/// on, and otherwise counts as completed. Fatal is neither.
		/// </summary>
		[Theory]
		[InlineData(TransferPathStatus.Failed, false, true, false)]
		[InlineData(TransferPathStatus.Successful, false, false, true)]
		[InlineData(TransferPathStatus.FileNotFound, true, true, false)]
		[InlineData(TransferPathStatus.FileNotFound, false, false, true)]
		[InlineData(TransferPathStatus.Fatal, false, false, false)]
		public void RetryDecisionFollowsStatusAndConfiguration(TransferPathStatus status, bool retryMissingFiles, bool retryable, bool completed)
		{
			var checker = new RetryablePathStatusChecker(new ClientConfiguration { FileNotFoundErrorsRetry = retryMissingFiles });

			Assert.Equal(retryable, checker.IsRetrayable(status));
			Assert.Equal(completed, checker.IsCompleted(status));
		}

		/// <summary>
		/// A not-found or permission error with its retry off becomes Fatal, unless
		/// FileNotFoundErrorsDisabled keeps FileNotFound as it is. Failed is left unchanged.
		/// </summary>
		[Theory]
		[InlineData(TransferPathStatus.FileNotFound, false, false, TransferPathStatus.Fatal)]
		[InlineData(TransferPathStatus.FileNotFound, false, true, TransferPathStatus.FileNotFound)]
		[InlineData(TransferPathStatus.PermissionsError, false, false, TransferPathStatus.Fatal)]
		[InlineData(TransferPathStatus.Failed, false, false, TransferPathStatus.Failed)]
		public void PathStatusResolverMakesUnretriedErrorsFatal(TransferPathStatus status, bool retry, bool missingFilesDisabled, TransferPathStatus expected)
		{
			var configuration = new ClientConfiguration { FileNotFoundErrorsRetry = retry, PermissionErrorsRetry = retry, FileNotFoundErrorsDisabled = missingFilesDisabled };

			Assert.Equal(expected, new PathStatusResolver(configuration).Resolve(status));
		}

		/// <summary>
		/// Backslashes become slashes and a leading slash is added; an empty path gives "/".
		/// </summary>
		[Theory]
		[InlineData(@"a\b\c", "/a/b/c")]
		[InlineData("", "/")]
		public void PathHelperNormalizesUnixPaths(string path, string expected)
		{
			Assert.Equal(expected, PathHelper.NormalizeUnixPath(path));
		}

		[Fact]
		public void PathHelperBuildsTargetFilePaths()
		{
			// A given file name replaces the source's. A null name keeps the source name, and the
			// separator swap lets that name be found on any platform.
			Assert.Equal("/share/docs/b.txt", PathHelper.GetTargetFilePath(@"C:\in\a.txt", "/share/docs/", "b.txt"));
			Assert.Equal("/share/a.txt", PathHelper.GetTargetFilePath(@"C:\in\a.txt".Replace('\\', Path.DirectorySeparatorChar), "/share", null));
			Assert.Equal("/a/b", PathHelper.GetRelativePathDirectory("/a/b/c.txt"));
			Assert.True(PathHelper.IsUnixPath("/a"));
		}

		/// <summary>
		/// With a limit of 20, a 30-character source or target fails and 10 plus 5 passes. Both
		/// Validate overloads must agree.
		/// </summary>
		[Theory]
		[InlineData(10, 5, false)]
		[InlineData(30, 5, true)]
		[InlineData(10, 30, true)]
		public void PathLengthValidatorRejectsTooLongSourceOrTarget(int sourceLength, int targetLength, bool tooLong)
		{
			var provider = new PathValidationProvider();
			provider.Register(new PathLengthValidator(new ClientLimits { MaxSupportedPathLength = 20 }, new FileSystemService(), new NullTransferLog()));
			var path = new TransferPath("/" + new string('s', sourceLength - 1)) { TargetPath = "/" + new string('t', targetLength - 1), TargetFileName = "f" };

			Exception error = Record.Exception(() => provider.Validate(path));
			Assert.Equal(tooLong, error is PathTooLongException);
			Assert.Equal(tooLong, Record.Exception(() => provider.Validate(new[] { path.SourcePath }, path.TargetPath)) is PathTooLongException);
		}

		[Fact]
		public void ContextThrottlesStatisticsUntilForcedOrCleared()
		{
			// A rate of 3600 seconds keeps unforced publishes in the test from passing the
			// throttle. The first publishes, the second is held back, the forced one publishes,
			// and Clear lets the last one through: 3 in all.
			var context = new TransferContext { StatisticsRateSeconds = 3600 };
			int published = 0;
			context.TransferStatistics += (s, e) => published++;
			var request = new TransferRequest();
			var statistics = new TransferStatistics(request);

			context.PublishTransferStatistics(request, statistics, false);
			context.PublishTransferStatistics(request, statistics, false);
			context.PublishTransferStatistics(request, statistics, true);
			context.Clear();
			context.PublishTransferStatistics(request, statistics, false);

			Assert.Equal(3, published);
		}

		[Fact]
		public void StatisticsDeepCopyKeepsProgressOrderRateAndMalwareCount()
		{
			var statistics = new TransferStatistics(new TransferRequest()) { Order = 2, Progress = 50, TransferRateMbps = 12.5, TotalFilesIdentifiedAsMalware = 1 };

			ITransferStatistics copy = statistics.DeepCopy();

			Assert.Equal((2, 50d, 12.5d, 1L), (copy.Order, copy.Progress, copy.TransferRateMbps, copy.TotalFilesIdentifiedAsMalware));
		}

		[Fact]
		public void PathCopiesAndCaseVariantsAreFoundInASet()
		{
			// Data added to a path does not change equality, and the case check shows source and
			// target compare case-insensitively.
			var path = new TransferPath("/in/a.txt", "/share");
			path.AddData("key", 1);
			var paths = new HashSet<TransferPath> { path, new TransferPath("/in/b.txt", "/share") };

			Assert.Contains(path.DeepCopy(), paths);
			Assert.Contains(new TransferPath("/IN/B.TXT", "/Share"), paths);
		}

		[Fact]
		public void ReportListsLatestFiveNewestFirstAndUniqueIssuesOnce()
		{
			var result = new TransferResult { Request = new TransferRequest(), Status = TransferStatus.Failed };
			// Codes 1 to 7 are registered, then 7 again.
			for (int i = 1; i <= 7; i++)
			{
				result.RegisterIssue(new TransferIssue { Code = i, Message = "m" + i });
			}

			result.RegisterIssue(new TransferIssue { Code = 7, Message = "m7" });

			string[] latest = TransferReportBuilder.GetLatestTransferIssues(result).Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
			string[] unique = TransferReportBuilder.GetUniqueTransferIssues(result).Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);

			// Latest keeps the five newest, newest first, duplicates included: 7, 7, 6, 5, 4.
			// Unique lists the seven distinct issues once each.
			Assert.Equal(new[] { " - Code: 7, Message: m7", " - Code: 7, Message: m7", " - Code: 6, Message: m6", " - Code: 5, Message: m5", " - Code: 4, Message: m4" }, latest);
			Assert.Equal(7, unique.Length);
			// 1023 is under 1024, so it stays in bytes. 1536 × 1024 is 1.5 MB, shown as "2 MB".
			Assert.Equal("1,023 B", TransferReportBuilder.ConvertToLargestByteSymbol(1023));
			Assert.Equal("2 MB", TransferReportBuilder.ConvertToLargestByteSymbol(1536 * 1024));
		}
	}
}
