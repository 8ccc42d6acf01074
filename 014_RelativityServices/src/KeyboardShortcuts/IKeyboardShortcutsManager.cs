/*
 * Declares a public Kepler web service contract that returns a workspace's keyboard shortcut
 * information, either from the workspace ID alone or together with request options.
 */
namespace Relativity.Services.KeyboardShortcuts
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler;
	using Relativity.Kepler.Services;

	using Relativity.Services.KeyboardShortcuts.Models;

	[ServiceAudience(Audience.Public)]
	[WebService("Keyboard Shortcuts Manager")]
	public interface IKeyboardShortcutsManager : IDisposable
	{
		Task<List<KeyboardShortcutInformation>> GetKeyboardShortcuts(int workspaceID);

		/// <summary>
		/// Same lookup as the one-argument overload, plus caller-supplied request options.
		/// </summary>
		Task<List<KeyboardShortcutInformation>> GetKeyboardShortcuts(int workspaceID, KeyboardShortcutsRequest requestOptions);
	}
}
