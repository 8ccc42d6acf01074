/*
 * Names three list kinds, numbered from one, so zero matches no member.
 */
namespace Relativity.Services.Interfaces.ObjectRules.Models
{
	public enum ListType
	{
		ChildObject = 1,
		MultipleObjectField = 2,
		SingleObjectField = 3
	}
}
