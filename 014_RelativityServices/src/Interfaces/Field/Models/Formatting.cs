/*
 * Numbers value formats; None at 0 is what an unset Formatting holds.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public enum Formatting
	{
		None = 0,
		Formatted = 1,
		Date = 2,
		DateTime = 3,
		Currency = 4,
	}
}
