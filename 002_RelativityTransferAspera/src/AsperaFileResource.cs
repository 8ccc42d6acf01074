namespace Relativity.Transfer.Aspera
{
	using System;

	/// <summary>
	/// Defines the file resource for downloading.
	/// </summary>
	internal class AsperaFileResource
	{
		/// <summary>
		/// Gets or sets the category this file resource is associated with.
		/// </summary>
		public string ResourceCategory { get; set; }

		/// <summary>
		/// Gets or sets the file version.
		/// </summary>
		public Version Version { get; set; }

		/// <summary>
		/// Gets or sets the name of the file.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets the target name of the file, either defined by the user or in the code.
		/// </summary>
		public string TargetName
		{
			get
			{
				// A blank or whitespace override falls back to Name, so setting the override to
				// spaces does not clear the target name.
				if (!string.IsNullOrWhiteSpace(this.TargetNameOverride))
				{
					return this.TargetNameOverride;
				}

				// Returns Name as is, which may be null when neither value is set.
				return this.Name;
			}
		}

		/// <summary>
		/// Gets or sets the target name.
		/// </summary>
		public string TargetNameOverride { get; set; }

		/// <summary>
		/// Gets or sets the destination file path on the DTC.
		/// </summary>
		public string DestinationDirectory { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this file resource is related to Aspera.
		/// </summary>
		/// <value><c>true</c> if this a Aspera executible; otherwise, <c>false</c>.</value>
		public bool IsAsperaExecutable { get; set; }

		/// <summary>
		/// Gets or sets the type of the resource.
		/// </summary>
		/// <value>The type of the resource.</value>
		public AsperaResourceType ResourceType { get; set; } = AsperaResourceType.Universal;
	}
}
