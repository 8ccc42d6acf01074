namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Represents a response object to to get details regarding the installation of an application library.
	/// </summary>
	public class GetApplicationInstallDetailsResponse : IPagedResponse, IHasInstallStatus
	{
		/// <summary>
		/// Gets or sets the identifier of the current response's starting index.
		/// </summary>
		public int CurrentStartIndex { get; set; }

		/// <summary>
		/// Gets or sets the total number of items in the current paged response.
		/// </summary>
		/// <remarks>This property should only be used for SQL paging logic as of 9.5.385.</remarks>
		public int ResultCount { get; set; }

		/// <summary>
		/// Gets or sets the total number of items stored for the paged response.
		/// </summary>
		/// <remarks>This property should only be used for SQL paging logic as of 9.5.385.</remarks>
		public int TotalCount { get; set; }

		/// <summary>
		/// Gets or sets the Application Identifier.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the version of the installed application.
		/// </summary>
		public Version Version { get; set; }

		/// <summary>
		/// Gets or sets the id of the relevant application install record.
		/// </summary>
		public int ApplicationInstallID { get; set; }

		/// <summary>
		/// Gets or sets the overall install status.
		/// </summary>
		public InstallStatus InstallStatus { get; set; }

		/// <summary>
		/// Gets or sets the messages to indicate the status of install request.
		/// </summary>
		public List<string> Messages { get; set; }

		/// <summary>
		/// Gets or sets additional details.
		/// </summary>
		public List<ApplicationInstallDetail> Details { get; set; }

		/// <summary>
		/// Gets or sets the paging action for the first page.
		/// </summary>
		public Action FirstPage { get; set; }

		/// <summary>
		/// Gets or sets the paging action for the previous page.
		/// </summary>
		public Action PreviousPage { get; set; }

		/// <summary>
		/// Gets or sets the paging action for the next page.
		/// </summary>
		public Action NextPage { get; set; }

		/// <summary>
		/// Gets or sets the paging action for the last page.
		/// </summary>
		public Action LastPage { get; set; }
	}
}
