' Contract for the settings a notification sender needs: application and environment names, sender
' and recipient addresses, and SMTP connection details.
Namespace Notification
	Public Interface IConfig

		''' <summary>
		''' The only writable member, so callers can set the application name.
		''' </summary>
		Property ApplicationName As String
		ReadOnly Property EnvironmentName As String
		ReadOnly Property EmailFrom As String
		ReadOnly Property EmailTo As String
		ReadOnly Property AuthenticationEmailFrom As String
		ReadOnly Property SMTPServer As String
		ReadOnly Property SMTPPort As Integer
		ReadOnly Property SMTPSSLisRequired As Boolean
		ReadOnly Property SMTPUserName As String
		ReadOnly Property SMTPPassword As String

	End Interface
End Namespace
