Imports System.Xml.Serialization

Namespace Data.RowFilter

    ''' <summary>
    ''' Ordered list of filter terms (nested conditions, columns, literals, nulls and operators).
    ''' SQLFilterGenerator renders them in the order they were added, so callers add them in reading
    ''' order, e.g. column, operator, literal.
    ''' </summary>
    <Serializable(), XmlInclude(GetType(DataColumn)), XmlInclude(GetType(LiteralValue)), XmlInclude(GetType([Operator])), XmlInclude(GetType(NullValue))>
    Public Class Condition
        Implements IEnumerable, IComparable
        Public Sub New()
            'Nothing
        End Sub

        Private _clusterName As String = String.Empty
        Public Property ClusterName() As String
            Get
                Return _clusterName
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as String.Empty, so CompareTo can call ToLower and the
                ' generator can test for a cluster name without a null check.
                If String.IsNullOrEmpty(value) Then value = String.Empty
                _clusterName = value
            End Set
        End Property

        ''' <summary>
        ''' Terms are kept as Object with no type check, and every Add overload appends to the end.
        ''' </summary>
        Private _termArray As New ArrayList
        Public ReadOnly Property Count() As Integer
            Get
                Return _termArray.Count
            End Get
        End Property

        Public Sub Add(ByVal condition As Condition)
            _termArray.Add(condition)
        End Sub

        Public Sub Add(ByVal dataColumn As DataColumn)
            _termArray.Add(dataColumn)
        End Sub

        Public Sub Add(ByVal LiteralValue As RowFilter.LiteralValue)
            _termArray.Add(LiteralValue)
        End Sub

        Public Sub Add(ByVal nullValue As RowFilter.NullValue)
            _termArray.Add(nullValue)
        End Sub

        Public Sub Add(ByVal [operator] As RowFilter.Operator)
            _termArray.Add([operator])
        End Sub

        ''' <summary>
        ''' Accepts any object. CompareTo later casts each term to IComparable, and the generator
        ''' skips any type it does not recognise by name.
        ''' </summary>
        Public Sub Add(ByVal o As Object)
            _termArray.Add(o)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return _termArray(index)
            End Get
        End Property

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return _termArray.GetEnumerator
        End Function

        Public Function EqualTo(ByVal other As Condition) As Boolean
            If other Is Nothing Then Return False
            Return CompareTo(other) = 0
        End Function

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' A condition is empty when it has no terms or holds only conditions that are
                ' themselves empty. For example, two nested empty conditions give True, while a
                ' single Operator gives False.
                If Me.Count = 0 Then Return True
                Dim empty As Boolean = True
                For Each o As Object In Me
                    If TypeOf o Is Condition Then
                        empty = empty And CType(o, Condition).IsEmpty
                    Else
                        empty = False
                    End If
                    If Not empty Then Return False
                Next
                Return empty
            End Get
        End Property

        ''' <summary>
        ''' This is not an ordering. A mismatch in type, count, cluster name (ignoring case) or the
        ''' term type at any position returns 1. Otherwise the result is the first nonzero term
        ''' comparison, or 0 when all terms match.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If obj Is Nothing Then Return 1
            If Not TypeOf obj Is Condition Then Return 1
            Dim other As Condition = DirectCast(obj, Condition)
            If other.Count <> Count Then Return 1
            If other.ClusterName.ToLower <> ClusterName.ToLower Then Return 1

            For i As Integer = 0 To Count - 1
                If Me.Item(i).GetType Is other.Item(i).GetType Then
                    ' Same-typed terms are compared through IComparable, so a term added through
                    ' Add(Object) that does not implement it throws InvalidCastException here.
                    Dim compareResult As Integer = DirectCast(Me.Item(i), IComparable).CompareTo(other.Item(i))
                    If compareResult <> 0 Then Return compareResult
                Else
                    Return 1
                End If
            Next

            Return 0
        End Function

        ''' <summary>
        ''' The XmlInclude attributes on the class let the serializer write the Object-typed terms
        ''' with their concrete types. The text is built in memory and then parsed into an
        ''' XDocument.
        ''' </summary>
        Public Function ToXml() As System.Xml.Linq.XDocument
            Dim serializer As New XmlSerializer(Me.GetType)
            Dim sb As New System.Text.StringBuilder
            serializer.Serialize(New System.IO.StringWriter(sb), Me)
            Return System.Xml.Linq.XDocument.Parse(sb.ToString)
        End Function
    End Class

End Namespace
