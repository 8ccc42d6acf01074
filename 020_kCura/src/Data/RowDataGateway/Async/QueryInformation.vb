' Holds a SQL statement with its execution options and, as a list of DbParameter, the parameters
' to bind to it.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Threading

Namespace Data.RowDataGateway.Async
	Public Class QueryInformation
		Inherits List(Of DbParameter)

		Public Property CancellationToken As CancellationToken = CancellationToken.None

		Public Property ExecuteAsStroedProcedure As Boolean = False

		Public Property Statement As String

		Public Property TimeOut As Integer = 10

		Public Property RetryWithoutHashJoin As Boolean = True

		''' <summary>
		''' Wraps the name, SQL Server type and value in a SqlParameter, which the base list stores
		''' next to any DbParameter added directly.
		''' </summary>
		Public Overloads Sub Add(ByVal parameterName As String, ByVal dbType As SqlDbType, ByVal value As Object)
			Dim p As New SqlParameter(parameterName, dbType)
			p.Value = value
			MyBase.Add(p)
		End Sub

	End Class

End Namespace
