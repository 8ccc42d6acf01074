Namespace Notification
    ''' <summary>
    ''' Instance-based front for the shared Email.Instance, so callers can depend on IEmailService.
    ''' Every member passes its arguments through unchanged.
    ''' </summary>
    Public Class EmailService
        Implements IEmailService
        ''' <summary>
        ''' The service counts as running when Email.Instance reports the connection settings as
        ''' valid.
        ''' </summary>
        Public Function IsServiceRunning() As Boolean Implements IEmailService.IsServiceRunning
            Return Notification.Email.Instance.VerifyConnectionSettings()
        End Function
        Public Sub SendNotification(ByVal from As String, ByVal [to] As String, ByVal subject As String, ByVal messageText As String) Implements IEmailService.SendNotification
            Notification.Email.Instance.SendNotification(from, [to], subject, messageText)
        End Sub
        Public Sub SendNotification(ByVal [from] As String, ByVal [to] As String, ByVal subject As String, ByVal messageText As String, ByVal bodyFormat As Email.BodyFormat) Implements IEmailService.SendNotification
            kCura.Notification.Email.Instance.SendNotification([from], [to], subject, messageText, bodyFormat)
        End Sub
    End Class

    ''' <summary>
    ''' Plain holder for one message's addresses, subject, body and body format, with no validation.
    ''' </summary>
    Public Class EmailOption
        Public EmailTo As String
        Public EmailFrom As String
        Public Subject As String
        Public Body As String
        Public EmailType As Email.BodyFormat
    End Class
End Namespace
