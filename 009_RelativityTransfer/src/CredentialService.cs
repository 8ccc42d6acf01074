namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using System.Net;
	using System.Threading;
	using System.Threading.Tasks;

	using Polly;

	using Relativity.Transfer.Dto;
	using Relativity.Transfer.Resources;

	/// <summary>
	/// Represents a credential service.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough]
	internal class CredentialService : RestServiceBase, ICredentialService
	{
		public CredentialService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log) : base(connectionInfo, configuration, log)
		{
		}

		/// <summary>
		/// Gets the Relativity credentials.
		/// </summary>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The Relativity credentials.
		/// </returns>
		public Task<IEnumerable<Credential>> GetCredentialsAsync(CancellationToken token)
		{
			return this.GetCredentialsAsync(null, token);
		}

		/// <summary>
		/// Gets the Relativity credentials that match the provided condition.
		/// </summary>
		/// <param name="condition">
		/// The query condition.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The Relativity credentials.
		/// </returns>
		public async Task<IEnumerable<Credential>> GetCredentialsAsync(string condition, CancellationToken token)
		{
			this.Log.LogDebug("Preparing to retrieve all credentials that match the '{Condition}' query condition from the '{Host}' Relativity instance.", new object[] { condition, this.ConnectionInfo.Host });
			// A new client is built on each call, so it picks up the current timeout and retry
			// settings.
			var client = new RestClient(new HttpConnectionInfo(this.ConnectionInfo), this.Log, this.TimeoutSeconds, this.MaxRetryAttempts);
			var request = QueryDto.CreateQuery(condition).SerializeToJson();
			// Retries back off exponentially: attempt 1 waits 2 seconds, attempt 2 waits 4, and
			// attempt 3 waits 8.
			var queryResultSet = await client.RequestPostAsync<QueryResultSetDto<CredentialDto>>("/relativity.rest/api/Relativity.Services.Credential.ICredentialModule/CredentialManager/QueryAsync", request, (int retryAttempt) => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), delegate(Exception exception, TimeSpan timespan, Context context)
			{
				this.Log.LogError(exception, "Retry - {Timespan} - Failed to retrieve the credentials information from the '{Host}' Relativity instance.", new object[]
				{
					timespan,
					this.ConnectionInfo.Host
				});
			}, (HttpStatusCode code) => "query credentials", (HttpStatusCode code) => string.Format(CultureInfo.CurrentCulture, CoreStrings.CredentialHttpPostExceptionMessage, new object[]
			{
				this.ConnectionInfo.Host
			}), token).ConfigureAwait(continueOnCapturedContext: false);
			if (!queryResultSet.Success)
			{
				// A result that reports failure becomes a TransferException, which the connection
				// check reports as a failed result.
				throw new TransferException(queryResultSet.CreateExceptionMessage());
			}
			// Each result goes through CreateCredential, so a single result without a credential
			// type fails the whole query.
			List<Credential> list = queryResultSet.Results.Select((QueryResultDto<CredentialDto> x) => CredentialService.CreateCredential(x.Artifact)).ToList();
			this.Log.LogDebug("Successfully retrieved {CredentialCount} credentials that matched the '{Condition}' query condition from the '{Host}' Relativity instance.", new object[]
			{
				list.Count,
				condition,
				this.ConnectionInfo.Host
			});
			return list;
		}

		/// <summary>
		/// Gets the Aspera transfer credential associated with the provided resource server identifier.
		/// </summary>
		/// <param name="resourceServerArtifactId">
		/// The resource server identifier containing the Aspera transfer and node credentials.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The Aspera transfer credential associated with the provided resource server.
		/// </returns>
		public async Task<AsperaCredential> GetResourceServerAsperaCredentialAsync(int resourceServerArtifactId, CancellationToken token)
		{
			if (resourceServerArtifactId <= 0)
			{
				throw new ArgumentOutOfRangeException(nameof(resourceServerArtifactId));
			}

			// check if we're dealing with Relativity One - which supports resource server Aspera transfer credentials
			var isRelativityOneInstance = await this.GetIsRelativityOneInstanceAsync(token).ConfigureAwait(false);
			// Instances that are not Relativity One return null without making the request.
			if (!isRelativityOneInstance)
			{
				return null;
			}

			AsperaCredential credentials = null;

			try
			{
				this.Log.LogDebug("Preparing to retrieve the '{ResourceServiceArtifactId}' resource server Aspera credentials from the '{Host}' Relativity server.", new object[] { resourceServerArtifactId, this.ConnectionInfo.Host });
				var client = new RestClient(new HttpConnectionInfo(this.ConnectionInfo), this.Log, this.TimeoutSeconds, this.MaxRetryAttempts);
				var request = new OnlyArtifactIdDto<int>(resourceServerArtifactId).SerializeToJson();
				var result = await client.RequestPostAsync<AsperaCredentialsDto>(
					"/relativity.rest/api/Relativity.Services.ResourceServer.IResourceServerModule/Resource%20Server%20Manager/RetrieveAsperaCredentialsAsync",
					request,
					(int retryAttempt) => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, timespan, context) =>
					{
						this.Log.LogError(
							exception,
							"Retry - {Timespan} - Failed to retrieve the resource server Aspera credentials.",
							new object[]
							{
								timespan
							});
					},
					_ => "query resource server Aspera credentials",
					_ => string.Format(
							CultureInfo.CurrentCulture,
							CoreStrings.RetrieveAsperaCredentialsHttpPostExceptionMessage,
							resourceServerArtifactId,
							this.ConnectionInfo.Host),
					token).ConfigureAwait(false);

				// A null result maps to null credentials instead of an error.
				credentials = result == null ? null : CreateAsperaCredential(result);
				this.Log.LogDebug("Successfully retrieved the '{ArtifactId}' resource server Aspera credentials from the '{Host}' Relativity server", new object[] { resourceServerArtifactId, this.ConnectionInfo.Host });
			}
			catch (Exception ex) when (!ex.IsFatalException())
			{
				// it is possible that the given RA version does not support resource server Aspera credentials, perform best attempt suppress and proceed
				this.Log.LogWarning(ex, "Failed to retrieve the Aspera transfer and node credentials from the resource server and suggests an unsupported version of Relativity.");
			}

			return credentials;
		}

		private static AsperaCredential CreateAsperaCredential(AsperaCredentialsDto dto)
		{
			if (dto == null)
			{
				throw new ArgumentNullException("dto");
			}

			AsperaCredential credential = null;
			// A missing transfer credential gives null, not an exception.
			if (dto.TransferCredential != null)
			{
				credential = new AsperaCredential(CreateCredential(dto.TransferCredential));
			}

			return credential;
		}

		private static Credential CreateCredential(CredentialDto dto)
		{
			// A missing credential type is raised as a TransferException, since the type name is
			// needed to build the Credential.
			if (dto.CredentialType == null)
			{
				throw new TransferException(
					string.Format(
						CultureInfo.CurrentCulture,
						CoreStrings.CredentialTypeExceptionMessage,
						dto.ArtifactId,
						dto.Name), 
						true);
			}

			return new Credential(dto.ArtifactId, dto.Name, dto.CredentialType.Name, dto.SecretValues);
		}
	}
}
