namespace Relativity.Transfer.Aspera
{
	using System;
	using System.Globalization;
	using System.Threading;
	using System.Threading.Tasks;
	using Relativity.Transfer.Aspera.Resources;

	/// <summary>
	/// Used to apply the workspace transfer credentials to the client configuration.
	/// </summary>
	internal class AsperaAutoConfigService
	{
		/// <summary>
		/// The <see cref="IWorkspaceService"/>.
		/// </summary>
		private readonly IWorkspaceService workspaceService = null;

		/// <summary>
		/// The <see cref="ITransferLog"/>.
		/// </summary>
		private readonly ITransferLog logger = null;

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaAutoConfigService"/> class.
		/// </summary>
		/// <param name="service">The <see cref="IWorkspaceService"/>.</param>
		/// <param name="logger">The <see cref="ITransferLog"/>.</param>
		public AsperaAutoConfigService(IWorkspaceService service, ITransferLog logger)
		{
			if (service == null)
			{
				throw new ArgumentNullException("service");
			}
			if (logger == null)
			{
				throw new ArgumentNullException("logger");
			}
			this.workspaceService = service;
			this.logger = logger;
		}

		/// <summary>
		/// Validates the <see cref="AsperaCredential"/> from the <paramref name="configuration"/>.
		/// </summary>
		/// <param name="configuration">The <see cref="ClientConfiguration"/>.</param>
		/// <param name="token">The <see cref="CancellationToken"/>.</param>
		public async Task ApplyAsync(ClientConfiguration configuration, CancellationToken token)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}

			// Target File Share Credential
			var credential = configuration.TargetFileShare?.Credential;
			// The target file share credential takes precedence over everything else, including a
			// credential already set on the configuration, which it overwrites.
			if (credential != null)
			{
				ValidateCredential(credential);
				configuration.Credential = credential;
				return;
			}

			// Manual credentials override
			if (configuration.Credential != null)
			{
				// A credential already on the configuration is only validated and kept; the
				// serialized keys and the workspace lookup are never consulted.
				ValidateCredential(configuration.Credential);
				return;
			}

			// Otherwise Testing Mode
			var serializedCredential = AsperaAutoConfigService.GetSerializedCredential(configuration);
			// Serialized aspera-* keys are checked before the workspace lookup, so setting them
			// avoids any call to the workspace service.
			if (serializedCredential != null)
			{
				ValidateCredential(serializedCredential);
				configuration.Credential = serializedCredential;
				return;
			}

			// Transfer Credential
			var transferCredential = await this.GetWorkspaceCredentialAsync(configuration, token).ConfigureAwait(false);
			// Every earlier source is exhausted at this point, so a missing workspace credential
			// is an error rather than a null result.
			if (transferCredential == null)
			{
				throw new TransferException(AsperaStrings.AsperaNoTransferCredentialExceptionMessage);
			}

			ValidateCredential(transferCredential);
			configuration.Credential = transferCredential;
		}

		/// <summary>
		/// Validates the credential.
		/// </summary>
		/// <param name="credential">The <see cref="Credential"/>.</param>
		private static void ValidateCredential(Credential credential)
		{
			// Validation failures surface as TransferException so callers handle one exception
			// type whatever the credential source.
			try
			{
				AsperaCredential.Validate(credential);
			}
			catch (ArgumentException e)
			{
				throw new TransferException(AsperaStrings.AsperaSpecifiedCredentialFieldsExceptionMessage, e);
			}
		}

		/// <summary>
		/// Creates an Aspera credential from serialized aspera-* keys.
		/// </summary>
		/// <param name="configuration">The Aspera configuration.</param>
		/// <returns>
		/// The <see cref="Credential"/> object if serialized values are found, otherwise null is returned.
		/// </returns>
		private static Credential GetSerializedCredential(ClientConfiguration configuration)
		{
			Uri serverUri = null;
			// A host value that is not a string or cannot be parsed leaves serverUri null, which
			// quietly disables the serialized credential instead of raising an error.
			if (configuration.ContainsKey("aspera-host"))
			{
				Uri.TryCreate(configuration["aspera-host"] as string, UriKind.RelativeOrAbsolute, out serverUri);
			}

			string accountUsername = null;
			if (configuration.ContainsKey("aspera-account-username"))
			{
				accountUsername = configuration["aspera-account-username"] as string;
			}

			string accountPassword = null;
			if (configuration.ContainsKey("aspera-account-password"))
			{
				accountPassword = configuration["aspera-account-password"] as string;
			}

			// All three values are required; a partial set, such as a username without a password,
			// returns null and falls through to the workspace lookup.
			if (serverUri != null && !string.IsNullOrEmpty(accountUsername) && !string.IsNullOrEmpty(accountPassword))
			{
				try
				{
					var properties = new System.Collections.Generic.Dictionary<string, string>
					{
						{ "url", serverUri.ToString() },
						{
							"accountName",
							accountUsername
						},
						{
							"accountPassword",
							accountPassword
						}
					};

					// The Credential is built in memory from the configuration keys, so
					// "Serialized" only marks its source and no stored artifact backs it.
					var credential = new Credential(
						1,
						"Serialized",
						"Aspera",
						properties);

					// validate any exceptions
					AsperaCredential.Validate(credential);
					return credential;
				}
				catch (ArgumentException e)
				{
					throw new TransferException(AsperaStrings.AsperaSpecifiedCredentialFieldsExceptionMessage, e);
				}
			}

			return null;
		}

		/// <summary>
		/// Gets the Aspera workspace's file share transfer credential.
		/// </summary>
		/// <param name="configuration">The <see cref="ClientConfiguration"/>.</param>
		/// <param name="token">The <see cref="CancellationToken"/>.</param>
		/// <returns>Returns the <see cref="Credential"/>, otherwise null if not defined or found.</returns>
		private async Task<Credential> GetWorkspaceCredentialAsync(ClientConfiguration configuration, CancellationToken token)
		{
			// Using Non-Selectable Prod/Stage Admin Workspace
			if (Workspace.IsAdminWorkspace(this.workspaceService.ConnectionInfo.WorkspaceId))
			{
				// The admin workspace check runs before any workspace fetch, and both branches
				// throw fatally, so no credential is ever resolved for the admin workspace.
				if (configuration.TargetFileShare != null && !string.IsNullOrEmpty(configuration.TargetFileShare.Error))
				{
					throw new TransferException(string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaInvalidTargetFileShareAdminWorkspaceExceptionMessage, configuration.TargetFileShare.Error), fatal: true);
				}
				else
				{
					throw new TransferException(AsperaStrings.AsperaTargetFileShareAndTransferCredentialNullAdminWorkspaceExceptionMessage, fatal: true);
				}
			}

			// Workspace Default File Share No-Target File Share
			var workspace = await this.workspaceService.GetWorkspaceAsync(token).ConfigureAwait(false);
			if (workspace == null)
			{
				throw new TransferException(string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTransferCredentialInvalidWorkspaceExceptionMessage, this.workspaceService.ConnectionInfo.WorkspaceId), fatal: true);
			}

			// get the transfer credential based on the file transfer hint
			Credential transferCredential = null;
			switch (configuration.FileTransferHint)
			{
				case FileTransferHint.Natives:
					// Only the default file share is consulted for the Natives hint; a missing
					// share and a missing credential produce the same error.
					if (workspace.DefaultFileShare != null && workspace.DefaultFileShare.AsperaCredential != null)
					{
						transferCredential = workspace.DefaultFileShare.AsperaCredential.CreateCredential();
					}

					if (transferCredential == null)
					{
						// Position 0 of the log arguments, the workspace name, is redacted.
						this.logger.LogError(AsperaStrings.AsperaNativeWorkspaceCredentialNotDefinedExceptionMessage, workspace.Name, workspace.ArtifactId, LogRedaction.OnPositions(0));
						throw new TransferException("The native Aspera transfer credential doesn't exist - check logs for more details");
					}

					break;
				case FileTransferHint.BulkLoad:
					// The primary SQL resource server wins; the distributed server is consulted
					// only when the primary yields no credential.
					if (workspace.PrimarySqlResourceServer?.AsperaCredential != null)
					{
						transferCredential = workspace.PrimarySqlResourceServer.AsperaCredential.CreateCredential();
					}

					if (transferCredential == null)
					{
						if (workspace.DistributedSqlResourceServer?.AsperaCredential != null)
						{
							transferCredential = workspace.DistributedSqlResourceServer.AsperaCredential.CreateCredential();
						}
					}

					if (transferCredential == null)
					{
						this.logger.LogError(AsperaStrings.AsperaBulkLoadWorkspaceCredentialNotDefinedExceptionMessage, workspace.Name, workspace.ArtifactId, LogRedaction.OnPositions(0));
						throw new TransferException("The bulk - load Aspera transfer credential doesn't exist - check logs for more details");
					}

					break;
				// Any hint other than Default and BulkLoad is rejected with an error rather than
				// falling back to a default credential.
				default:
					this.logger.LogError(AsperaStrings.AsperaCredentialUnsupportedHintExceptionMessage, workspace.Name, workspace.ArtifactId, configuration.FileTransferHint, LogRedaction.OnPositions(0));
					throw new TransferException("The Aspera transfer credential cannot be determined - check logs for more details");
			}

			return transferCredential;
		}
	}
}
