using System.Collections.Generic;
using System.Runtime.Serialization;

using Relativity.Services.Interfaces.Shared;

namespace Relativity.Services.Interfaces.Workspace.Models
{
	/// <summary>
	/// A container object for the full text language options that can be set on a workspace create request.
	/// </summary>
	[DataContract]
	public class SqlFullTextLanguageOptions
	{
		/// <summary>
		/// Gets or sets the Locale Code Identifier(<see cref="System.Globalization.CultureInfo.LCID"/>) identifying the default language to use for full text indexes at the SQL Server instance level.
		/// </summary>
		[DataMember(IsRequired = false)]
		public int DefaultLanguageLcid { get; set; }

		/// <summary>
		/// Gets or sets the language options available for use in full text indexes by Relativity.
		/// See Also: Relativity.Sysadmin GetAllFullTextLanguageDetails method.
		/// </summary>
		[DataMember(IsRequired = false)]
		public List<NameIDPair> Languages { get; set; }
	}
}
