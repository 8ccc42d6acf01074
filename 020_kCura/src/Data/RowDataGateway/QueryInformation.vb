Imports System.Data.SqlClient
Imports System.Threading

Namespace Data.RowDataGateway
	''' <summary>
	''' Encapsulates all the necessary data for submitting a query to the DB
	''' Get should use the <see cref="QueryInformationFactory"></see> to get QueryInformation for SQL text
	''' </summary>
	Public Class QueryInformation
		Inherits List(Of IDataParameter)

		Public Property CancellationToken As CancellationToken = CancellationToken.None
		Public Property ExecuteAsStroedProcedure As Boolean = False
		Public Property Statement As String
		''' <summary>
		''' Until set by the caller: TimeOut is 10, the statement runs as text rather than a stored
		''' procedure, and there is no cancellation.
		''' </summary>
		Public Property TimeOut As Integer = 10
		Public Property RetryWithoutHashJoin As Boolean = True

		''' <summary>
		''' Builds a SqlParameter, though the list holds any IDataParameter added through the base
		''' Add.
		''' </summary>
		Public Overloads Sub Add(ByVal parameterName As String, ByVal dbType As SqlDbType, ByVal value As Object)
			Dim p As SqlParameter = New SqlParameter(parameterName, dbType)
			p.Value = value

			MyBase.Add(p)
		End Sub

		''' <summary>
		''' Friend, so only this assembly can turn on schema info.
		''' </summary>
		Friend Property IncludeSchemaInfo As Boolean = False
	End Class

End Namespace
