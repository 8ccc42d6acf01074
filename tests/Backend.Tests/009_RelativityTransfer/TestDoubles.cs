/*
 * Keeps every message the transfer code logs, in memory, so tests can search the Messages list.
 */
namespace Backend.Tests.RelativityTransfer
{
	using System;
	using System.Collections.Generic;
	using Relativity.Transfer;

	/// <summary>A log keeping its formatted messages.</summary>
	internal sealed class ListLog : ITransferLog
	{
		public List<string> Messages { get; } = new List<string>();

		public bool IsEnabled { get; set; } = true;

		public void Dispose() { }

		/// <summary>
		/// Every level and overload records only the message template; exceptions and format values
		/// are dropped.
		/// </summary>
		public void LogVerbose(string m, params object[] v) => this.Add(m, v);
		public void LogVerbose(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogDebug(string m, params object[] v) => this.Add(m, v);
		public void LogDebug(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogInformation(string m, params object[] v) => this.Add(m, v);
		public void LogInformation(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogWarning(string m, params object[] v) => this.Add(m, v);
		public void LogWarning(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogError(string m, params object[] v) => this.Add(m, v);
		public void LogError(Exception e, string m, params object[] v) => this.Add(m, v);
		public void LogFatal(string m, params object[] v) => this.Add(m, v);
		public void LogFatal(Exception e, string m, params object[] v) => this.Add(m, v);

		private void Add(string message, object[] values)
		{
			// The lock keeps concurrent Add calls from corrupting the list.
			lock (this.Messages)
			{
				this.Messages.Add(message);
			}
		}
	}
}
