' Holds a server, database, user name and password, with a shared factory that fills them from the
' current configuration. The factory takes the user name from Config.MasterDatabaseUserName and
' the password from the password pair of Config.ConnectionString, so any given server and database
' are paired with the master credentials. IsValid is marked obsolete as an error, so code that
' references it no longer compiles.
Imports System
Imports System.Data.SqlClient
Imports kCura.Config

Namespace Data.RowDataGateway
Public Class ConnectionData
	Private _server As String
	Private _username As String
	Private _password As String
	Private _database As String

	Public Property Server() As String
		Get
			Return _server
		End Get
		Set(value As String)
			_server = value
		End Set
	End Property

	Public Property Username() As String
		Get
			Return _username
		End Get
		Set(value As String)
			_username = value
		End Set
	End Property

	Public Property Password() As String
		Get
			Return _password
		End Get
		Set(value As String)
			_password = value
		End Set
	End Property

	Public Property Database() As String
		Get
			Return _database
		End Get
		Set(value As String)
			_database = value
		End Set
	End Property

	<Obsolete("IsValid is no longer supported.", True)>
	Public ReadOnly Property IsValid() As Boolean
		Get
			Try
				If _server <> String.Empty AndAlso _username <> String.Empty AndAlso _password <> String.Empty AndAlso _database <> String.Empty Then
					Dim s As String = "data source={0};initial catalog={1};persist security info=False;user id={2};password={3}; workstation id=localhost;packet size=4096"
					Dim connStr As String = String.Format(s, Server, Database, Username, Password)
					Dim conn As New SqlConnection(connStr)
					conn.Open()
					conn.Close()
				Else
					Return False
				End If
			Catch ex As Exception
				Return False
			End Try
			Return True
		End Get
	End Property

	Public Shared Function GetConnectionDataWithCurrentCredentials(ByVal server As String, ByVal database As String) As ConnectionData
		Dim returnValue As New ConnectionData
		returnValue.Server = server
		returnValue.Database = database
		' The user name comes back uppercased. A connection string without a user id throws here,
		' before the Try block is entered.
		returnValue.Username = Config.MasterDatabaseUserName
		Try
			Dim cs = Config.ConnectionString()
			Dim ar = cs.Split(";"c)
			For Each part In ar
				' Splits only at the first '=', so a password containing '=' is kept whole. The
				' key must equal 'password' after lowercasing, with no trimming; when several
				' pairs match the last wins, and with none Password stays Nothing.
				Dim names = part.Split(New Char() {"="c}, 2)
				If names(0).ToLower() = "password" Then
					' Note!!!  here we are taking this value at face value.  It can be anything.  
					returnValue.Password = names(1)
				End If
			Next
		Catch ex As Exception
			returnValue.Password = returnValue.Username.ToLower.Replace("dbo", "")
		End Try
		Return returnValue
	End Function

End Class
End Namespace
