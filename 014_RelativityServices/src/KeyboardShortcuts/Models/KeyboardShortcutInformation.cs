/*
 * Holds one keyboard shortcut's data: its ID, type, optional artifact ID, action and key
 * combination.
 */
namespace Relativity.Services.KeyboardShortcuts.Models
{
	public class KeyboardShortcutInformation
	{
		public int KeyboardShortcutID { get; set; }

		public string Type { get; set; }

		public int? ArtifactID { get; set; }

		public string Action { get; set; }

		public KeyCombination KeyCombination { get; set; }
	}
}
