Imports System.Net.Mail
Namespace Notification
''' <summary>
''' Wraps SmtpClient behind overridable members so tests can substitute a fake.
''' SmtpClientWrapperFactory creates the real instances.
''' </summary>
Public Class SmtpClientWrapper
    Implements IDisposable
    Private _wrapped As SmtpClient

    ''' <summary>
    ''' Leaves _wrapped as Nothing, so the base members throw unless a subclass overrides them.
    ''' </summary>
    Protected Sub New() 'This constructor is only supposed to be used by mocking frameworks like Moq.
    End Sub
    Public Sub New(ByVal host As String, ByVal port As Integer)
        _wrapped = New SmtpClient(host, port)
        ' The International delivery format lets the client send non-ASCII addresses when the
        ' server supports SMTPUTF8.
        _wrapped.DeliveryFormat = SmtpDeliveryFormat.International
    End Sub

    Public Overridable Property EnableSsl As Boolean
        Get
            Return _wrapped.EnableSsl
        End Get
        Set(value As Boolean)
            _wrapped.EnableSsl = value
        End Set
    End Property

    Public Overridable Property Credentials As System.Net.ICredentialsByHost
        Get
            Return _wrapped.Credentials
        End Get
        Set(value As System.Net.ICredentialsByHost)
            _wrapped.Credentials = value
        End Set
    End Property

    Public Overridable Sub Send(mail As MailMessage)
        _wrapped.Send(mail)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' A second call does nothing. After disposal the other members throw
        ' NullReferenceException.
        If _wrapped IsNot Nothing Then
            _wrapped.Dispose()
            _wrapped = Nothing
        End If
    End Sub
End Class
End Namespace
