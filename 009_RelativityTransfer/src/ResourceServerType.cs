using System;
using System.Globalization;
using System.Linq;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the Relativity resource server type.
	/// </summary>
	public sealed class ResourceServerType
	{
		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.Agent">Agent</see> servers.
		/// </summary>
		public const string AgentResourceServerType = "Agent";

		/// <summary>
		/// The alternative resource server name for <see cref="ResourceTypeIndex.CacheLocation">Cache</see> servers.
		/// </summary>
		public const string CacheLocationAltResourceServerType = "CacheLocation";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.CacheLocation">Cache</see> servers.
		/// </summary>
		public const string CacheLocationResourceServerType = "Cache Location Server";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.FileShare">Fileshare</see> servers.
		/// </summary>
		public const string FileShareResourceServerType = "Fileshare";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.Services">Services</see> servers.
		/// </summary>
		public const string ServicesResourceServerType = "Services";

		/// <summary>
		/// The alternative resource server name for <see cref="ResourceTypeIndex.SqlPrimary">SQL Primary</see> servers.
		/// </summary>
		public const string SqlPrimaryAltResourceServerType = "SqlPrimary";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.SqlPrimary">SQL Primary</see> servers.
		/// </summary>
		public const string SqlPrimaryResourceServerType = "SQL - Primary";

		/// <summary>
		/// The alternative resource server name for <see cref="ResourceTypeIndex.SqlDistributed">SQL Distributed</see> servers.
		/// </summary>
		public const string SqlDistributedAltResourceServerType = "SqlDistributed";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.SqlDistributed">SQL Distributed</see> servers.
		/// </summary>
		public const string SqlDistributedResourceServerType = "SQL - Distributed";

		/// <summary>
		/// The alternative resource server name for <see cref="ResourceTypeIndex.WebApiFormsAuthentication">Web API Forms Authentication</see> servers.
		/// </summary>
		public const string WebApiFormsAuthenticationAltResourceServerType = "WebApiFormsAuth";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.WebApiFormsAuthentication">Web API Forms Authentication</see> servers.
		/// </summary>
		public const string WebApiFormsAuthenticationResourceServerType = "WebAPI:Forms Authentication";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.WebApiAdAuthentication">Web API AD Authentication</see> servers.
		/// </summary>
		public const string WebApiAdAuthenticationResourceServerType = "WebAPI:AD Authentication";

		/// <summary>
		/// The alternative resource server name for <see cref="ResourceTypeIndex.WebBackgroundProcessing">Web Background Processing</see> servers.
		/// </summary>
		public const string WebBackgroundProcessingAltResourceServerType = "WebBackgroundProcessing";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.WebBackgroundProcessing">Web Background Processing</see> servers.
		/// </summary>
		public const string WebBackgroundProcessingResourceServerType = "Web Background Processing";

		/// <summary>
		/// The alternative resource server name for <see cref="ResourceTypeIndex.WebDistributedFormsAuthentication">Web Distributed Forms Authentication</see> servers.
		/// </summary>
		public const string WebDistributedFormsAuthenticationAltResourceServerType = "WebDistributedFormsAuth";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.WebDistributedFormsAuthentication">Web Distributed Forms Authentication</see> servers.
		/// </summary>
		public const string WebDistributedFormsAuthenticationResourceServerType = "Web - Distributed:Forms Authentication";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.WebFormsAuthentication">Web AD Authentication</see> servers.
		/// </summary>
		public const string WebAdAuthenticationResourceServerType = "Web:AD Authentication";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.WebFormsAuthentication">Web Forms Authentication</see> servers.
		/// </summary>
		public const string WebFormsAuthenticationResourceServerType = "Web:Forms Authentication";

		/// <summary>
		/// The alternative resource server name for <see cref="ResourceTypeIndex.WebFormsAuthentication">Web Forms Authentication</see> servers.
		/// </summary>
		public const string WebFormsAuthenticationAltResourceServerType = "WebFormsAuth";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.Worker">Worker</see> servers.
		/// </summary>
		public const string WorkerResourceServerType = "Worker";

		/// <summary>
		/// The resource server name for <see cref="ResourceTypeIndex.WorkerManager">Worker Manager</see> servers.
		/// </summary>
		public const string WorkerManagerResourceServerType = "Worker Manager Server";

		/// <summary>
		/// The alternative resource server name for <see cref="ResourceTypeIndex.WorkerManager">Worker Manager</see> servers.
		/// </summary>
		public const string WorkerManagerAltResourceServerType = "Worker Manager";

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourceServerType" /> class.
		/// </summary>
		public ResourceServerType()
		{
			// The parameterless constructor skips validation; services fill the properties through
			// the internal setters and may leave id 0 and a null name.
			ArtifactId = 0;
			Name = null;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourceServerType" /> class.
		/// </summary>
		/// <param name="artifactId">The resource server type artifact id.</param>
		/// <param name="name">The resource server type name.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">The artifact id is less than 1.</exception>
		/// <exception cref="System.ArgumentNullException">The name cannot be null or empty.</exception>
		public ResourceServerType(int artifactId, string name)
		{
			// Zero or a negative id is refused before the name is checked.
			if (artifactId < 1)
			{
				string errorMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.ArtifactOutOfRangeExceptionMessage, "Resource Server Type");
				throw new ArgumentOutOfRangeException(nameof(artifactId), errorMessage);
			}

			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			ArtifactId = artifactId;
			Name = name;
		}

		/// <summary>
		/// Gets the artifact id of the resource server type.
		/// </summary>
		public int ArtifactId { get; internal set; }

		/// <summary>
		/// Gets the name of the resource server type.
		/// </summary>
		public string Name { get; internal set; }

		/// <summary>
		/// Determines whether or not the resource server type is a match for an fileshare instance.
		/// </summary>
		/// <param name="serverType">The resource server type.</param>
		/// <returns>
		/// <c>true</c> if the resource server type is a match for an fileshare instance; otherwise, <c>false</c>.
		/// </returns>
		public static bool IsFileShareMatch(ResourceServerType serverType)
		{
			// Only the single name "Fileshare" is accepted, ignoring case, since no alternative
			// exists for this type.
			return IsMatch(serverType,
				FileShareResourceServerType);
		}

		/// <summary>
		/// Determines whether or not the resource server type is a match for an sql instance.
		/// </summary>
		/// <param name="serverType">The resource server type.</param>
		/// <returns>
		/// <c>true</c> if the resource server type is a match for an sql instance; otherwise, <c>false</c>.
		/// </returns>
		public static bool IsSqlMatch(ResourceServerType serverType)
		{
			// True when the type matches either the standard or the alternative name of SQL
			// Primary or SQL Distributed.
			return IsSqlPrimaryMatch(serverType) || IsSqlDistributedMatch(serverType);
		}

		/// <summary>
		/// Determines whether or not the resource server type is a match for an sql primary instance.
		/// </summary>
		/// <param name="serverType">The resource server type.</param>
		/// <returns>
		/// <c>true</c> if the resource server type is a match for an sql primary instance; otherwise, <c>false</c>.
		/// </returns>
		public static bool IsSqlPrimaryMatch(ResourceServerType serverType)
		{
			return IsMatch(serverType,
				SqlPrimaryResourceServerType, SqlPrimaryAltResourceServerType);
		}

		/// <summary>
		/// Determines whether or not the resource server type is a match for an sql distributed instance.
		/// </summary>
		/// <param name="serverType">The resource server type.</param>
		/// <returns>
		/// <c>true</c> if the resource server type is a match for an sql distributed instance; otherwise, <c>false</c>.
		/// </returns>
		public static bool IsSqlDistributedMatch(ResourceServerType serverType)
		{
			return IsMatch(serverType,
				SqlDistributedResourceServerType, SqlDistributedAltResourceServerType);
		}

		/// <summary>
		/// Determines whether or not the resource server type is a match for one of the expected values.
		/// </summary>
		/// <param name="serverType">The resource server type.</param>
		/// <param name="expected">The expected values.</param>
		/// <returns>
		/// <c>true</c> if the resource server type is a match for one of the expected values; otherwise, <c>false</c>.
		/// </returns>
		public static bool IsMatch(ResourceServerType serverType, params string[] expected)
		{
			// A null type never matches, and neither does an empty expected list. A type with a
			// null Name matches only a null entry in expected.
			return serverType != null &&
			       expected.Any(
				       x => string.Compare(serverType.Name, x, StringComparison.OrdinalIgnoreCase) == 0);
		}
	}
}
