''' <summary>
''' Pairs a field identifier string with a list of DataGridFieldOffSetInfo entries. The one-argument
''' constructor chains to the two-argument one with a new empty list, so the list starts non-null
''' there. The two-argument constructor and the setter store whatever list reference is passed,
''' including Nothing, and share it with the caller.
''' </summary>
Public Class DataGridOffSetInfo
    Private _FieldIdentifier As String
    Private _DataGridOffsetFieldInfo As List(Of DataGridFieldOffSetInfo)
    Public Sub New(ByVal fieldIdentifier As String)
        Me.New(fieldIdentifier, New Generic.List(Of DataGridFieldOffSetInfo))
    End Sub

    Public Sub New(ByVal fieldIdentifer As String, ByVal dataGridFieldInfos As List(Of DataGridFieldOffSetInfo))
        FieldIdentifier = fieldIdentifer
        DataGridOffsetFieldInfo = dataGridFieldInfos
    End Sub


    Public Property FieldIdentifier As String
        Get
            Return _FieldIdentifier
        End Get
        Set(ByVal value As String)
            _FieldIdentifier = value
        End Set
    End Property

    Public Property DataGridOffsetFieldInfo As List(Of DataGridFieldOffSetInfo)
        Get
            Return _DataGridOffsetFieldInfo
        End Get
        Set(ByVal value As List(Of DataGridFieldOffSetInfo))
            _DataGridOffsetFieldInfo = value
        End Set
    End Property

End Class
