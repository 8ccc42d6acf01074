using Relativity.Transfer.Http.Paths;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.Http.Issues
{
	/// <summary>
	/// The http transfer issue builder factory.
	/// </summary>
	internal class HttpTransferIssueBuilderFactory
	{
		/// <summary>
		/// The configuration.
		/// </summary>
		private readonly ClientConfiguration configuration;

		public HttpTransferIssueBuilderFactory(ClientConfiguration configuration)
		{
			this.configuration = configuration;
		}

		/// <summary>
		/// The create.
		/// </summary>
		/// <returns>
		/// The <see cref="IHttpTransferIssueBuilder"/>.
		/// </returns>
		public IHttpTransferIssueBuilder Create()
		{
			// Each call builds fresh checker and resolver instances from the same configuration,
			// so every issue builder is separate and shares no state.
			return new HttpTransferIssueBuilder(new RetryablePathStatusChecker(this.configuration), new HttpPathStatusResolver(new PathStatusResolver(this.configuration)));
		}
	}
}
