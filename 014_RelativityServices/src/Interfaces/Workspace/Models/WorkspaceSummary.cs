using System.Runtime.Serialization;

namespace Relativity.Services.Interfaces.Workspace.Models
{
	/// <summary>
	/// This class the calculated summary data for a workspace.
	/// </summary>
	[DataContract]
	public class WorkspaceSummary
	{
		/// <summary>
		/// Defines the number of documents in a workspace.
		/// </summary>
		[DataMember]
		public long DocumentCount { get; set; }

		/// <summary>
		/// Defines the size of the files in a workspace in bytes.
		/// </summary>
		[DataMember]
		public long FileSize { get; set; }
	}
}
