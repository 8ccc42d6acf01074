namespace Relativity.Services.Security.Models
{
	/// <summary>
	/// Authentication protocol type.
	/// </summary>
	public enum ProtocolType
	{
		/// <summary>
		/// Values are explicit, so stored or serialized protocol numbers keep their meaning.
		/// </summary>
		Local = 0,

		/// <summary>
		/// Any new protocol should take the next free number.
		/// </summary>
		External = 1
	}
}
