namespace Relativity.Transfer
{
	using System.Collections.Generic;

	/// <summary>
	/// Marks which of a log message's property values hold private data (paths, names) and are to be
	/// redacted by the log sink. Given as the last property value of a log call.
	/// </summary>
	public sealed class LogRedaction
	{
		private LogRedaction(IEnumerable<int> positions)
		{
			this.Positions = new List<int>(positions);
		}

		public IReadOnlyList<int> Positions { get; }

		public static LogRedaction OnPositions(params int[] positions)
		{
			return new LogRedaction(positions ?? new int[0]);
		}

		public override string ToString()
		{
			return "redacted: " + string.Join(",", this.Positions);
		}
	}
}
