/*
 * Two-factor modes with explicit integers and display labels.
 */
namespace Relativity.Services.Security.Models
{
	using System.ComponentModel;

	/// <summary>
	/// Two-factor authentication mode.
	/// </summary>
	public enum TwoFactorMode
	{
		/// <summary>
		/// Zero, so an unset mode defaults to None.
		/// </summary>
		[Description("None")]
		None = 0,

		[Description("Always")]
		Always = 1,

		[Description("Outside Trusted IPs")]
		OutsideResistrectedIPs = 2
	}
}
