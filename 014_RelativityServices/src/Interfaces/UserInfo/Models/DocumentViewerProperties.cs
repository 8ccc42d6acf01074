using System.Runtime.Serialization;

namespace Relativity.Services.Interfaces.UserInfo.Models
{
	/// <summary>
	/// Document viewer properties of user.
	/// </summary>
	[DataContract]
    public class DocumentViewerProperties
	{
		/// <summary>
		/// Gets or sets a value indicating whether AllowDocViewSelection.
		/// </summary>
		[DataMember]
		public bool AllowDocumentViewerChange { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether AllowKeyboardShortcuts.
		/// </summary>
		[DataMember]
		public bool AllowKeyboardShortcuts { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether AllowOverride.
		/// </summary>
		[DataMember]
		public bool AllowDocumentSkipPreferenceChange { get; set; }

		/// <summary>
		/// Gets or sets the default viewer.
		/// </summary>
		[DataMember]
		public DocumentViewerFileType DefaultSelectedFileType { get; set; }

		/// <summary>
		/// Gets or sets the viewer.
		/// </summary>
		[DataMember]
		public DocumentViewer DocumentViewer { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether SkipDefaultPreference.
		/// </summary>
		[DataMember]
		public bool SkipDefaultPreference { get; set; }
    }
}
