using System;
using System.Globalization;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Defines a Relativity resource pool.
	/// </summary>
	public sealed class ResourcePool
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ResourcePool" /> class.
		/// </summary>
		public ResourcePool()
		{
			// The parameterless constructor skips validation, so services can fill ArtifactId and
			// Name through the internal setters from query results; a pool built this way may hold
			// 0 and null.
			ArtifactId = 0;
			Name = null;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourcePool" /> class.
		/// </summary>
		/// <param name="artifactId">The resource pool artifact id.</param>
		/// <param name="name">The resource pool name.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">The artifact id is less than 1.</exception>
		/// <exception cref="System.ArgumentNullException">The name cannot be null or empty.</exception>
		public ResourcePool(int artifactId, string name)
		{
			// Artifact ids start at 1, so zero or a negative id is refused here rather than sent
			// to the server later.
			if (artifactId < 1)
			{
				string errorMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.ArtifactOutOfRangeExceptionMessage, "Resource Pool");
				throw new ArgumentOutOfRangeException(nameof(artifactId), errorMessage);
			}

			// An empty name is refused with the same ArgumentNullException as a null one.
			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			ArtifactId = artifactId;
			Name = name;
		}

		/// <summary>
		/// Gets the artifact id of the resource pool.
		/// </summary>
		public int ArtifactId { get; internal set; }

		/// <summary>
		/// Gets the name of the resource pool.
		/// </summary>
		public string Name { get; internal set; }
	}
}
