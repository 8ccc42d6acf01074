namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Response object for all of application's installs.
	/// </summary>
	public class GetAllInstallStatusResponse : IPagedResponse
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
		/// Gets or sets application metadata.
		/// </summary>
		public List<GetInstallStatusResponse> Results { get; set; }

		/// <summary>
		/// Gets or sets install status counts by status code.
		/// </summary>
		public InstallStatusSummary Summary { get; set; }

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
