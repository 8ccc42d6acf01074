/*
 * Defines OAuth2 flows, each pinned to an explicit integer with a readable label in its
 * Description attribute.
 */
namespace Relativity.Services.Security.Models
{
	using System.ComponentModel;

	/// <summary>
	/// OAuth2 flow.
	/// </summary>
	public enum OAuth2Flow
	{
		[Description("Implicit")]
		Implicit = 0,

		[Description("Code")]
		Code = 1,

		[Description("Client Credentials")]
		ClientCredentials = 2,

		[Description("Resource Owner")]
		ResourceOwner = 3
	}
}
