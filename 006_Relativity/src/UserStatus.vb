' Records a user's session state: user, session token, web server, last change, and an optional
' message and workspace. The Key property copies the three identifying fields into a
' UserStatusKey, and both ToString methods render those fields as comma-separated text. Two
' statuses with the same user, token and server therefore print identically.
#If EnumOnly = "" Then
Public Class UserStatusKey

	Public Property UserID As Integer
	Public Property SessionToken As String
	Public Property WebServer As String
	Public Overrides Function ToString() As String
		' A null token or server becomes empty text, so UserID 7, token Nothing and server "WEB1"
		' give "7,,WEB1".
		Dim _sessionToken As String = ""
		If Me.SessionToken IsNot Nothing Then
			_sessionToken = Me.SessionToken
		End If
		Dim _webserver As String = ""
		If Me.WebServer IsNot Nothing Then
			_webserver = Me.WebServer
		End If
		Return String.Format("{0},{1},{2}", Me.UserID.ToString(), _sessionToken, _webserver)
	End Function
End Class

Public Class UserStatus

	Public Property UserID As Integer
	Public Property SessionToken As String
	Public Property WebServer As String
	Public Property LastModifiedOn As Date
	Public Property MessageSenderUserID As Integer?
	Public Property Message As String
	Public Property WorkspaceID As Integer?
	Public ReadOnly Property Key As UserStatusKey
		Get
			' A new key is built on each read and is never cached.
			Return New UserStatusKey() With {.UserID = Me.UserID, .SessionToken = Me.SessionToken, .WebServer = Me.WebServer}
		End Get

	End Property
	Public Overrides Function ToString() As String
		Return Key.ToString()
	End Function
End Class
#End If
