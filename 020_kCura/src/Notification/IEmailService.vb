' Contract for sending notification emails and checking that the service is running.
Namespace Notification
	Public Interface IEmailService

		Function IsServiceRunning() As Boolean
		Sub SendNotification(ByVal from As String, ByVal [to] As String, ByVal subject As String, ByVal messageText As String)
		''' <summary>
		''' Adds an explicit Email.BodyFormat to the four-argument overload.
		''' </summary>
		Sub SendNotification(ByVal from As String, ByVal [to] As String, ByVal subject As String, ByVal messageText As String, ByVal bodyFormat As Email.BodyFormat)
	End Interface
End Namespace
