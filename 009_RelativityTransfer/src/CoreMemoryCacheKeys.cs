namespace Relativity.Transfer
{
	using System;

	using Relativity.Transfer.Resources;

	/// <summary>
	/// Cache key prefixes and builders; every key is upper-cased so lookups ignore host casing.
	/// </summary>
	internal static class CoreMemoryCacheKeys
	{
		/// <summary>
		/// Instance Settings cache identifier.
		/// </summary>
		public const string InstanceSettingsCacheId = "840AAF66-601C-416C-80EE-43A379EBCBF6";

		/// <summary>
		/// Credential cache identifier.
		/// </summary>
		public const string CredentialCacheId = "9608F235-C3D6-4EE3-AFB7-96B1A6D571B4";

		/// <summary>
		/// Credential cache identifier.
		/// </summary>
		public const string ResourceServerAsperaCredentialsCacheId = "A5232C3E-89C3-41A3-A790-E36C9009920D";

		/// <summary>
		/// Support check cache identifier.
		/// </summary>
		public const string SupportCheckCacheId = "8DFC033D-1545-4BE4-9F87-C2BC3B60AF96";

		/// <summary>
		/// Workspace cache identifier.
		/// </summary>
		public const string WorkspaceCacheId = "436BBF81-C99E-42B5-AE23-F12B9B6244B8";

		/// <summary>
		/// Relativity version cache identifier.
		/// </summary>
		public const string RelativityVersionCacheId = "EA392130-3F59-44D6-ADAF-77007F8AEE14";

		/// <summary>
		/// Workspace credentials identifier.
		/// </summary>
		public const string WorkspaceCredentialsCacheId = "AB5E8515-330A-48B5-B0FD-821F2BBF0892";

		/// <summary>
		/// The is cloud setting cache identifier.
		/// </summary>
		public const string IsCloudSettingCacheId = "7D6BAE00-2E51-418A-B283-3197FD897453";

		/// <summary>
		/// The Max Allowed Target Data Rate Mbps instance setting cache identifier.
		/// </summary>
		public const string MaxAllowedTargetDataRateMbpsSettingCacheId = "FDB498B5-41BA-4AA9-8237-9D9D8ABCBC9B";

		/// <summary>
		/// Creates a unique cache key for the provided Relativity identifier.
		/// </summary>
		/// <param name="host">
		/// The Relativity instance server host.
		/// </param>
		/// <param name="condition">
		/// The query condition.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateCredentialKey(Uri host, string condition)
		{
			if (host == null)
			{
				throw new ArgumentNullException("host");
			}

			if (string.IsNullOrEmpty(condition))
			{
				// Without a condition the key is just prefix.host, so the null and empty
				// conditions share one cache entry.
				return string.Format("{0}.{1}", CoreMemoryCacheKeys.CredentialCacheId, host).ToUpperInvariant();
			}

			// Upper-casing makes conditions that differ only in letter case map to the same cache
			// entry.
			return
				string.Format("{0}.{1}.{2}", CoreMemoryCacheKeys.CredentialCacheId, host, condition).ToUpperInvariant();
		}

		/// <summary>
		/// Creates a unique cache key for the provided Relativity identifier.
		/// </summary>
		/// <param name="host">
		/// The Relativity instance server host.
		/// </param>
		/// <param name="resourceServerArtifactId">
		/// The resource server artifact id.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateResourceServerAsperaCredentialsKey(Uri host, int resourceServerArtifactId)
		{
			if (host == null)
			{
				throw new ArgumentNullException("host");
			}

			// The artifact id is part of the key, so each resource server is cached separately for
			// each host.
			return
				string.Format("{0}.{1}.{2}", CoreMemoryCacheKeys.ResourceServerAsperaCredentialsCacheId, host, resourceServerArtifactId)
					.ToUpperInvariant();
		}

		/// <summary>
		/// Creates a unique cache key for the provided client identifier.
		/// </summary>
		/// <param name="connectionInfo">
		/// The Relativity instance connection information.
		/// </param>
		/// <param name="clientId">
		/// The client/transfer mode identifier.
		/// </param>
		/// <param name="supportCheckPath">
		/// The resource path to verify.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateSupportCheckKey(
			RelativityConnectionInfo connectionInfo,
			Guid clientId,
			string supportCheckPath)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			if (connectionInfo.Host == null)
			{
				throw new ArgumentException(CoreStrings.RelativityConnectionHostArgumentExceptionMessage, nameof(connectionInfo));
			}

			// WorkspaceId and clientId are included, so one support check path is cached once per
			// client, workspace and host.
			return string.Format(
				"{0}.{1}.{2}.{3}.{4}",
				CoreMemoryCacheKeys.SupportCheckCacheId,
				clientId,
				connectionInfo.WorkspaceId,
				connectionInfo.Host,
				supportCheckPath).ToUpperInvariant();
		}

		/// <summary>
		/// Creates a unique cache key for the provided Relativity identifier.
		/// </summary>
		/// <param name="host">
		/// The Relativity instance server host.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateRelativityVersionKey(Uri host)
		{
			if (host == null)
			{
				throw new ArgumentNullException("host");
			}

			return string.Format("{0}.{1}", CoreMemoryCacheKeys.RelativityVersionCacheId, host).ToUpperInvariant();
		}

		/// <summary>
		/// Creates a unique cache key for the provided Relativity identifier.
		/// </summary>
		/// <param name="host">
		/// The Relativity instance server host.
		/// </param>
		/// <param name="workspaceId">
		/// The Relativity workspace identifier.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateWorkspaceKey(Uri host, int workspaceId)
		{
			if (host == null)
			{
				throw new ArgumentNullException("host");
			}

			return string.Format(
				"{0}.{1}.{2}",
				CoreMemoryCacheKeys.WorkspaceCacheId,
				host,
				workspaceId).ToUpperInvariant();
		}

		/// <summary>
		/// Creates a unique cache key for the provided Relativity workspace identifier.
		/// </summary>
		/// <param name="host">
		/// The Relativity instance server host.
		/// </param>
		/// <param name="workspaceId">
		/// The Relativity workspace identifier.
		/// </param>
		/// <param name="credentialType">
		/// The credential type used to identify endpoints such as Web Api credentials.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateWorkspaceCredentialKey(Uri host, int workspaceId, string credentialType)
		{
			if (host == null)
			{
				throw new ArgumentNullException("host");
			}

			// An empty credential type throws, because the key would otherwise clash across
			// credential types.
			if (string.IsNullOrEmpty(credentialType))
			{
				throw new ArgumentNullException("credentialType");
			}

			return
				string.Format(
					"{0}.{1}.{2}.{3}",
					CoreMemoryCacheKeys.WorkspaceCredentialsCacheId,
					host,
					workspaceId,
					credentialType).ToUpperInvariant();
		}

		/// <summary>
		/// Creates a unique cache in the provided Relativity instance.
		/// </summary>
		/// <param name="host">
		/// The Relativity instance server host.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateInstanceSettingsKey(Uri host)
		{
			if (host == null)
			{
				throw new ArgumentNullException("host");
			}

			return string.Format("{0}.{1}", CoreMemoryCacheKeys.InstanceSettingsCacheId, host).ToUpperInvariant();
		}

		/// <summary>
		/// Creates a unique cache in the provided Relativity instance for the IsCloudInstance instance setting.
		/// </summary>
		/// <param name="host">
		/// The Relativity instance server host.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateIsCloudInstanceSettingKey(Uri host)
		{
			if (host == null)
			{
				throw new ArgumentNullException("host");
			}

			return string.Format("{0}.{1}", CoreMemoryCacheKeys.IsCloudSettingCacheId, host).ToUpperInvariant();
		}

		/// <summary>
		/// Creates a unique cache in the provided Relativity instance for the MaxAllowedTargetDataRateMbps instance setting.
		/// </summary>
		/// <param name="host">
		/// The Relativity instance server host.
		/// </param>
		/// <returns>
		/// The unique cache key.
		/// </returns>
		public static string CreateMaxAllowedTargetDataRateMbpsSettingKey(Uri host)
		{
			// Every key uses a distinct prefix, so different setting kinds for the same host never
			// collide.
			if (host == null)
			{
				throw new ArgumentNullException("host");
			}
			return string.Format("{0}.{1}", CoreMemoryCacheKeys.MaxAllowedTargetDataRateMbpsSettingCacheId, host)
				.ToUpperInvariant();
		}
	}
}
