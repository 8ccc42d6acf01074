using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Services.Proxy.Async
{
	/// <summary>
	/// Each entry pairs a running task with the source that cancels it, looked up by its ticket.
	/// </summary>
	public class TicketTaskTable : ConcurrentDictionary<LRPTicket, System.Tuple<CancellationTokenSource,Task>>
	{
		/// <summary>
		/// Creates an instance of TicketTaskTable, a ConcurrentDictionary keyed by ticket.
		/// </summary>
		public TicketTaskTable()
		{
		}
	}
}
