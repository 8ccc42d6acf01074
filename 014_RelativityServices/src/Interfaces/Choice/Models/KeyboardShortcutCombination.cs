namespace Relativity.Services.Interfaces.Choice.Models
{
	using Relativity.Services.KeyboardShortcuts.Models;

	/// <summary>
	/// The keys of a choice's keyboard shortcut: the modifier keys and the key code.
	/// </summary>
	public class KeyboardShortcutCombination : KeyCombination
	{
		public KeyboardShortcutCombination(bool shift, bool ctrl, bool alt, int key)
			: base(shift, ctrl, alt, key)
		{
		}
	}
}
