/*
 * Three enums with explicitly numbered members, each starting at Default = 0, so their values stay
 * fixed if members are reordered.
 */
namespace Relativity.Services.Interfaces.UserInfo.Models
{
	public enum DocumentViewer
	{
		Default = 0,
		HTML = 1,
		ActiveX = 2,
		RelativityReview = 3
	}

	public enum DocumentViewerFileType
	{
		Default = 0,
		Viewer = 1,
		Image = 2,
		LongText = 3,
		Native = 4,
		Production = 5
	}

	public enum EmailPreference
	{
		Default = 0,
		All = 1,
		ErrorOnly = 2,
		None = 3
	}
}
