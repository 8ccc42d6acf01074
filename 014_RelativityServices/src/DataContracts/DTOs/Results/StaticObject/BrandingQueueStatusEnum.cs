/*
 * Processing and PendingFinalize implicitly take 1 and 2; Error sits apart at 100.
 */
namespace Relativity.Services.DataContracts.DTOs.Results.StaticObject
{
	public enum BrandingQueueStatusEnum
	{
		Waiting = 0,

		Processing,

		PendingFinalize,

		Error = 100
	}
}
