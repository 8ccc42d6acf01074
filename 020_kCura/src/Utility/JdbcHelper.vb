' Turns a SqlClient connection string into a jdbc:sqlserver URL. The one-argument overload passes
' no override to the two-argument version, which parses the string with
' SqlConnectionStringBuilder, picks the server, requires all four parts, and formats them into the
' template.
Imports System.Data.SqlClient
Namespace Utility
	Public Class JdbcHelper

		Public Shared Function ConvertFromSqlClientConnectionString(ByVal sqlServerConnectionString As String) As String
			Return ConvertFromSqlClientConnectionString(sqlServerConnectionString, Nothing)
		End Function

		Public Shared Function ConvertFromSqlClientConnectionString(ByVal sqlServerConnectionString As String, ByVal dataSourceOverride As String) As String

			If String.IsNullOrWhiteSpace(sqlServerConnectionString) Then
				Throw New ArgumentException("Sql server connection string cannot be null or whitespace.")
			End If

			Const baseConnectionString As String = "jdbc:sqlserver://{0};databaseName={1};user={2};password={3}"
			Dim builder = New SqlConnectionStringBuilder(sqlServerConnectionString)
			' Without an override, the SqlClient comma before the port becomes the JDBC colon, so
			' "db01,1433" becomes "db01:1433". A non-empty override is used exactly as given.
			Dim server = If(String.IsNullOrEmpty(dataSourceOverride), builder.DataSource.Replace(",", ":"), dataSourceOverride)


			If String.IsNullOrWhiteSpace(server) OrElse
			   String.IsNullOrWhiteSpace(builder.InitialCatalog) OrElse
			   String.IsNullOrWhiteSpace(builder.UserID) OrElse
			   String.IsNullOrWhiteSpace(builder.Password) Then
				Throw New ArgumentException("Sql server connections string must have a datasource, initial catalog, username, and password to produce a valid jdbc string.")
			End If

			Return String.Format(baseConnectionString, server, builder.InitialCatalog, builder.UserID, builder.Password)
		End Function

	End Class
End Namespace
