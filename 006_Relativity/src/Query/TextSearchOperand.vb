' Holds search text and the fields to search. The single-field constructor wraps its field in a
' one-element array. The array constructor stores the caller's array reference directly.
Namespace Query
'Represents a search operation into the SQL stack
<Serializable(), System.Runtime.Serialization.DataContract()> _
 Public Class TextSearchOperand
    <System.Runtime.Serialization.DataMember()> _
    Private _fields() As ViewFieldInfo
    <System.Runtime.Serialization.DataMember()> _
    Private _value As String
    Public ReadOnly Property Fields() As ViewFieldInfo()
        Get
            Return _fields
        End Get
    End Property
    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property
    Public Sub New(ByVal value As String, ByVal field As ViewFieldInfo)
        ' Delegates so that Fields is an array whichever constructor is used.
        Me.New(value, New ViewFieldInfo() {field})
    End Sub
    Public Sub New(ByVal value As String, ByVal fields() As ViewFieldInfo)
        _value = value
        _fields = fields
    End Sub
End Class
End Namespace
