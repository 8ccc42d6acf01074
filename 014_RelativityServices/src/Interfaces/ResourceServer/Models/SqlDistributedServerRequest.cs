using System;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	/// <summary>
	/// Body sent to create or update a distributed SQL server.
	/// </summary>
	public class SqlDistributedServerRequest : IHaveFriendlyName, IHaveIsVisible, IHaveStatus, IHaveBcpPath, IHaveWorkspaceUpgradeLimit, IHaveKeywordsAndNotes
	{
		public string FriendlyName { get; set; }

		public bool IsVisible { get; set; }

		public ObjectIdentifier Status { get; set; }

		public string BcpPath { get; set; }

		public int WorkspaceUpgradeLimit { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public SqlDistributedServerRequest()
		{
		}

		/// <summary>Initializes a new instance of the <see cref="SqlDistributedServerRequest" /> class by copying the properties of response.</summary>
		/// <param name="response">SQL distributed server to copy properties of.</param>
		public SqlDistributedServerRequest(SqlDistributedServerResponse response)
		{
			// A null response is rejected before any field is read.
			if (response == null)
			{
				throw new ArgumentNullException(nameof(response));
			}
			FriendlyName = response.FriendlyName;
			IsVisible = response.IsVisible;
			// Status is narrowed to a plain identifier; the display name is not sent.
			Status = new ObjectIdentifier(response.Status);

			BcpPath = response.BcpPath;
			// Copied as is, so an edit request keeps the existing limit unless changed.
			WorkspaceUpgradeLimit = response.WorkspaceUpgradeLimit;
			Keywords = response.Keywords;
			Notes = response.Notes;
		}

		/// <summary>Allow implicit conversion of <see cref="SqlDistributedServerResponse" /> object to <see cref="SqlDistributedServerRequest" /> by using <see cref="SqlDistributedServerRequest" /> copy constructor.</summary>
		/// <param name="response">SQL Server to copy properties of.</param>
		public static implicit operator SqlDistributedServerRequest(SqlDistributedServerResponse response)
		{
			return new SqlDistributedServerRequest(response);
		}
	}
}
