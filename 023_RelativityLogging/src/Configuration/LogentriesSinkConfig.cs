using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Represents configuration for Logentries log sink
	/// </summary>
	[Serializable]
	public class LogentriesSinkConfig : Sink
	{
		/// <summary>
		/// Create an instance of new <see cref="LogentriesSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="logentriesToken">Logentries token to use</param>
		public LogentriesSinkConfig(string name, string logentriesToken) : base(name)
		{
			// The token is stored without any check, so it may be null or empty.
			this.LogentriesToken = logentriesToken;
		}

		/// <summary>
		/// Gets the Logentries token
		/// </summary>
		public string LogentriesToken { get; private set; }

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
			var config = obj as LogentriesSinkConfig;
			
			if (config == null)
			{
				sinkConfigsAreEqual = false;
			}
			else 
			{
				// string.Equals treats two null tokens as equal, so two sinks with the same name
				// and no token compare equal.
				sinkConfigsAreEqual = string.Equals(this.Name, config.Name, StringComparison.InvariantCulture) && 
											string.Equals(this.LogentriesToken, config.LogentriesToken, StringComparison.InvariantCulture);
			}

			return sinkConfigsAreEqual;
		}

		/// <summary>
		/// Serves as a hash function for a particular type. 
		/// </summary>
		/// <returns>A hash code for the current <see cref="T:System.Object" />.</returns>
		public override int GetHashCode()
		{
			unchecked
			{
				var hashCode = this.Name == null ? 0 : this.Name.GetHashCode();
				// A null token contributes 0, the same as for Name, so GetHashCode never throws on
				// missing values.
				hashCode = (hashCode * 397) ^ (this.LogentriesToken == null ? 0 : this.LogentriesToken.GetHashCode());
				return hashCode;
			}
		}
	}
}
