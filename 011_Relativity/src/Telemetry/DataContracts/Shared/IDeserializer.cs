namespace Relativity.Telemetry.DataContracts.Shared
{
	/// <summary>
	///     This interface is used to abstract the deserialization mechanism from
	///     the consumer of it.
	/// </summary>
	public interface IDeserializer
	{
		/// <summary>
		/// Turns a raw metric value into T. KCuraMetric calls it only for non-numeric, non-null
		/// values of the three billing buckets.
		/// </summary>
		T Deserialize<T>( object toDeserialize );
	}
}
