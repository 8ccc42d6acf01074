Namespace Notification
    ''' <summary>
    ''' Inside namespace Notification an unqualified Exception names this type. A Catch ex As
    ''' Exception written there catches only this type and its subclasses, not every
    ''' System.Exception.
    ''' </summary>
    <Serializable()>
    Public Class Exception
        Inherits System.Exception

        'Used to prepend exception messages
        Private Const MESSAGE_PREFIX As String = ""

        Public Sub New()
            MyBase.New(MESSAGE_PREFIX)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(MESSAGE_PREFIX & message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
            MyBase.New(MESSAGE_PREFIX & message, innerException)
        End Sub

        ''' <summary>
        ''' Deserialization constructor that lets this Serializable exception be rebuilt from
        ''' serialized data.
        ''' </summary>
        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class
End Namespace
