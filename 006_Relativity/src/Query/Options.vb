Imports System.Runtime.Serialization

Namespace Query

	''' <summary>
	'''   A wrapper for the options that can be appended to a query (WITH)
	''' </summary>
	<Serializable>
	<DataContract>
	Public Class Options
		#Region "Inner Classes"

		''' <summary>
		''' Base for a hint that can appear more than once across a query and its subqueries. Each
		''' subclass decides how two hints with the same name merge into one and what SQL text it
		''' emits.
		''' </summary>
		<Serializable>
		Public MustInherit Class QueryHintBase

			''' <summary>
			'''   The query hint name. For numeric hints, represents the key for the numeric VALUE.
			''' </summary>
			Protected Property QueryHintName As String

			''' <summary>
			'''   Gets the hint's name
			''' </summary>
			''' <returns>The hint name.</returns>
			Public Function Name() As String
				Return QueryHintName
			End Function

			''' <summary>
			'''   Compares the current option with an existing option
			''' </summary>
			''' <param name="otherHint">The option to be compared with the current option</param>
			''' <returns>The final hint value</returns>
			Public Function Coalesce(otherHint As QueryHintBase) As QueryHintBase
				' The current hint is passed as the main, higher precedence side; the argument is
				' the hint it is merged with.
				Return Coalesce(otherHint, Me)
			End Function

			''' <summary>
			'''   Coalesces the current queryhint with an existing one with the same name and based on the query hint's properties
			''' </summary>
			''' <param name="otherQueryHint">The already existing query hint</param>
			''' <param name="mainQueryHint">The highest precedence query hint</param>
			''' <returns>The query hint object resulted from the coalesce</returns>
			Protected MustOverride Function Coalesce(otherQueryHint As QueryHintBase, mainQueryHint As QueryHintBase) As QueryHintBase

			''' <summary>
			'''   Generates SQL string for the query hint
			''' </summary>
			''' <returns>The SQL string</returns>
			Protected MustOverride Function ToSqlString() As String

			''' <summary>
			'''   Generates SQL string for the query hint
			''' </summary>
			''' <returns>The SQL string</returns>
			Public Function GetSql() As String
				Return ToSqlString()
			End Function
		End Class

		''' <summary>
		'''   A boolean query hint
		''' </summary>
		<Serializable>
		Public Class BooleanQueryHint
			Inherits QueryHintBase

			Private _value As Boolean

			Public ReadOnly Property Value As Boolean
				Get
					Return _value
				End Get
			End Property

			Public Sub New(queryHintName As String, queryHintValue As Boolean)
				Me.QueryHintName = queryHintName
				_value = queryHintValue
			End Sub

			''' <summary>
			''' A False hint emits an empty string, which GetQueryHintString drops, so it never
			''' reaches the WITH clause. True emits the SQL name, e.g. HASH JOIN.
			''' </summary>
			Protected Overrides Function ToSqlString() As String
				If _value = False Then
					Return String.Empty
				End If

				Return Name()
			End Function

			Protected Overrides Function Coalesce(otherQueryHint As QueryHintBase, mainQueryHint As QueryHintBase) As QueryHintBase
				Dim mainHint As BooleanQueryHint = DirectCast(mainQueryHint, BooleanQueryHint)
				Dim otherHint As BooleanQueryHint = DirectCast(otherQueryHint, BooleanQueryHint)

				' False on either side wins, so one query turning a hint off turns it off for the
				' merged query. Past the two False checks both values are True and the main hint
				' is returned.
				If mainHint._value = False Then
					Return mainQueryHint
				End If

				If otherHint._value = False Then
					Return otherQueryHint
				End If

				If mainHint._value = True Then
					Return mainQueryHint
				End If

				Return otherQueryHint
			End Function
		End Class

		''' <summary>
		'''   A numeric query hint
		''' </summary>
		<Serializable>
		Public Class NumericQueryHint
			Inherits QueryHintBase

			Private _value As Integer

			Public ReadOnly Property Value As Integer
				Get
					Return _value
				End Get
			End Property

			Public Sub New(queryHintName As String, queryHintValue As Integer)
				Me.QueryHintName = queryHintName
				_value = queryHintValue
			End Sub

			''' <summary>
			''' The smallest positive value wins; zero or negative means unset. Examples: main 4,
			''' other 8 gives 4; main 8, other 4 gives 4; main 0, other 8 gives 8; both 0 gives
			''' main.
			''' </summary>
			Protected Overrides Function Coalesce(otherQueryHint As QueryHintBase, mainQueryHint As QueryHintBase) As QueryHintBase
				Dim mainHint As NumericQueryHint = DirectCast(mainQueryHint, NumericQueryHint)
				Dim otherHint As NumericQueryHint = DirectCast(otherQueryHint, NumericQueryHint)

				If mainHint._value <= otherHint._value AndAlso mainHint._value > 0 Then
					Return mainQueryHint
				End If

				If otherHint._value > 0 Then
					Return otherQueryHint
				End If

				Return mainQueryHint
			End Function

			Protected Overrides Function ToSqlString() As String
				' Zero or negative values emit nothing; a MAXDOP value of 4 emits MAXDOP 4.
				If _value <= 0 Then
					Return String.Empty
				End If
				Return String.Format("{0} {1}", QueryHintName, _value)
			End Function
		End Class

		#End Region

		''' <summary>
		'''   For internal Relativity use only!
		''' </summary>
		<DataMember>
		Private _queryHints As List(Of QueryHintBase)

		''' <summary>
		'''   For internal Relativity Use only!!!
		'''   Time in seconds after which the query should timeout
		''' </summary>
		Public Property WaitFor As Integer?

		''' <summary>
		'''   For internal Relativity Use only!!!
		'''   Specifies whether to get all artifact IDs when the query is used for retrieving #
		'''   of values for a field when creating a new field in Relativity.
		'''
		'''   When False, it will get top 10K IDs which is faster, but will show only top 10K values.
		'''   When True, it will get all IDs which is slower, but will show all distinct values.
		''' </summary>
		Public Property NoIDQueryTopClause As Boolean

		''' <summary>
		'''   For internal Relativity Use only!!!
		'''   If set to true, Primary SQL will parameterize values in predicates.
		''' </summary>
		Public Property ParameterizeValues As Boolean

		''' <summary>
		'''   The list of query hints to add to the query
		''' </summary>
		Public ReadOnly Property QueryHints As List(Of QueryHintBase)
			Get
				Return _queryHints
			End Get
		End Property

		Public Sub New()
			_queryHints = New List(Of QueryHintBase)
		End Sub

		#Region "Public Methods"

		''' <summary>
		'''   Concatenates all query hints
		''' </summary>
		''' <returns>Query hints text</returns>
		Public Function GetQueryHintString(configMaxDop As Integer) As IEnumerable(Of String)
			' Empty strings come from False boolean hints and non-positive numeric hints and are
			' dropped here.
			Return Coalesce(configMaxDop).Select(Function(eachHint) eachHint.GetSql()).Where(Function(sqlQueryHint) Not String.IsNullOrEmpty(sqlQueryHint))
		End Function

		''' <summary>
		''' Merges the hints of each name into at most one hint. Names are the SQL names, sorted, so
		''' output order is alphabetical by SQL name whatever the input order, and hints with any
		''' other name are left out.
		''' </summary>
		Private Function Coalesce(configMaxDop As Integer) As List(Of QueryHintBase)
			Dim allCoalescedQueryHints As List(Of QueryHintBase) = New List(Of QueryHintBase)()

			Dim allHintsKeys As List(Of String) = New List(Of String)()
			allHintsKeys.AddRange(SupportedNumericQueryHints.Values)
			allHintsKeys.AddRange(SupportedBooleanQueryHints.Values)
			allHintsKeys.Sort()
			For Each hintKey As String In allHintsKeys
				Dim allRequestedHints As IEnumerable(Of QueryHintBase) = _queryHints.Where(Function(eachHint) eachHint.Name() = hintKey).[Select](Function(eachHint) eachHint)

				If allRequestedHints.Count() > 0 Then
					' Seeding with the first hint merges it with itself first, which returns it
					' unchanged. Each later hint is the main side against the result so far.
					Dim coalescedQueryHint As QueryHintBase = allRequestedHints.Aggregate(allRequestedHints.First(), Function(current, nextHint) nextHint.Coalesce(current))
					' MAXDOP is further limited by the configured value and left out altogether if
					' the result is not positive.
					If coalescedQueryHint.Name() = "MAXDOP" Then
						Dim maxDopValue As Integer = GetMaxDop(configMaxDop, DirectCast(coalescedQueryHint, NumericQueryHint).Value)
						If maxDopValue > 0 Then
							allCoalescedQueryHints.Add(New NumericQueryHint("MAXDOP", maxDopValue))
						End If
					Else
						allCoalescedQueryHints.Add(coalescedQueryHint)
					End If
				End If
			Next

			Return allCoalescedQueryHints
		End Function

		Private Function GetMaxDop(configMaxDop As Integer, queryHintMaxDop As Integer) As Integer
			' A config value below 1 means no configured limit. Examples: config 8, hint 4 gives
			' 4; config 8, hint 16 gives 8; config 0, hint 0 gives 0, which drops MAXDOP.
			If configMaxDop < 1 Then
				Return Math.Max(queryHintMaxDop, 0)
			ElseIf queryHintMaxDop < 1 Then
				Return Math.Max(configMaxDop, 0)
			Else
				Return Math.Min(configMaxDop, queryHintMaxDop)
			End If
		End Function

		#End Region

		#Region "Parsers"

		''' <summary>
		'''   Parses the Options object from a query hint Options string
		''' </summary>
		''' <param name="queryHintString">The query hint string</param>
		''' <returns>An Options object</returns>
		Public Shared Function Parse(queryHintString As String) As Options
			' queryHintString must not be Nothing. Each parser scans the whole string separately,
			' so one space-separated string can carry SQL hints together with waitfor,
			' NoIDQueryTopClause and ParameterizeValues tokens.
			Dim parsedOptions As New Options()
			parsedOptions.QueryHints.AddRange(ParseQueryHints(queryHintString))
			parsedOptions.WaitFor = ParseWaitFor(queryHintString)
			parsedOptions.NoIDQueryTopClause = ParseNoIDQueryTopClause(queryHintString)
			parsedOptions.ParameterizeValues = ParseParameterizeValues(queryHintString)
			Return parsedOptions
		End Function

		''' <summary>
		'''   Parses the WaitFor value from a query hint string
		''' </summary>
		''' <param name="queryHintString">The query hint string</param>
		''' <returns>A WaitFor value</returns>
		Private Shared Function ParseWaitFor(queryHintString As String) As Integer?
			' Tokens are split on single spaces and must read waitfor:N with exactly one colon;
			' non-numeric values are skipped. The largest value wins, e.g. waitfor:30 waitfor:60
			' gives 60. No value, or a largest value of 0 or less, gives Nothing.
			Dim allWaitForHintParameters As IEnumerable(Of String) = queryHintString.ToLower().Split(" "c).Where(Function(eachHint) eachHint.StartsWith("waitfor")).[Select](Function(eachHint) eachHint)
			Dim allWaitForHintValues As New List(Of Integer)()
			Dim tmpValue As Integer = 0
			For Each waitForParameter As String In allWaitForHintParameters
				Dim splitParam As String() = waitForParameter.Split(":"c)

				If splitParam.Count() = 2 AndAlso Integer.TryParse(splitParam(1), tmpValue) Then
					allWaitForHintValues.Add(tmpValue)
				End If
			Next

			Dim maxWaitForValue As Integer = allWaitForHintValues.DefaultIfEmpty(0).Max()
			If maxWaitForValue > 0 Then
				Return maxWaitForValue
			End If

			Return Nothing
		End Function

		''' <summary>
		'''   Parses whether strict parameterization of values is needed for the query
		''' </summary>
		''' <param name="queryHintString">The query hint string</param>
		''' <returns>Boolean value</returns>
		Private Shared Function ParseParameterizeValues(queryHintString As String) As Boolean
			Return ParseAnyTrueHint(queryHintString, "ParameterizeValues")
		End Function

		''' <summary>
		'''   Parses no ID query top clause.
		''' </summary>
		''' <param name="queryHintString">The query hint string</param>
		''' <returns>TrueValue</returns>
		Private Shared Function ParseNoIDQueryTopClause(queryHintString As String) As Boolean
			Return ParseAnyTrueHint(queryHintString, "NoIDQueryTopClause")
		End Function

		''' <summary>
		'''   Parses any boolean type hint. Used only for the hints that are not parsed from D.H.QueryHint
		''' </summary>
		''' <param name="queryHintString">The query hint string.</param>
		''' <param name="hintName">The name of the hint.</param>
		''' <returns>True or false value</returns>
		Private Shared Function ParseAnyTrueHint(queryHintString As String, hintName As String) As Boolean
			' Names match case-insensitively and by prefix. Any one token with a True value turns
			' the option on. Values go through CBool, which accepts True, False and numbers; other
			' text throws InvalidCastException, which is not caught here and fails Parse.
			Dim allHintParameters As IEnumerable(Of String()) = queryHintString.Split(" "c).Where(Function(x) x.StartsWith(hintName, StringComparison.OrdinalIgnoreCase)).[Select](Function(rawParam) rawParam.Split(":"c)).Where(Function(splitParam) splitParam.Count() = 2)
			Return allHintParameters.Any(Function(splitParam) CBool(splitParam(1)))
		End Function

		''' <summary>
		'''   Parses the query hint string into query hints
		''' </summary>
		''' <param name="queryHintString">The query hint string</param>
		''' <returns>A list of query hints</returns>
		Private Shared Function ParseQueryHints(queryHintString As String) As List(Of QueryHintBase)
			Dim outputQueryHints As New List(Of QueryHintBase)()

			' Lowercased so names match the lowercase dictionary keys. Tokens without a colon are
			' skipped, and only the text before the first colon and up to the second is used.
			' Unknown names, including waitfor and the two flags, give Nothing and are skipped.
			For Each queryHintParameter As String In queryHintString.ToLower().Split(" "c)
				Try
					If Not String.IsNullOrEmpty(queryHintParameter) AndAlso queryHintParameter.Contains(":") Then
						Dim splitQueryHintParameter As String() = queryHintParameter.Split(":"c)
						Dim queryHint As QueryHintBase = GetQueryHint(splitQueryHintParameter(0), splitQueryHintParameter(1))
						If Not queryHint Is Nothing Then
							outputQueryHints.Add(queryHint)
						End If
					End If
				Catch exc As Exception
					' exception occurs if hint name value (e.g. NULL) cannot be converted 
					' to hint value type (e.g. Int32). The query hint will be ignored.
				End Try
			Next

			Return outputQueryHints
		End Function

		''' <summary>
		'''   Returns query hint object from a name-value pair
		''' </summary>
		''' <param name="hintName">The name of the query hint</param>
		''' <param name="hintValue">The value of the query hint</param>
		''' <returns>The query hint object</returns>
		Private Shared Function GetQueryHint(hintName As String, hintValue As String) As QueryHintBase
			If SupportedBooleanQueryHints.ContainsKey(hintName) Then
				' The stored name is the SQL name, not the lowercase key, so Coalesce can group
				' hints by it.
				Return New BooleanQueryHint(SupportedBooleanQueryHints(hintName), CBool(hintValue))
			End If

			' Values above the per-hint maximum are capped, e.g. maxdop:2000 becomes MAXDOP 1024.
			' Negative values pass through and later emit nothing. A value outside Integer range
			' throws and ParseQueryHints ignores the token.
			If SupportedNumericQueryHints.ContainsKey(hintName) Then
				' set the hint value to a maximum of ... (NumericQueryHintMaxValues) 
				Return New NumericQueryHint(SupportedNumericQueryHints(hintName), Math.Min(CInt(hintValue), NumericQueryHintMaxValues(hintName)))
			End If

			' query hint is not supported
			Return Nothing
		End Function

		#End Region

		#Region "Special Hint Definitions"

		''' <summary>
		'''   Returns the query hints that have a numeric parameter.
		''' </summary>
		Private Shared ReadOnly Property SupportedNumericQueryHints As Dictionary(Of String, String)
			Get
				' A new dictionary is built on every access. Keys are the lowercase names read
				' from hint text; values are the SQL names emitted and used as hint names.
				Return New Dictionary(Of String, String) From {
					{"fast", "FAST"},
					{"maxdop", "MAXDOP"},
					{"maxrecursion", "MAXRECURSION"}
				}
			End Get
		End Property

		''' <summary>
		'''   Returns the query hints that have no parameter.
		''' </summary>
		Private Shared ReadOnly Property SupportedBooleanQueryHints As Dictionary(Of String, String)
			Get
				Return New Dictionary(Of String, String) From {
					{"hashgroup", "HASH GROUP"},
					{"ordergroup", "ORDER GROUP"},
					{"concatunion", "CONCAT UNION"},
					{"hashunion", "HASH UNION"},
					{"mergeunion", "MERGE UNION"},
					{"hashjoin", "HASH JOIN"},
					{"loopjoin", "LOOP JOIN"},
					{"mergejoin", "MERGE JOIN"},
					{"expandviews", "EXPAND VIEWS"},
					{"forceorder", "FORCE ORDER"},
					{"ignorenonclusteredcolumnstoreindex", "IGNORE_NONCLUSTERED_COLUMNSTORE_INDEX"},
					{"keepplan", "KEEP PLAN"},
					{"keepfixedplan", "KEEPFIXED PLAN"},
					{"optimizeforunknown", "OPTIMIZE FOR UNKNOWN"},
					{"robustplan", "ROBUST PLAN"},
					{"recompile", "RECOMPILE"}
				}
			End Get
		End Property

		''' <summary>
		''' Every key of SupportedNumericQueryHints needs an entry here; a missing one throws
		''' KeyNotFoundException in GetQueryHint and that hint is silently ignored.
		''' </summary>
		Private Shared ReadOnly Property NumericQueryHintMaxValues As Dictionary(Of String, Integer)
			Get
				Return New Dictionary(Of String, Integer) From {
					{"fast", Int32.MaxValue},
					{"maxdop", 1024},
					{"maxrecursion", 32767}
				}
			End Get
		End Property

		#End Region

	End Class
End Namespace
