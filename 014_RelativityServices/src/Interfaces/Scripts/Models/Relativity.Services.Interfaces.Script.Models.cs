/*
 * Enumerations for script display modes, parameter kinds, the states of run, action and report
 * jobs, action return kinds, export file formats and result column data types.
 */
namespace Relativity.Services.Interfaces.Scripts.Models
{
	public enum ScriptDisplayType
	{
		Table = 0,
		Report = 1
	}

	public enum ScriptParameterType
	{
		Date,
		DateTime,
		Number,
		Text,
		User,
		Timezone,
		Field,
		SavedSearch,
		SearchProvider,
		Sql,
		Object
	}

	/// <summary>
	/// Members without explicit values count up from 0 in declaration order, so Completed is 2;
	/// reordering them changes their integer values.
	/// </summary>
	public enum RunJobStatus
	{
		Queued,
		InProgress,
		Completed,
		CompletedWithErrors,
		FailedToComplete,
		AgentHasNotCheckedIn
	}

	public enum ActionJobStatus
	{
		Queued,
		InProgress,
		Completed,
		Errored
	}

	public enum ReportJobStatus
	{
		Queued,
		InProgress,
		Completed,
		Errored
	}

	public enum ActionReturnType
	{
		Status,
		Table
	}

	public enum ExportFileType
	{
		HTML,
		CSV,
		PDF,
		XLS,
		XLSX,
		RTF,
		PNG
	}

	public enum ActionColumnDataType
	{
		Boolean,
		Text,
		Number,
		DateTime
	}
}
