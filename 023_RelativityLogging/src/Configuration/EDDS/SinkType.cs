namespace Relativity.Logging.Configuration.EDDS
{
	/// <summary>
	/// The TypeID of a row of the database's Sink table; the names are the SinkType table's names
	/// that DatabaseWriter ensures.
	/// </summary>
	public enum SinkType
	{
		EDDSLogging = 1,
		DataGrid = 2,
		SQLServer = 3,
		FileSystem = 4,
		Logentries = 5,
		Tcp = 6,
		Splunk = 7
	}
}
