namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a message that occurs at during Install.
	/// </summary>
	public class ApplicationInstallDetail : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the date/time when the message was created.
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets or sets the name of the message artifact type.
		/// </summary>
		public string ArtifactTypeName { get; set; }

		/// <summary>
		/// Gets or sets the artifact status.
		/// This property is now obsolete as it has been replaced by the Message.
		/// </summary>
		[Obsolete("This has been replaced by Message.")]
		public string ArtifactStatus { get; set; }

		/// <summary>
		/// Gets or sets the detailed message.
		/// </summary>
		public string Message { get; set; }
	}
}
