' Contract that supplies SqlConnection objects along with the database and server they target.
Imports System.Data.SqlClient

Namespace Data.RowDataGateway
Public Interface ISqlConnectionProvider
	ReadOnly Property ChangeDatabase As Boolean
	ReadOnly Property DatabaseName As String
	ReadOnly Property ServerName As String
	''' <summary>
	''' The flag controls whether the returned connection carries an initial catalog.
	''' </summary>
	Function GetConnection(includeIntitialCatalog As Boolean) As SqlConnection
End Interface
End Namespace
