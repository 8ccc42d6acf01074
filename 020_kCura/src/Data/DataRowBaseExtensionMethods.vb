' Guarded reads from a DataRowBase: the Contains check runs first, so an absent column yields
' Nothing instead of a failed lookup.
Namespace Data
Public Module DataRowBaseExtensionMethods
    Public Function ReadIfColumnExists(dataRowBase As DataRowBase, columnName As String) As Object
        Dim value As Object = Nothing
        ' A column that exists but holds a null cell comes back as DBNull.Value, not Nothing.
        If dataRowBase.Contains(columnName) Then value = dataRowBase.Item(columnName)
        Return value
    End Function

    ''' <summary>
    ''' A missing column or a null cell gives the default of T.
    ''' </summary>
    Public Function ReadAsTypeIfColumnExists(Of T)(dataRowBase As DataRowBase, columnName As String) As T
        Dim value As T = Nothing
        If dataRowBase.Contains(columnName) Then
            ' CType runs only on non-null cells, so a DBNull never reaches the conversion to T.
            If Not Convert.IsDBNull(dataRowBase.Item(columnName)) Then value = CType(dataRowBase.Item(columnName), T)
        End If
        Return value
    End Function
End Module
End Namespace
