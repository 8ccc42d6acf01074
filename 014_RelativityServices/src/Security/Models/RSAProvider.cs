/*
 * Pairs a provider name with an enabled flag; no logic.
 */
namespace Relativity.Services.Security.Models
{
	public class RSAProvider
	{
		public string Name { get; set; }

		public bool IsEnabled { get; set; }
	}
}
