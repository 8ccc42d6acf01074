' Describes one query over an artifact type as plain data: columns, conditions, sort order, joins,
' common table expressions, paging values, a destination and Options. Conditions can hold nested
' Query objects. GetAllQueries flattens the tree into one list through GetQueryObjects, and
' CoalesceOptions, RemoveAllQueryOptions and ContainsSearch each work over that list. Clone copies
' the whole tree through binary serialization.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Query
	<Serializable>
	<DataContract>
	Public Class Query
		Public Enum QueryType
			Count
			Distinct
			IdList
			Subquery
			Full
		End Enum

		#Region "Members"

		<DataMember>
		Private _artifactType As ArtifactType
		<DataMember>
		Private _columns As List(Of ViewFieldInfo)
		<DataMember>
		Private _search As Search
		<DataMember>
		Private _conditions As List(Of Condition)
		<DataMember>
		Private _sort As List(Of Sort)
		<DataMember>
		Private _options As Options
		<DataMember>
		Private _top As Integer
		<DataMember>
		Private _start As Integer
		<DataMember>
		Private _type As QueryType
		<DataMember>
		Private _intoDestination As Destination
		<DataMember>
		Private _useDistinctInSelectClause As Boolean = False
		<DataMember>
		Private _joins As List(Of Join)
		<DataMember>
		Private _comments As Comments
		<DataMember>
		Private _commonTableExpressions As List(Of CommonTableExpression)

		#End Region

		#Region "Properties"

		Public ReadOnly Property ArtifactType As ArtifactType
			Get
				Return _artifactType
			End Get
		End Property

		Public ReadOnly Property Conditions() As List(Of Condition)
			Get
				Return _conditions
			End Get
		End Property

		Public ReadOnly Property Columns() As List(Of ViewFieldInfo)
			Get
				Return _columns
			End Get
		End Property

		Public ReadOnly Property Sort() As List(Of Sort)
			Get
				Return _sort
			End Get
		End Property

		Public ReadOnly Property Type As QueryType
			Get
				Return _type
			End Get
		End Property

		Public ReadOnly Property IncludeRankColumn As Boolean
			Get
				' True when there is no destination; otherwise the destination's own
				' IncludeRankColumn setting is returned.
				Return Me.IntoDestination Is Nothing OrElse Me.IntoDestination.IncludeRankColumn
			End Get
		End Property

		Public Property Options As Options
			Get
				Return _options
			End Get
			Set(value As Options)
				_options = value
			End Set
		End Property

		Public Property IntoDestination As Destination
			Get
				Return _intoDestination
			End Get
			Set(value As Destination)
				_intoDestination = value
			End Set
		End Property

		Public Property Search As Search
			Get
				Return _search
			End Get
			Set(value As Search)
				_search = value
			End Set
		End Property

		Public ReadOnly Property Joins As List(Of Join)
			Get
				Return _joins
			End Get
		End Property

		Public Property Top() As Integer
			Get
				Return _top
			End Get
			Set(value As Integer)
				_top = value
			End Set
		End Property

		Public Property Start() As Integer
			Get
				Return _start
			End Get
			Set(value As Integer)
				_start = value
			End Set
		End Property

		Public Property UseDistinctInSelectClause As Boolean
			Get
				Return _useDistinctInSelectClause
			End Get
			Set(value As Boolean)
				_useDistinctInSelectClause = value
			End Set
		End Property

		Public Property Comments() As Comments
			Get
				Return _comments
			End Get
			Set(value As Comments)
				_comments = value
			End Set
		End Property

		Public ReadOnly Property CommonTableExpressions As List(Of CommonTableExpression)
			Get
				Return _commonTableExpressions
			End Get
		End Property

		#End Region

		''' <summary>
		''' Leaves every field at its default, so all lists are Nothing; GetAllQueries iterates
		''' Conditions and needs that list set first.
		''' </summary>
		Protected Sub New()
		End Sub

		Public Sub New(ByVal baseTableName As String, ByVal type As QueryType)
			' Passes the table name through SqlNameHelper and wraps the result in an ArtifactType
			' whose id is -1.
			Me.New(New ArtifactType(-1, SqlNameHelper.GetSqlFriendlyName(baseTableName)), type)
		End Sub

		Public Sub New(artifactType As ArtifactType, ByVal type As QueryType)
			_artifactType = artifactType
			_type = type
			' Every list starts empty rather than Nothing, so callers can add to the read-only
			' list properties directly.
			_columns = New List(Of ViewFieldInfo)
			_conditions = New List(Of Condition)
			_sort = New List(Of Sort)
			_joins = New List(Of Join)
			_commonTableExpressions = New List(Of CommonTableExpression)
		End Sub

		''' <summary>
		''' Coalesce the query hints of the current query and the subqueries
		''' </summary>
		''' <returns>The Options object with the final query hints</returns>
		Public Function CoalesceOptions() As Options
			' Gathers this query and every subquery reached through conditions; queries without
			' Options are skipped.
			Dim allQueries As List(Of Query) = GetAllQueries()
			Dim allOptions As IEnumerable(Of Options) = allQueries.Where(Function(singleQuery) singleQuery.Options IsNot Nothing).Select(Function(singleQuery) singleQuery.Options)

			Dim coalescedOptions As Options = New Options()
			For Each eachOption As Options In allOptions
				' Hints are appended unmerged, so one name can appear several times;
				' Options.GetQueryHintString merges them per name later. For example, an outer
				' MAXDOP 8 and a subquery MAXDOP 4 give the list [8, 4], which merges to MAXDOP 4
				' because the smallest positive value wins.
				coalescedOptions.QueryHints.AddRange(eachOption.QueryHints)
			Next

			' WaitFor comes from this query alone; NoIDQueryTopClause and ParameterizeValues are
			' not copied and stay False.
			If Me.Options IsNot Nothing Then
				coalescedOptions.WaitFor = Me.Options.WaitFor
			End If

			Return coalescedOptions
		End Function

		Private Sub GetQueryObjects(ByVal conditionInput As Condition, ByVal queriesList As List(Of Query))
			' A Condition enumerates its items as Object; nested conditions are walked recursively
			' and Query items are treated as subqueries.
			For Each item As Object In conditionInput
				If TypeOf item Is Condition Then
					GetQueryObjects(DirectCast(item, Condition), queriesList)
				ElseIf TypeOf item Is Query Then
					Dim q As Query = DirectCast(item, Query)
					' Contains compares with Equals, so a subquery reached twice is listed once,
					' but its conditions are still walked again.
					If Not queriesList.Contains(q) Then
						queriesList.Add(q)
					End If
					For Each subCondition As Condition In q.Conditions
						GetQueryObjects(subCondition, queriesList)
					Next
				End If
			Next
		End Sub

		Protected Overridable Function GetAllQueries() As List(Of Query)
			Dim queriesList As New List(Of Query)
			' This query always comes first, followed by subqueries in depth-first order.
			queriesList.Add(Me)
			For Each eachCondition As Condition In Conditions
				GetQueryObjects(eachCondition, queriesList)
			Next
			Return queriesList
		End Function

		Public Sub RemoveAllQueryOptions()
			Dim allQueries As List(Of Query) = GetAllQueries()
			Dim allOptions As IEnumerable(Of Options) = allQueries.Where(Function(singleQuery) singleQuery.Options IsNot Nothing).Select(Function(singleQuery) singleQuery.Options)

			For Each eachOption As Options In allOptions
				' Clears each hint list in place, so an Options object shared with another query
				' loses its hints there too; WaitFor and the flags are left unchanged.
				eachOption.QueryHints.Clear()
			Next
		End Sub

		Public Sub AddFlatTableJoinParameters(ByVal thisParam As FlatTableJoinParameters)
			' Compares with Equals, so adding the same parameters twice leaves a single entry.
			If Not _joins.Contains(thisParam) Then
				_joins.Add(thisParam)
			End If
		End Sub

		Public Function Clone() As Query
			Dim clonedQuery As Query
			Using ms As New MemoryStream
				Dim formatter As New BinaryFormatter
				' Every object reachable from this query must be serializable, or Serialize
				' throws.
				formatter.Serialize(ms, Me)
				' Serialize leaves the stream at its end, so it is rewound before Deserialize
				' reads it.
				ms.Position = 0
				clonedQuery = DirectCast(formatter.Deserialize(ms), Query)
			End Using
			Return clonedQuery
		End Function

		Public Function ContainsSearch() As Boolean
			Dim allQueries As List(Of Query) = GetAllQueries()
			' Checks the whole tree, so a Search set only on a nested subquery still counts.
			Return allQueries.Any(Function(eachQuery) eachQuery.Search IsNot Nothing)
		End Function
	End Class
End Namespace
