/*
 * Lists ten rule behaviors, each matching one create route of the object rule manager; an unset
 * value is zero, which is DefaultLayout.
 */
namespace Relativity.Services.Interfaces.ObjectRules.Models
{
	public enum ObjectRuleBehavior
	{
		DefaultLayout = 0,
		CustomSingleObjectAddLinkVisibility = 1,
		DefaultLayoutOnNew = 2,
		GlobalButtonVisibility = 3,
		MassActionVisibility = 4,
		NewButtonOverride = 5,
		ChoiceBehavior = 6,
		SubListButtonVisibility = 7,
		OverrideViewLink = 8,
		OverrideEditLink = 9
	}
}
