namespace Backend.Tests.RelativityTransferAzureBlob
{
	using System;
	using System.Net.Http;
	using System.Threading;
	using Backend.Tests.RelativityTransfer;
	using Microsoft.Azure.Storage;
	using Microsoft.Azure.Storage.Blob;
	using Microsoft.Azure.Storage.RetryPolicies;
	using Relativity.Transfer;
	using TransferExample;

	/// <summary>Runs a request through a job built as the Azure clients build theirs: the engine job around the client's command.</summary>
	internal static class AzureJob
	{
		/// <summary>azurite's default account, at 127.0.0.1:10000 (the test run starts it).</summary>
		public const string Azurite = "UseDevelopmentStorage=true";

		/// <summary>A new container in azurite; when nothing answers there, fails at once (no retries) saying so.</summary>
		public static CloudBlobContainer CreateContainer()
		{
			CloudBlobContainer container = CloudStorageAccount.Parse(Azurite).CreateCloudBlobClient().GetContainerReference("t" + Guid.NewGuid().ToString("N"));
			try
			{
				container.Create(new BlobRequestOptions { RetryPolicy = new NoRetry() });
			}
			catch (StorageException e) when (e.InnerException is HttpRequestException)
			{
				throw new InvalidOperationException("azurite does not answer on 127.0.0.1:10000: start it as README.md says (.ci/run starts it).", e);
			}

			return container;
		}

		public static ITransferResult Run(TransferRequest request, ClientConfiguration configuration, Func<ITransferLog, ITransferJobService, ITransferPathCommand> command)
		{
			request.SubmitApmMetrics = false;
			configuration.MaxJobRetryAttempts = 0;
			var log = new ListLog();
			var service = new TransferJobService(request, configuration, log, CancellationToken.None);
			using (var job = new TransferEngineJob(log, request, service, configuration, new NoServerServiceFactory(), command(log, service)))
			{
				job.StartAsync().Wait();
				job.AddPaths(request.Paths);
				return job.CompleteAsync().Result;
			}
		}
	}
}
