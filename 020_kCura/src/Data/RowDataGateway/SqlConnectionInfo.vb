' Splits a connection string into its server, its database, the full string, and a server-only
' string with Initial Catalog removed, and keeps these as read-only values.
Namespace Data.RowDataGateway
	<Serializable()>
	Public Class SqlConnectionInfo
		Private Const _INITALCATALOG As String = "Initial Catalog"
		Private _Server As String
		Public ReadOnly Property Server As String
			Get
				Return _Server
			End Get
		End Property
		Private _Database As String
		Public ReadOnly Property Database As String
			Get
				Return _Database
			End Get
		End Property
		Private _FullConnectionString As String
		Public ReadOnly Property FullConnectionString As String
			Get
				Return _FullConnectionString
			End Get
		End Property
		Private _ServerOnlyConnectionString As String
		Public ReadOnly Property ServerOnlyConnectionString As String
			Get
				Return _ServerOnlyConnectionString
			End Get
		End Property

		''' <summary>
		''' Mutates the caller's builder by removing Initial Catalog, so the full string is captured
		''' before the removal. Example: "Data Source=S;Initial Catalog=D" gives Database "D" and
		''' ServerOnlyConnectionString "Data Source=S". With no catalog, Database is empty and both
		''' strings are the same.
		''' </summary>
		Public Sub New(connectionBuilder As SqlClient.SqlConnectionStringBuilder)
			If connectionBuilder Is Nothing Then
				Throw New ArgumentNullException("connectionBuilder")
			End If
			_Server = connectionBuilder.DataSource
			_FullConnectionString = connectionBuilder.ToString
			If Not (String.IsNullOrEmpty(connectionBuilder.InitialCatalog)) Then
				_Database = connectionBuilder.InitialCatalog
				connectionBuilder.Remove(_INITALCATALOG)
			Else
				_Database = String.Empty
			End If
			_ServerOnlyConnectionString = connectionBuilder.ToString
		End Sub
	End Class
End Namespace
