Namespace Data.RowFilter
    <Serializable()>
    Public Class NullValue
        Implements IComparable

        ''' <summary>
        ''' Holds no state, so every NullValue equals every other. Anything else returns 1.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf obj Is NullValue Then Return 0
            Return 1
        End Function
    End Class
End Namespace
