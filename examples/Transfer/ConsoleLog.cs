namespace TransferExample
{
	using System;
	using System.IO;
	using System.Text.RegularExpressions;
	using Relativity.Transfer;

	/// <summary>
	/// The commands' log: prints the report a job writes when it ends (without its job details) and the chosen
	/// levels' messages (their first line, the template's named holes filled with the values, with the exception's type and message).
	/// </summary>
	internal sealed class ConsoleLog : ITransferLog
	{
		private readonly bool report;
		private readonly bool warnings;
		private readonly bool errors;
		private readonly TextWriter writer;

		/// <param name="report">Prints the report a job writes when it ends.</param>
		/// <param name="warnings">Prints the warnings.</param>
		/// <param name="errors">Prints the errors and fatal errors.</param>
		/// <param name="writer">Where the messages go: the console's output when none is given.</param>
		public ConsoleLog(bool report, bool warnings, bool errors, TextWriter writer = null)
		{
			this.report = report;
			this.warnings = warnings;
			this.errors = errors;
			this.writer = writer;
		}

		public bool IsEnabled { get; set; } = true;
		public void Dispose() { }
		public void LogVerbose(string m, params object[] v) { }
		public void LogVerbose(Exception e, string m, params object[] v) { }
		public void LogDebug(string m, params object[] v) { }
		public void LogDebug(Exception e, string m, params object[] v) { }
		public void LogInformation(string m, params object[] v) => this.Print(Fill(m, v), null, false);
		public void LogInformation(Exception e, string m, params object[] v) => this.Print(Fill(m, v), e, false);
		public void LogWarning(string m, params object[] v) => this.Print(Fill(m, v), null, this.warnings);
		public void LogWarning(Exception e, string m, params object[] v) => this.Print(Fill(m, v), e, this.warnings);
		public void LogError(string m, params object[] v) => this.Print(Fill(m, v), null, this.errors);
		public void LogError(Exception e, string m, params object[] v) => this.Print(Fill(m, v), e, this.errors);
		public void LogFatal(string m, params object[] v) => this.Print(Fill(m, v), null, this.errors);
		public void LogFatal(Exception e, string m, params object[] v) => this.Print(Fill(m, v), e, this.errors);

		/// <summary>A message template's named holes filled with the values in order (numbered holes stay as they are).</summary>
		private static string Fill(string template, object[] values)
		{
			int next = 0;
			return Regex.Replace(template, @"\{([A-Za-z_]\w*)\}", hole => values != null && next < values.Length ? Convert.ToString(values[next++]) : hole.Value);
		}

		private void Print(string message, Exception e, bool shown)
		{
			TextWriter output = this.writer ?? Console.Out;
			if (message.StartsWith("Transfer Report", StringComparison.Ordinal))
			{
				if (this.report)
				{
					int end = message.IndexOf(" [Job", StringComparison.Ordinal);
					output.WriteLine(end > 0 ? message.Substring(0, end) : message);
				}
			}
			else if (shown)
			{
				output.WriteLine("log: " + message.Split('\n')[0].TrimEnd() + (e == null ? string.Empty : $" ({e.GetType().Name}: {e.Message})"));
			}
		}
	}
}
