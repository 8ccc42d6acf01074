namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// A byte count shown in binary units (1 KB = 1024 bytes). The served ByteSize package names
	/// these members otherwise since its version 2, so the transfer core keeps its own.
	/// </summary>
	public struct ByteSize
	{
		private static readonly string[] Symbols = { "B", "KB", "MB", "GB", "TB", "PB" };

		public ByteSize(double bytes)
		{
			this.Bytes = bytes;
		}

		public double Bytes { get; }

		/// <summary>
		/// Gets the symbol of the largest unit in which the size is at least one.
		/// </summary>
		public string LargestWholeNumberSymbol => Symbols[this.LargestUnit()];

		/// <summary>
		/// Gets the size in the largest unit in which it is at least one.
		/// </summary>
		public double LargestWholeNumberValue => this.Bytes / Math.Pow(1024, this.LargestUnit());

		public static ByteSize FromMegaBytes(double value)
		{
			return new ByteSize(value * 1024 * 1024);
		}

		private int LargestUnit()
		{
			int unit = 0;
			double value = Math.Abs(this.Bytes);
			while (value >= 1024 && unit < Symbols.Length - 1)
			{
				value /= 1024;
				unit++;
			}

			return unit;
		}
	}
}
