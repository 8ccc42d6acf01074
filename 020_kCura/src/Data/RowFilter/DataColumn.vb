Namespace Data.RowFilter
    ''' <summary>
    ''' Names a column in a filter. TransformDataColumn renders it as the column prefix followed by
    ''' Name.
    ''' </summary>
    <Serializable()>
    Public Class DataColumn
        Implements IComparable

        Private _name As String
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Comparison ignores case, so 'ID' and 'id' compare as 0. A non-DataColumn or Nothing
        ''' gives 1, and a Name that is Nothing throws.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If Not TypeOf obj Is DataColumn Then Return 1
            Return Name.ToLower.CompareTo((DirectCast(obj, DataColumn).Name.ToLower))
        End Function

    End Class
End Namespace
