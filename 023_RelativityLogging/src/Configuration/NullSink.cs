using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Represents configuration for Null log sink.
	/// </summary>
	[Serializable]
	public class NullSink : Sink
	{
		/// <summary>
		/// Every NullSink carries this fixed name, because the constructor takes no name of its
		/// own.
		/// </summary>
		public const string SinkName = "Error";

		/// <summary>
		/// Create an instance of new <see cref="NullSink"/>
		/// </summary>
		public NullSink() : base(SinkName)
		{
		}
	}
}
