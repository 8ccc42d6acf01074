using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Represents configuration for Tcp log sink
	/// </summary>
	[Serializable]
	public class TcpSinkConfig : Sink
	{
		/// <summary>
		/// Create an instance of new <see cref="TcpSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="host">Tcp host</param>
		/// <param name="port">Tcp port</param>
		public TcpSinkConfig(string name, string host, int port) : base(name)
		{
			// Host and port are stored as given, with no validation of range or emptiness.
			this.Host = host;
			this.Port = port;
		}

		/// <summary>
		/// Gets the Tcp host
		/// </summary>
		public string Host { get; private set; }

		/// <summary>
		/// Gets the Tcp port
		/// </summary>
		public int Port { get; private set; }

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
			var config = obj as TcpSinkConfig;
			
			if (config == null)
			{
				sinkConfigsAreEqual = false;
			}
			else 
			{
				// The host is compared as text, so a name and the IP address it resolves to count
				// as different sinks.
				sinkConfigsAreEqual = string.Equals(this.Name, config.Name, StringComparison.InvariantCulture) && 
											string.Equals(this.Host, config.Host, StringComparison.InvariantCulture) && 
											this.Port == config.Port;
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
				hashCode = (hashCode * 397) ^ (this.Host == null ? 0 : this.Host.GetHashCode());
				// The port is XORed in as a plain int after the multiply. For example, with a hash
				// so far of 0 and port 514, the result is 514.
				hashCode = (hashCode * 397) ^ (this.Port);
				return hashCode;
			}
		}
	}
}
