' A serializable reference to a table and an id column, used by the In builders as the source of
' matching ids. DataMember sits on the properties rather than the fields, so serialization goes
' through the accessors.
Namespace Query
<Serializable(), System.Runtime.Serialization.DataContract()> _
Public Class InClauseOperandSqlBacked


    Private _IdColumnName As String
    Private _TableName As String
    ''' <summary>
    ''' Defaults to True. The setter is protected, so only this class or a derived class can clear
    ''' the flag.
    ''' </summary>
    Private _isResourceTable As Boolean = True

    Public Sub New()


    End Sub

    <System.Runtime.Serialization.DataMember()> _
    Public Property IdColumnName() As String
        Get
            Return _IdColumnName
        End Get
        Set(value As String)
            _IdColumnName = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(value As String)
            _TableName = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
     Public Property IsResourceTable() As Boolean
        Get
            Return _isResourceTable
        End Get
        Protected Set(value As Boolean)
            _isResourceTable = value
        End Set
    End Property

End Class
End Namespace
