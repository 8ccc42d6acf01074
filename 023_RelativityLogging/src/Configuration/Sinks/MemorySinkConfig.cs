using System;

namespace Relativity.Logging.Configuration.Sinks
{
	/// <summary>
	/// Sink used for logging to memory.
	/// </summary>
	[Serializable]
	internal class MemorySinkConfig : Sink
	{
		/// <summary>
		/// Create an instance of new <see cref="MemorySinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		public MemorySinkConfig(string name) : base(name) { }

		/// <summary>
		/// Equality rests on the name alone; this class adds no other settings.
		/// </summary>
		public override bool Equals(object obj) {
			var result = false;
			var otherConfig = obj as MemorySinkConfig;
			if (otherConfig == null) {
				result = false;
			} else {
				result = string.Equals(this.Name, otherConfig.Name, StringComparison.InvariantCulture);
			}
			return result;
		}

		public override int GetHashCode()
		{
			// This hashes the same single field that Equals compares, and a null name gives 0.
			return this.Name == null ? 0 : this.Name.GetHashCode();
		}
	}
}
