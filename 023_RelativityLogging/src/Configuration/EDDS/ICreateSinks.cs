namespace Relativity.Logging.Configuration.EDDS
{
	/// <summary>
	/// Builds a sink configuration from a row of the database's Sink table.
	/// </summary>
	public interface ICreateSinks
	{
		Sink GetSinkFromData(SinkType type, string name, string data);
	}
}
