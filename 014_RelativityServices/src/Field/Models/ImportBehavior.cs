/*
 * None is 0, so an unset ImportBehavior field defaults to it.
 */
namespace Relativity.Services.Field.Models
{
	public enum ImportBehavior
	{
		None = 0,

		LeaveBlankValuesUnchanged = 1,

		ReplaceBlankValuesWithIdentifier = 2
	}
}
