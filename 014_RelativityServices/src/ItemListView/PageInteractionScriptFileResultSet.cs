/*
 * Wraps a list of page interaction script files from the event handler contracts as one result.
 */
using System.Collections.Generic;
using Relativity.Services.DataContracts.DTOs.EventHandler;

namespace Relativity.Services.ItemListView
{
	public class PageInteractionScriptFileResultSet
	{
		public List<PageInteractionScriptFile> ScriptFiles { get; set; }
	}
}
