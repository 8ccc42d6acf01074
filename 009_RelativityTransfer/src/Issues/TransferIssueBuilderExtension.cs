/*
 * Converts a failed path validation into a non-retryable transfer issue holding the validated path
 * and error message.
 */
namespace Relativity.Transfer.Issues
{
	using Relativity.Transfer.Job;

	internal static class TransferIssueBuilderExtension
	{
		public static ITransferIssue CreateTransferIssue(this PathValidationResult result)
		{
			return new TransferIssueBuilder()
				.FromPath(result.ValidatedPath)
				.WithMessage(result.ErrorMessage)
				.WithRetryable(false)
				.Build();
		}
	}
}
