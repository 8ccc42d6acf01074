namespace Relativity.Services.Interfaces.Tab.Models
{
	/// <summary>
	/// Describes the tab link type.
	/// </summary>
	public enum TabLinkTypeEnum
	{
		/// <summary>
		/// Indicates an unknown value.
		/// </summary>
		Unknown = 0,

		/// <summary>
		/// Indicates an object.
		/// </summary>
		Object = 1,

		/// <summary>
		/// Indicates a link.
		/// </summary>
		Link = 2,

		/// <summary>
		/// Indicates a parent.
		/// </summary>
		Parent = 3
	}
}
