/*
 * Groups string constants used as claim type identifiers for a user, an API token, an application
 * and a device.
 */
namespace Relativity.Kepler.Security
{
	public class ClaimType
	{
		// Standard Relativity Claims
		public const string UserId = "http://kcura.com/Relativity/Claims/UserId";
		public const string APIToken = "http://kcura.com/Relativity/Claims/APIToken";
		public const string ApplicationId = "http://kcura.com/Relativity/Claims/ApplicationId";
		public const string DeviceId = "http://kcura.com/Relativity/Claims/DeviceId";
	}
}
