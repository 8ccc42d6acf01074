Imports System.Net.Mail

Namespace Notification
Public Class SmtpClientWrapperFactory
    ''' <summary>
    ''' Overridable so tests can return a substitute. Each call makes a new client, which the caller
    ''' must dispose.
    ''' </summary>
    Public Overridable Function CreateSmtpClient(ByVal host As String, ByVal port As Integer) As SmtpClientWrapper

        Return New SmtpClientWrapper(host, port)
    End Function
End Class
End Namespace
