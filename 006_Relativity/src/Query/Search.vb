Imports System.Runtime.Serialization

Namespace Query
	''' <summary>
	''' Search ranking settings for a query. All values are fixed by the constructor except
	''' SortByRank and IsSourceForRankColumn.
	''' </summary>
	<Serializable>
	<DataContract>
	Public Class Search
		''' <summary>
		''' None is listed first, so it has value 0 and is what an unset _sortByRank field holds, as
		''' after the parameterless constructor.
		''' </summary>
		Public Enum SortByRankType
			None
			Ascending
			Descending
		End Enum

		#Region "Members"

		''' <summary>
		''' The DataMember attributes sit on the private fields, so serialization reads and writes
		''' them directly, including the ones behind read-only properties.
		''' </summary>
		<DataMember>
		Private _sortByRank As SortByRankType
		<DataMember>
		Private _searchRankMultiplier As Integer
		<DataMember>
		Private _tableName As String
		<DataMember>
		Private _minRank As Integer
		<DataMember>
		Private _forRankOnly As Boolean
		<DataMember>
		Private _searchProviderArtifactId As Integer
		<DataMember>
		Private _isSourceForRankColumn As Boolean

		#End Region

		#Region "Properties"

		''' <summary>
		''' The setter takes any SortByRankType value without checks and replaces the one passed to
		''' the constructor.
		''' </summary>
		Public Property SortByRank As SortByRankType
			Get
				Return _sortByRank
			End Get
			Set(value As SortByRankType)
				_sortByRank = value
			End Set
		End Property

		Public ReadOnly Property TableName As String
			Get
				Return _tableName
			End Get
		End Property

		Public ReadOnly Property SearchRankMultiplier As Integer
			Get
				Return _searchRankMultiplier
			End Get
		End Property

		Public ReadOnly Property MinRank As Integer
			Get
				Return _minRank
			End Get
		End Property

		Public ReadOnly Property ForRankOnly As Boolean
			Get
				Return _forRankOnly
			End Get
		End Property

		Public ReadOnly Property SearchProviderArtifactId As Integer
			Get
				Return _searchProviderArtifactId
			End Get
		End Property

		''' <summary>
		''' Like SortByRank, this can change after construction, and the setter stores the value
		''' without checks.
		''' </summary>
		Public Property IsSourceForRankColumn As Boolean
			Get
				Return _isSourceForRankColumn
			End Get
			Set(value As Boolean)
				_isSourceForRankColumn = value
			End Set
		End Property

		#End Region

		''' <summary>
		''' Stores each argument as given, with no checks, so a Nothing tableName or a negative
		''' minRank is kept. _isSourceForRankColumn is not a parameter, so it stays False until it
		''' is set through IsSourceForRankColumn.
		''' </summary>
		Public Sub New(tableName As String, sortByRank As SortByRankType, searchRankMultiplier As Integer, minRank As Integer, forRankOnly As Boolean, searchProviderArtifactId As Integer)
			_sortByRank = sortByRank
			_searchRankMultiplier = searchRankMultiplier
			_tableName = tableName
			_minRank = minRank
			_forRankOnly = forRankOnly
			_searchProviderArtifactId = searchProviderArtifactId
		End Sub

		''' <summary>
		''' Leaves every field at its default: TableName Nothing, SortByRank None, all numbers 0 and
		''' both flags False.
		''' </summary>
		Protected Sub New()
			MyBase.New()
		End Sub
	End Class
End Namespace
