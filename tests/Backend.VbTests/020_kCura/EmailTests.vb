Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Namespace KCuraTests
	Public Class EmailTests

		' K9: a notification to two ";"-separated addresses goes out as one SMTP message each.
		<Fact>
		Public Sub NotificationReachesEachRecipient()
			' Port 0 lets the system pick a free port, which is read back from LocalEndpoint for
			' the settings.
			Dim listener As New TcpListener(IPAddress.Loopback, 0)
			listener.Start()
			Dim received As New List(Of String)
			' The server runs on a pool thread and expects exactly two sessions. received is
			' filled there and read only after Wait returns.
			Dim server = Threading.Tasks.Task.Run(Sub() ServeSmtp(listener, received, 2))
			Dim settings As New Hashtable From {{"SMTPServer", "127.0.0.1"}, {"SMTPPort", CStr(CType(listener.LocalEndpoint, IPEndPoint).Port)}, {"SMTPUserName", ""}}
			Dim mail As New kCura.Notification.Email(New kCura.Notification.Config(settings), New kCura.Notification.SmtpClientWrapperFactory())
			' Two addresses joined by "; " must produce two separate SMTP sessions.
			mail.SendNotification("from@example.test", "a@example.test; b@example.test", "Subject 020", "Body text")
			' Waiting at most 10 seconds turns a hang into a test failure.
			Assert.True(server.Wait(10000))
			listener.Stop()
			Assert.Equal(2, received.Count)
			Assert.Contains("To: a@example.test", received(0))
			Assert.Contains("Body text", received(1))
		End Sub

		' K9: an error notification tells the date it was given, not the time it is sent.
		<Fact>
		Public Sub ErrorNotificationTellsTheGivenDate()
			Dim listener As New TcpListener(IPAddress.Loopback, 0)
			listener.Start()
			Dim received As New List(Of String)
			Dim server = Threading.Tasks.Task.Run(Sub() ServeSmtp(listener, received, 1))
			Dim settings As New Hashtable From {{"SMTPServer", "127.0.0.1"}, {"SMTPPort", CStr(CType(listener.LocalEndpoint, IPEndPoint).Port)}, {"SMTPUserName", ""}, {"EmailFrom", "from@example.test"}, {"EnvironmentName", "test"}}
			Dim mail As New kCura.Notification.Email(New kCura.Notification.Config(settings), New kCura.Notification.SmtpClientWrapperFactory())
			' A fixed past date, so the body can be told apart from the send time.
			Dim failedAt As New Date(2020, 1, 2, 3, 4, 0)
			mail.SendErrorNotification("jsmith", failedAt, "boom", "a@example.test")
			Assert.True(server.Wait(10000))
			listener.Stop()
			' The expected text is formatted with the same culture's short date and time, joined
			' by ", ".
			Assert.Contains(failedAt.ToShortDateString & ", " & failedAt.ToShortTimeString, received(0))
		End Sub

		' Answers one SMTP session per message and keeps each message's DATA text.
		Private Shared Sub ServeSmtp(listener As TcpListener, received As List(Of String), sessions As Integer)
			' Each pass accepts one connection. If fewer messages are sent, AcceptTcpClient blocks
			' and the caller's Wait times out.
			For i As Integer = 1 To sessions
				Using client As TcpClient = listener.AcceptTcpClient(), reader As New StreamReader(client.GetStream()), writer As New StreamWriter(client.GetStream())
					' AutoFlush sends each reply before the next read, otherwise client and server
					' would wait on each other.
					writer.AutoFlush = True
					writer.Write("220 ready" & vbCrLf)
					Dim line As String = reader.ReadLine()
					' Every command other than DATA and QUIT is answered with 250; the loop ends
					' on QUIT or a closed stream.
					Do While line IsNot Nothing AndAlso Not line.StartsWith("QUIT")
						If line.StartsWith("DATA") Then
							writer.Write("354 go" & vbCrLf)
							Dim message As New Text.StringBuilder()
							line = reader.ReadLine()
							' Message lines are collected until the lone "." terminator, which is
							' not stored.
							Do While line <> "."
								message.AppendLine(line)
								line = reader.ReadLine()
							Loop
							received.Add(message.ToString())
						End If
						' After a DATA block, this 250 acknowledges the whole message.
						writer.Write("250 ok" & vbCrLf)
						line = reader.ReadLine()
					Loop
					writer.Write("221 bye" & vbCrLf)
				End Using
			Next
		End Sub

	End Class
End Namespace
