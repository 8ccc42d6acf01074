/*
 * Holds the editable fields of an Analytics server and can be built from a full server response or
 * from a default-values response, so a read result can be changed and sent back. Both copy
 * constructors throw ArgumentNullException on null. The two implicit operators go through those
 * constructors, so converting a null response throws as well. Identifiers are rebuilt as new
 * ObjectIdentifier instances rather than shared with the source.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	public class AnalyticsServerRequest : IHaveName, IHaveStatus, IHaveKeywordsAndNotes
	{
		public string Name { get; set; }

		public List<ObjectIdentifier> AnalyticsOperations { get; set; }

		public string Url { get; set; }

		public string RestApiUsername { get; set; }

		public string RestApiPassword { get; set; }

		public ObjectIdentifier Status { get; set; }

		public int MaximumConnectors { get; set; }

		public int MaximumTotalConnectors { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public AnalyticsServerRequest()
		{
		}

		/// <summary>Initializes a new instance of the <see cref="AnalyticsServerRequest" /> class by copying the properties of response.</summary>
		/// <param name="response">Existing Analytics Server.</param>
		public AnalyticsServerRequest(AnalyticsServerResponse response)
		{
			if (response == null)
			{
				throw new ArgumentNullException(nameof(response));
			}
			Name = response.Name;

			var list = response.AnalyticsOperations;
			// A null operations list stays null. Otherwise each DisplayableObjectIdentifier
			// becomes a new ObjectIdentifier in a new list, so three entries give a three-entry
			// list that can be edited without touching the response.
			AnalyticsOperations = list?.Select(operationIdentifier => new ObjectIdentifier(operationIdentifier)).ToList();

			Url = response.Url;
			// The response has no password property, so RestApiPassword stays null after this
			// copy.
			RestApiUsername = response.RestApiUsername;
			Status = new ObjectIdentifier(response.Status);
			MaximumConnectors = response.MaximumConnectors;
			MaximumTotalConnectors = response.MaximumTotalConnectors;
			Keywords = response.Keywords;
			Notes = response.Notes;
		}

		/// <summary>Initializes a new instance of the <see cref="AnalyticsServerRequest" /> class by copying the default values.</summary>
		/// <param name="defaultValues">Existing Analytics Server's default values.</param>
		public AnalyticsServerRequest(AnalyticsServerDefaultValuesResponse defaultValues)
		{
			if (defaultValues == null)
			{
				throw new ArgumentNullException(nameof(defaultValues));
			}
			// Only status and the two connector limits come from the defaults; Name, Url,
			// credentials, operations, keywords and notes stay null.
			Status = new ObjectIdentifier(defaultValues.Status);
			MaximumConnectors = defaultValues.MaximumConnectors;
			MaximumTotalConnectors = defaultValues.MaximumTotalConnectors;
		}

		public static implicit operator AnalyticsServerRequest(AnalyticsServerResponse response)
		{
			return new AnalyticsServerRequest(response);
		}

		public static implicit operator AnalyticsServerRequest(AnalyticsServerDefaultValuesResponse defaultValues)
		{
			return new AnalyticsServerRequest(defaultValues);
		}
	}
}
