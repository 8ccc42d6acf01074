using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Represents configuration for Splunk log sink.
	/// </summary>
	[Serializable]
	public class SplunkSinkConfig : Sink
	{
		/// <summary>
		/// Create an instance of new <see cref="SplunkSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="collectorUrl">Splunk collector URL</param>
		/// <param name="hecToken">Splunk HEC token</param>
		public SplunkSinkConfig(string name, string collectorUrl, string hecToken) : base(name)
		{
			// Neither the URL nor the token is validated; either may be null or empty.
			this.CollectorUrl = collectorUrl;
			this.HecToken = hecToken;
		}

		/// <summary>
		/// Gets the Splunk collector URL
		/// </summary>
		public string CollectorUrl { get; private set; }

		/// <summary>
		/// Gets the Splunk HEC token
		/// </summary>
		public string HecToken { get; private set; }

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
			var config = obj as SplunkSinkConfig;
			
			if (config == null)
			{
				sinkConfigsAreEqual = false;
			}
			else 
			{
				// All three strings must match with case kept; a trailing slash or a difference in
				// case in the URL makes the sinks unequal.
				sinkConfigsAreEqual = string.Equals(this.Name, config.Name, StringComparison.InvariantCulture) && 
											string.Equals(this.CollectorUrl, config.CollectorUrl, StringComparison.InvariantCulture) && 
											string.Equals(this.HecToken, config.HecToken, StringComparison.InvariantCulture);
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
				// Fields are folded in the same order Equals checks them. Swapping the URL and
				// token values gives a different hash, because of the multiply by 397.
				hashCode = (hashCode * 397) ^ (this.CollectorUrl == null ? 0 : this.CollectorUrl.GetHashCode());
				hashCode = (hashCode * 397) ^ (this.HecToken == null ? 0 : this.HecToken.GetHashCode());
				return hashCode;
			}
		}
	}
}
