// ReSharper disable once CheckNamespace
namespace Relativity.Transfer
{
	using System;
	using System.Globalization;

	using Resources;

	/// <summary>
	/// Describes a file share resource server; the parameterless constructor leaves every member
	/// unset, while the full constructors validate their arguments.
	/// </summary>
	public sealed class FileShareResourceServer
	{
		/// <summary>
		/// Creates an instance of <see cref="FileShareResourceServer"/> class.
		/// </summary>
		public FileShareResourceServer()
		{
			ArtifactId = 0;
			AsperaCredential = null;
			CloudInstance = false;
			Name = null;
			ResourcePool = null;
			ResourceServerType = null;
			UncPath = null;
		}

		/// <summary>
		/// Creates an instance of <see cref="FileShareResourceServer"/> class.
		/// </summary>
		public FileShareResourceServer(int artifactId, AsperaCredential credential, string name, ResourceServerType serverType, string uncPath, bool cloudInstance)
		:this(artifactId, credential, name, serverType, uncPath, cloudInstance, null)
		{
		}

		/// <summary>
		/// Creates an instance of <see cref="FileShareResourceServer"/> class.
		/// </summary>
		public FileShareResourceServer(int artifactId, AsperaCredential credential, string name, ResourceServerType serverType, string uncPath, bool cloudInstance,
			ResourcePool pool)
		{
			// Artifact IDs start at 1, so zero and negatives are rejected.
			if (artifactId < 1)
			{
				string message = string.Format(CultureInfo.CurrentCulture, CoreStrings.ArtifactOutOfRangeExceptionMessage, "File Share Resource Server");
				throw new ArgumentOutOfRangeException(nameof(artifactId), message);
			}

			// An empty name is rejected as well as null, both reported as ArgumentNullException.
			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			if (serverType == null)
			{
				throw new ArgumentNullException(nameof(serverType));
			}

			// As with the name, an empty UNC path is rejected as well as null.
			if (string.IsNullOrEmpty(uncPath))
			{
				throw new ArgumentNullException(nameof(uncPath));
			}

			ArtifactId = artifactId;
			// The credential and resource pool may be null; only name, server type and UNC path
			// are required.
			AsperaCredential = credential;
			CloudInstance = cloudInstance;
			Name = name;
			ResourcePool = pool;
			ResourceServerType = serverType;
			UncPath = uncPath;
		}

		/// <summary>
		/// Gets the artifact ID.
		/// </summary>
		public int ArtifactId { get; internal set; }

		/// <summary>
		/// Gets the Aspera credential;
		/// </summary>
		public AsperaCredential AsperaCredential { get; internal set; }

		/// <summary>
		/// Gets a value that determines if the instance is running in the cloud.
		/// </summary>
		/// <remarks>
		/// If set to <c>true</c> the instance is running in the cloud.
		/// </remarks>
		public bool CloudInstance { get; internal set; }

		/// <summary>
		/// Gets the name.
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

		/// <summary>
		/// Gets the location or file path.
		/// </summary>
		public string UncPath { get; internal set; }
	}
}
