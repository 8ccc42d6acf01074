using System;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	/// <summary>
	/// Body sent to create or update a file repository server.
	/// </summary>
	public class FileRepositoryServerRequest : IHaveName, IHaveIsVisible, IHaveUncPath, IHaveFileAccessCredentials, IHaveKeywordsAndNotes
	{
		public string Name { get; set; }

		public bool IsVisible { get; set; }

		public string UncPath { get; set; }

		public Securable<ObjectIdentifier> FileAccessCredentials { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public FileRepositoryServerRequest()
		{
		}

		/// <summary>
		/// Builds an edit request from an existing file repository server; throws
		/// ArgumentNullException on null.
		/// </summary>
		public FileRepositoryServerRequest(FileRepositoryServerResponse response)
		{
			if (response == null)
			{
				throw new ArgumentNullException(nameof(response));
			}
			// In case credentials are fully loaded, map just ObjectIdentifier part. Otherwise, skip it.
			if (response.FileAccessCredentials != null
				&& !response.FileAccessCredentials.Secured)
			{
				// Only readable credentials are copied, as their identifier; secured ones are left
				// null rather than sent back.
				FileAccessCredentials = new Securable<ObjectIdentifier>(new ObjectIdentifier(response.FileAccessCredentials.Value));
			}

			Name = response.Name;
			IsVisible = response.IsVisible;
			UncPath = response.UncPath;
			Keywords = response.Keywords;
			Notes = response.Notes;
		}

		/// <summary>Allow implicit conversion of <see cref="FileRepositoryServerResponse" /> object to <see cref="FileRepositoryServerRequest" /> by using <see cref="FileRepositoryServerRequest" /> copy constructor.</summary>
		/// <param name="response">File repository Server to copy properties of.</param>
		public static implicit operator FileRepositoryServerRequest(FileRepositoryServerResponse response)
		{
			// Converts through the copy constructor, so the null check and credential rule apply.
			return new FileRepositoryServerRequest(response);
		}
	}
}
