' An immutable pair of a string and a LikeOperatorType, used by the Like builders. Both are set
' once in the constructor and exposed read-only, with DataMember on the fields so serialization
' keeps them.
Namespace Query
'Represents a character data value
<Serializable(), System.Runtime.Serialization.DataContract()> _
Public Class TextLikeOperand

    <System.Runtime.Serialization.DataMember()> _
    Private _likeType As LikeOperatorType
    <System.Runtime.Serialization.DataMember()> _
    Private _value As String
    Public ReadOnly Property LikeType() As LikeOperatorType
        Get
            Return _likeType
        End Get
    End Property
    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property
    ''' <summary>
    ''' No check is made on value, so Nothing is stored as given.
    ''' </summary>
    Public Sub New(ByVal value As String, ByVal likeType As LikeOperatorType)
        _value = value
        _likeType = likeType
    End Sub
End Class
End Namespace
