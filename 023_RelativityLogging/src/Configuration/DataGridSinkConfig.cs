using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Represents configuration for DataGrid log sink
	/// </summary>
	[Serializable]
	public class DataGridSinkConfig : Sink
	{
		/// <summary>
		/// Create an instance of new <see cref="DataGridSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="dataGridEndPoint">Endpoint of the DataGrid that will be used for log sinking</param>
		public DataGridSinkConfig(string name, Uri dataGridEndPoint) : base(name)
		{
			// A null endpoint is rejected here, so DataGridEndPoint is never null on an instance
			// built through this constructor.
			if (dataGridEndPoint == null)
			{
				// The parameter name comes from ConfigConstants, so the message names the
				// configuration key rather than the C# parameter.
				throw new ArgumentNullException(ConfigConstants.DATA_GRID_END_POINT);
			}

			this.DataGridEndPoint = dataGridEndPoint;
		}

		/// <summary>
		/// Gets the DataGrid endpoint that will be used for log sinking
		/// </summary>
		public Uri DataGridEndPoint { get; private set; }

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
			var config = obj as DataGridSinkConfig;
			
			if (config == null)
			{
				sinkConfigsAreEqual = false;
			}
			else 
			{
				// Uri overloads ==, so two endpoints parsed from the same text compare equal by
				// value, not by reference.
				sinkConfigsAreEqual = string.Equals(this.Name, config.Name, StringComparison.InvariantCulture) && 
											this.DataGridEndPoint == config.DataGridEndPoint;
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
				// Each field is folded in with (hash * 397) ^ next; unchecked lets the multiply
				// wrap around instead of throwing on overflow.
				hashCode = (hashCode * 397) ^ (this.DataGridEndPoint != null ? this.DataGridEndPoint.GetHashCode() : 0);
				return hashCode;
			}
		}
	}
}
