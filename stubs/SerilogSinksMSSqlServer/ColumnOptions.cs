// Stand-in for the SQL Server sink package's ColumnOptions (see MSSqlServerSink.cs): only the
// identity column's name, which part 023 sets.
namespace Serilog.Sinks.MSSqlServer
{
	public class ColumnOptions
	{
		public IdColumnOptions Id { get; } = new IdColumnOptions();

		public class IdColumnOptions
		{
			public string ColumnName { get; set; } = "Id";
		}
	}
}
