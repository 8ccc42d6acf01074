Imports System.Data.SqlClient

Namespace Config
	Public Class SqlServerDictionary
		Inherits Dictionary

		Private _dbLocation As String

		Public Sub New(ByVal sectionName As String, ByVal valuesCollection As Collection, ByVal dbLocation As String)
			MyBase.New(sectionName, valuesCollection)
			_dbLocation = dbLocation
		End Sub

		Protected Overrides Sub UpdateValues()
			Dim connectionInfo As kCura.Data.RowDataGateway.SqlConnectionInfo = kCura.Data.RowDataGateway.SqlConnectionInfoFactory.Instance.GetConnectionInfo()
			Dim connection As New SqlConnection(connectionInfo.FullConnectionString)
			' Rows for this machine are taken as they are; a row with an empty MachineName is a
			' shared default, used only when no row for this machine has the same Name and
			' Section, so machine-specific values win.
			Dim sql As String = "SET NOCOUNT ON SELECT [Name], [Value], [Section] FROM [Configuration] (NOLOCK) WHERE [Configuration].MachineName = @MachineName AND [Section] = @SectionName UNION SELECT [Name], [Value], [Section] FROM [Configuration] C (NOLOCK) WHERE MachineName = '' AND NOT EXISTS ( SELECT * FROM [Configuration] C1  (NOLOCK) WHERE C1.Name = C.Name AND C1.Section = C.Section AND C1.MachineName = @MachineName) AND [Section] = @SectionName"
			connection.Open()
			Try
				Dim command As SqlCommand = connection.CreateCommand()
				command.CommandText = sql
				command.Parameters.Add(New SqlParameter("@MachineName", CObj(_dbLocation)))
				command.Parameters.Add(New SqlParameter("@SectionName", CObj(_sectionName)))
				Using reader As SqlDataReader = command.ExecuteReader()
					While reader.Read()
						Dim section As String = CStr(reader("Section"))
						Dim key As String = CStr(reader("Name"))
						Dim value As String = CStr(reader("Value"))
						' The section's inner Hashtable is created on first use; a later row with
						' the same key overwrites the earlier value.
						If _valuesCollection.SectionHash(section) Is Nothing Then
							_valuesCollection.SectionHash(section) = New Hashtable()
						End If
						CType(_valuesCollection.SectionHash(section), Hashtable)(key) = value
					End While
				End Using
			Catch ex As Exception
				Throw
			Finally
				connection.Close()
			End Try
			' LastRefresh is stamped only after the reader and the connection close without an
			' error.
			_valuesCollection.LastRefresh = DateTime.Now
		End Sub
	End Class
End Namespace
