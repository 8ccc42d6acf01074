/*
 * Serializable abstract base whose name is set only by its constructor.
 */
using System;

namespace Relativity.Logging.Configuration
{
	[Serializable]
	public abstract class Sink
	{
		protected Sink(string name)
		{
			Name = name;
		}

		public string Name { get; private set; }
	}
}
