/*
 * Two overlay modes; ReplaceValues at 0 is what an unset OverlayBehavior holds.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public enum OverlayBehavior
    {
        ReplaceValues = 0,
        MergeValues = 1
    }
}
