' Declares the contract shared by data views: indexed access to DataRowBase rows, search, sorting
' and condition filtering. It also covers unique-value lists with counts, grouping, and capability
' flags a host can check before using those features. Deriving from MarshalByRefObject lets
' instances be used by reference across application domains, and IEnumerable is met through the
' abstract GetEnumerator. A few members carry overridable defaults instead of being abstract.
Namespace Data
<Serializable()> _
Public MustInherit Class DataViewBase
    Inherits MarshalByRefObject
    Implements System.Collections.IEnumerable

    Public MustOverride ReadOnly Property Count() As Integer
    ''' <summary>
    ''' In DataView, Count and this indexer both follow the grouped list while grouping is on, so
    ''' the two must be changed together.
    ''' </summary>
    MustOverride Default ReadOnly Property Item(ByVal index As Integer) As DataRowBase
    Public MustOverride Function Find(ByVal searchCriteria As String, ByVal field As String) As Integer
    Public MustOverride Property RowFilterCondition() As kCura.Data.RowFilter.Condition

    Public MustOverride Property Sort() As String

    Public Const GROUPBY_PREFIX As Char = ChrW(20)
    ''' <summary>
    ''' The same þ character DataView uses to split expanded child entries and expanded-field lists.
    ''' </summary>
    Public Const GROUPBY_SUFFIX As Char = CType("þ", Char)

    Public MustOverride Function GetFieldDataType(ByVal fieldName As String) As String
    Public MustOverride Overloads Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Public MustOverride Function IndexByField(ByVal value As Object, ByVal fieldName As String) As Integer
    Public MustOverride Overloads Function FieldIntegerArray(ByVal columnName As String) As Integer()
    Public MustOverride Sub ClearUniqueValues()
    Public MustOverride Overloads Function GetUniqueValues(ByVal [property] As String) As System.Collections.ArrayList
    Public MustOverride Overloads Function GetUniqueValues(ByVal [property] As String, ByVal multiTextDelimiter As String) As System.Collections.ArrayList
    ''' <summary>
    ''' Settable so that unique-value scans can record counts through the same property callers
    ''' read.
    ''' </summary>
    Public MustOverride Overloads Property UniqueValuesCount(ByVal [property] As String, ByVal propertyValue As String) As Integer

#Region " Host-Friendly "
    Public MustOverride ReadOnly Property SupportsFiltering() As Boolean
    Public MustOverride ReadOnly Property SupportsSorting() As Boolean
    Public MustOverride ReadOnly Property SupportsUniqueValues() As Boolean
    Public MustOverride ReadOnly Property SupportsGroupBy() As Boolean
    Public MustOverride Property GroupByField() As kCura.Data.GroupByFieldInfo
    Public MustOverride Property GroupByExpandedFields() As String
    Public MustOverride Property UnderlyingGroupByDataSource() As System.Collections.ArrayList
#End Region

#Region " Host-Generated "
    Public MustOverride Sub ClearRows()
    ' GEN-S Public DoNotBind, MustDispose
    Public MustOverride Property TrimLongText() As Boolean
    ' GEN-E
    Public MustOverride ReadOnly Property LoadBuffer() As Integer
    Public Overridable Property SamplingTable As String
    ''' <summary>
    ''' The default is an empty table with no columns.
    ''' </summary>
    Public Overridable Function GetChoiceValues(ByVal [property] As String) As DataTable
        Return New DataTable
    End Function
    Public Overridable Function DowngradeFilter(ByVal [property] As String) As String

    End Function
#End Region

#Region " User Localization "
    Public MustOverride ReadOnly Property UseSqlDates() As Boolean
    Public MustOverride ReadOnly Property IsValid() As Boolean
    Public Overridable Function UniqueValuesCountExceedsMax([property] As String) As Boolean

    End Function

#End Region
End Class
End Namespace
