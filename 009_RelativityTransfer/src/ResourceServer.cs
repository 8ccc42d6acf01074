using System;
using System.Globalization;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Defines a generic Relativity resource server.
	/// </summary>
	public sealed class ResourceServer
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ResourceServer" /> class.
		/// </summary>
		public ResourceServer()
		{
			// The parameterless constructor skips validation so services can fill the properties
			// through the internal setters; ResourcePool and ResourceServerType stay null until
			// they are set.
			ArtifactId = 0;
			CloudInstance = false;
			Name = null;
			ResourcePool = null;
			ResourceServerType = null;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourceServer" /> class.
		/// </summary>
		/// <param name="artifactId">The resource server artifact id.</param>
		/// <param name="name">The resource server name.</param>
		/// <param name="resourceServerType">The resource server type.</param>
		/// <param name="cloudInstance">Whether or not it is a Relativity One instance.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">The artifact id is less than 1.</exception>
		/// <exception cref="System.ArgumentNullException">The name cannot be null or empty.</exception>
		/// <exception cref="System.ArgumentNullException">The resource server type cannot be null.</exception>
		public ResourceServer(int artifactId, string name, ResourceServerType resourceServerType, bool cloudInstance)
			: this(artifactId, name, resourceServerType, null, cloudInstance)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourceServer" /> class.
		/// </summary>
		/// <param name="artifactId">The resource server artifact id.</param>
		/// <param name="name">The resource server name.</param>
		/// <param name="resourceServerType">The resource server type.</param>
		/// <param name="resourcePool">The resource pool.</param>
		/// <param name="cloudInstance">Whether or not it is a Relativity One instance.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">The artifact id is less than 1.</exception>
		/// <exception cref="System.ArgumentNullException">The name cannot be null or empty.</exception>
		/// <exception cref="System.ArgumentNullException">The resource server type cannot be null.</exception>
		public ResourceServer(int artifactId, string name, ResourceServerType resourceServerType, ResourcePool resourcePool, bool cloudInstance)
		{
			// The checks run in order: id, then name, then type; the first that fails decides
			// which exception is thrown.
			if (artifactId < 1)
			{
				string errorMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.ArtifactOutOfRangeExceptionMessage, "Resource Server");
				throw new ArgumentOutOfRangeException(nameof(artifactId), errorMessage);
			}

			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			if (resourceServerType == null)
			{
				throw new ArgumentNullException(nameof(resourceServerType));
			}

			ArtifactId = artifactId;
			Name = name;
			ResourceServerType = resourceServerType;
			// The pool is optional and may stay null; the four-argument constructor passes null.
			ResourcePool = resourcePool;
			CloudInstance = cloudInstance;
		}

		/// <summary>
		/// Gets the artifact id of the resource server.
		/// </summary>
		public int ArtifactId { get; internal set; }

		/// <summary>
		/// Gets whether or not it is a Relativity One instance.
		/// </summary>
		public bool CloudInstance { get; internal set; }

		/// <summary>
		/// Gets the name of the resource server.
		/// </summary>
		public string Name { get; internal set; }

		/// <summary>
		/// Gets the resource pool.
		/// </summary>
		public ResourcePool ResourcePool { get; internal set; }

		/// <summary>
		/// Gets the resource server type.
		/// </summary>
		public ResourceServerType ResourceServerType { get; internal set; }
	}
}
