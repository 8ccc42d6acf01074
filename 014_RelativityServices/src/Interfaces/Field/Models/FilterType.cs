/*
 * Numbers filter kinds; None at 0 is what an unset FilterType holds.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public enum FilterType
	{
		None = 0,
		List = 1,
		TextBox = 2,
		MultiList = 3,
		Boolean = 4,
		CustomOnly = 5,
		Popup = 6,
		DatePicker = 7
	}
}
