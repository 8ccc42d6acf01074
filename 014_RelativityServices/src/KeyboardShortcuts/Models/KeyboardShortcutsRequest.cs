/*
 * Carries three optional flags that select which kinds of shortcut to include, and each flag may
 * be left null.
 */
namespace Relativity.Services.KeyboardShortcuts.Models
{
	public class KeyboardShortcutsRequest
	{
		public bool? IncludeSystemShortcuts { get; set; }

		public bool? IncludeChoiceShortcuts { get; set; }

		public bool? IncludeFieldShortcuts { get; set; }
	}
}
