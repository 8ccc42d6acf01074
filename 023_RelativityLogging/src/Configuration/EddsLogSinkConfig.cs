using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Represents configuration for EddsLog log sink (internal Relativity log sink).
	/// </summary>
	[Serializable]
	public class EddsLogSinkConfig : Sink
	{
		/// <summary>
		/// Create an instance of new <see cref="EddsLogSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		public EddsLogSinkConfig(string name) : base(name) { }
		
		/// <summary>
		/// Determines whether the specified <see cref="T:System.Object" /> is equal to the current <see cref="T:System.Object" />.
		/// </summary>
		/// <param name="obj">The object to compare with the current object.</param>
		/// <returns>
		///   <c>true</c> if the specified <see cref="T:System.Object" /> is equal to the current <see cref="T:System.Object" />; otherwise, <c>false</c>.
		/// </returns>
		public override bool Equals(object obj) 
		{
			bool sinkConfigsAreEqual = true;
			// Only exact EddsLogSinkConfig instances or subclasses match; a sink of another type
			// with the same name is never equal.
			var config = obj as EddsLogSinkConfig;
			
			if (config == null)
			{
				sinkConfigsAreEqual = false;
			}
			else 
			{
				// The name is the only setting, so two EddsLog sinks with the same name are
				// interchangeable.
				sinkConfigsAreEqual = string.Equals(this.Name, config.Name, StringComparison.InvariantCulture);
			}

			return sinkConfigsAreEqual;
		}

		/// <summary>
		/// Serves as a hash function for a particular type. 
		/// </summary>
		/// <returns>A hash code for the current <see cref="T:System.Object" />.</returns>
		public override int GetHashCode()
		{
			// This uses the same single field as Equals, which keeps equal instances on equal hash
			// codes.
			return this.Name == null ? 0 : this.Name.GetHashCode();
		}
	}
}
