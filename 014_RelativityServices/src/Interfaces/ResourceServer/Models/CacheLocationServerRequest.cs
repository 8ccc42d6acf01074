using System;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	/// <summary>
	/// Body sent to create or update an OCR cache location.
	/// </summary>
	public class CacheLocationServerRequest : IHaveName, IHaveIsVisible, IHaveUncPath, IHaveFileAccessCredentials, IHaveKeywordsAndNotes
	{
		public string Name { get; set; }

		public bool IsVisible { get; set; }

		public string UncPath { get; set; }

		/// <summary>
		/// Wrapped in Securable so a request can hold credentials the caller cannot see.
		/// </summary>
		public Securable<ObjectIdentifier> FileAccessCredentials { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public CacheLocationServerRequest()
		{
		}

		/// <summary>Initializes a new instance of the <see cref="CacheLocationServerRequest" /> class by copying the properties of response.</summary>
		/// <param name="response">OCR Cache Location to copy properties of.</param>
		public CacheLocationServerRequest(CacheLocationServerResponse response)
		{
			// Copying a null response would fail on member access, so reject it up front.
			if (response == null)
			{
				throw new ArgumentNullException(nameof(response));
			}
			// In case credentials are fully loaded, map just ObjectIdentifier part. Otherwise, skip it.
			if (response.FileAccessCredentials != null
				&& !response.FileAccessCredentials.Secured)
			{
				// Only the identifier part is copied; a secured value is skipped and left null so
				// hidden credentials are never echoed back.
				FileAccessCredentials = new Securable<ObjectIdentifier>(new ObjectIdentifier(response.FileAccessCredentials.Value));
			}

			Name = response.Name;
			IsVisible = response.IsVisible;
			UncPath = response.UncPath;
			Keywords = response.Keywords;
			Notes = response.Notes;
		}

		/// <summary>Allow implicit conversion of <see cref="CacheLocationServerResponse" /> object to <see cref="CacheLocationServerRequest" /> by using <see cref="CacheLocationServerRequest" /> copy constructor.</summary>
		/// <param name="response">OCR Cache Location to copy properties of.</param>
		public static implicit operator CacheLocationServerRequest(CacheLocationServerResponse response)
		{
			// Uses the copy constructor, so secured credentials are dropped here as well.
			return new CacheLocationServerRequest(response);
		}
	}
}
