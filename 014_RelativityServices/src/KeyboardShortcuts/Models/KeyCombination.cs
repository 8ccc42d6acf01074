/*
 * Describes a keyboard shortcut as Shift, Ctrl and Alt flags plus an integer key code, all set by
 * the constructor and still writable afterwards.
 */
using System.Dynamic;

namespace Relativity.Services.KeyboardShortcuts.Models
{
    public class KeyCombination
    {
        public KeyCombination(bool shift, bool ctrl, bool alt, int key)
        {
            this.Shift = shift;
            this.Ctrl = ctrl;
            this.Alt = alt;
            this.Key = key;
        }

		public bool Shift { get; set; }

		public bool Ctrl { get; set; }

		public bool Alt { get; set; }

		public int Key { get; set; }
	}
}
