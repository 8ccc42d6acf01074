using System;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	/// <summary>
	/// Body sent to create or update a primary SQL server; same fields as the distributed one.
	/// </summary>
	public class SqlPrimaryServerRequest : IHaveFriendlyName, IHaveIsVisible, IHaveStatus, IHaveBcpPath, IHaveWorkspaceUpgradeLimit, IHaveKeywordsAndNotes
	{
		public string FriendlyName { get; set; }

		public bool IsVisible { get; set; }

		public ObjectIdentifier Status { get; set; }

		public string BcpPath { get; set; }

		public int WorkspaceUpgradeLimit { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public SqlPrimaryServerRequest()
		{
		}

		/// <summary>Initializes a new instance of the <see cref="SqlPrimaryServerRequest" /> class by copying the properties of response.</summary>
		/// <param name="response">SQL Primary Server to copy properties of.</param>
		public SqlPrimaryServerRequest(SqlPrimaryServerResponse response)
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
			WorkspaceUpgradeLimit = response.WorkspaceUpgradeLimit;
			Keywords = response.Keywords;
			Notes = response.Notes;
		}

		/// <summary>Allow implicit conversion of <see cref="SqlPrimaryServerResponse" /> object to <see cref="SqlPrimaryServerRequest" /> by using <see cref="SqlPrimaryServerRequest" /> copy constructor.</summary>
		/// <param name="response">SQL Server to copy properties of.</param>
		public static implicit operator SqlPrimaryServerRequest(SqlPrimaryServerResponse response)
		{
			return new SqlPrimaryServerRequest(response);
		}
	}
}
