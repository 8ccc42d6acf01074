/*
 * Plain pair of an application install ID and an application name.
 */
namespace Relativity.Services.DataContracts.DTOs.Results.StaticObject
{
	public class FailedApplicationInstall
	{
		public int ApplicationInstallID { get; set; }

		public string ApplicationName { get; set; }
	}
}
