/*
 * Pairs a subject string with an enabled flag, nothing more.
 */
namespace Relativity.Services.Security.Models
{
	public class RSAMethod
	{
		public string Subject { get; set; }

		public bool IsEnabled { get; set; }
	}
}
