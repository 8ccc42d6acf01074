' Gathers the fixed strings and numbers used by pivot code in one place. These cover label and
' button text, ViewState and Session keys, column names, user messages and display limits. The
' nested ProgressMessages class adds the stage messages. Everything is a compile-time Const, so
' changing a value requires recompiling the code that uses it.
Namespace Pivot
	Public Class Constants
		''' <summary>
		''' The leading and trailing spaces are part of these label values, and trimming them
		''' changes the spacing wherever they are joined to other text.
		''' </summary>
		Public Const GroupByLabelText As String = " Group By"
		Public Const DateTypeByLabelText As String = " by "
		Public Const PivotOnLabelText As String = " Pivot on "
		Public Const LabelCSSClass As String = "ListTemplateHeaderText"
		Public Const GoButtonText As String = "Go"
		''' <summary>
		''' RefreshButtonText and GoButtonText both read "Go", just as ClearButtonText and
		''' ClearPivotButtonText both read "Clear". They are separate constants, so editing one
		''' leaves the other unchanged.
		''' </summary>
		Public Const RefreshButtonText As String = "Go"
		Public Const ClearButtonText As String = "Clear"
    Public Const PivotButtonText As String = "Pivot"
		Public Const ClearPivotButtonText As String = "Clear"
		Public Const IntegerSortColumn As String = "IntegerSortColumn"
		Public Const CodeNameColumn As String = "CodeName"
		Public Const ColumnsLimitedToFirst As String = " Columns limited to first "
		Public Const RowsLimitedToFirst As String = " Rows limited to first "
		Public Const PivotDataAsOf As String = "Pivot data as of: "

		''' <summary>
		''' These key strings name values stored in ViewState across postbacks. Renaming one means
		''' state saved under the old name is no longer found, and each key must stay distinct.
		''' </summary>
		Public Const ViewStatePivotSortDirection As String = "PivotSortDirection"
		Public Const ViewStatePivotSortExpression As String = "PivotSortExpression"
		Public Const ViewStatePivotGroupByField As String = "PivotGroupByField"
		Public Const ViewStatePivotColumnField As String = "PivotColumnField"
		Public Const ViewStatePivotColumnDateGrouping As String = "PivotColumnDateGrouping"
		Public Const ViewStatePivotGroupByDateGrouping As String = "PivotGroupByDateGrouping"
		Public Const ViewStatePivotGridLastPageIndex As String = "PivotGridLastPageIndex"

		''' <summary>
		''' Session key, so its value lives beyond a single page's ViewState.
		''' </summary>
		Public Const SessionPivotTableColumnHeaders As String = "PivotTableColumnHeaders"

		Public Const ArtifactNameColumnSuffix As String = "_Code"
		Public Const PivotHasRelatedArtifactColumnProperty As String = "PivotHasRelatedArtifactColumn"
		''' <summary>
		''' Composite format for whole numbers with group separators. For example,
		''' String.Format("{0:N0}", 1234.6) gives "1,235" under an en-US culture.
		''' </summary>
		Public Const NumericColumnFormat As String = "{0:N0}"
		Public Const ChartTypeLabelText As String = " Chart Type "
		Public Const DisplayOptionsLabelText As String = " Display Options "
		Public Const AxisOptionsLabelText As String = " Orientation "
		Public Const cLIENT_SCRIPT_BLOCK_KEY_BASE As String = "PIVOTIO"
		Public Const NullReplacement As String = "(blank)"
		Public Const PivotDisplayFieldName As String = "KCURA_GROUPBYDISPLAY_10EFAE7FB4F74354B59A340F09DF7E4F"
		Public Const PivotTemporaryGroupByValueColumnToMove As String = "KCURA_TOMOVE_10EFAE7FB4F74354B59A340F09DF7E4F"
		Public Const TotalOnlyDisplay As String = "<Total Only>"
		''' <summary>
		''' TotalOnlyValue is paired by name with TotalOnlyDisplay. It and EmptyDropDownValue are
		''' different negative integers and must stay different from each other.
		''' </summary>
		Public Const TotalOnlyValue As Integer = -100
		Public Const EmptyDropDownValue As Integer = -1
		Public Const PivotPdvConditionKey As String = "Pivot"
		Public Const PivotStaleErrorMessage As String = "Pivot data is out of date.  Please run the pivot."
		Public Const PivotReturnedNoRecordsMessage As String = "Your pivot did not return any results."
		Public Const InvalidDataSource As String = "Pivot cannot be run on an invalid data set."
		''' <summary>
		''' ResultsAlias and GrandTotal hold the same text but are separate constants.
		''' </summary>
		Public Const ResultsAlias As String = "Grand Total"
		Public Const GrandTotal As String = "Grand Total"
		Public Const GrandTotalLimitDisplay As String = " (of displayed)"
		Public Const CompoundDateSortColumn As String = "DateNameSort"
		Public Const ComplexityMessage As String = "This chart contains too many unique values. Filter your results, or select different fields for your chart."
		''' <summary>
		''' .NET custom date format: abbreviated month name, a hyphen, then a two-digit year.
		''' </summary>
		Public Const YearMonthFormatString As String = "MMM-yy"
		Public Const ChartObjectsSelectedRowIndexName As String = "C22882CCD8CC4ED3A4818E91C03E8B17_RowIndex"
		Public Const ChartObjectsSelectedColumnIndexName As String = "C22882CCD8CC4ED3A4818E91C03E8B17_ColumnIndex"
		Public Const PivotGridData As String = "PivotGridData"
		Public Const ChartData As String = "ChartData"
		Public Const ChartObjectsSelectedStateKey As String = "CHARTOBJECTSSELECTED"
		Public Const GroupByFieldChanged As String = "The selected Group By field has changed so that it no longer allows Group By."
		Public Const PivotOnFieldChanged As String = "The selected Pivot On field has changed so that it no longer allows Pivot On."
		Public Const MustSelectGroupByField As String = "You must select a Group By field."
		Public Const MaxPivotableTextLength As Integer = 128
		Public Const QueryError As String = "The query has errored"


		''' <summary>
		''' Stage messages: validation has a begin and an end message, and execution has begin,
		''' in-progress and end messages.
		''' </summary>
		Public Class ProgressMessages
			Public Const Validation_Begin As String = "Pivot request validating"
			Public Const Validation_End As String = "Pivot request validation complete"
			Public Const Execution_Begin As String = "Prepare Pivot execution"
			Public Const Execution_InProgress As String = "Pivot execution in progress"
			Public Const Execution_End As String = "Pivot execution complete"
		End Class
	End Class
End Namespace
