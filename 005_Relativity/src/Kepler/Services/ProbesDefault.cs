/*
 * Default IProbes implementation. Both probes complete at once with true without reading the
 * token, and RetryAfter is one second. Every member is virtual so subclasses can override it.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Kepler.Services
{
	public class ProbesDefault : IProbes
	{
		public virtual Task<bool> IsLiveAsync(CancellationToken token)
		{
			return Task.FromResult(true);
		}

		public virtual Task<bool> IsReadyAsync(CancellationToken token)
		{
			return Task.FromResult(true);
		}

		public virtual TimeSpan RetryAfter => TimeSpan.FromSeconds(1);
	}
}
