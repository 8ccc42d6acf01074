Imports System.Text

Namespace Data.RowDataGateway
	''' <summary>
	''' A statement or stored procedure failed; the message carries its text and parameters.
	''' </summary>
	<Serializable()>
	Public Class ExecuteSQLStatementFailedException
		Inherits Exception

		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As Exception)
			MyBase.New(message, innerException)
		End Sub

		''' <summary>
		''' Passes Nothing as the parameters, so the message carries only the default head and the
		''' statement.
		''' </summary>
		Public Sub New(ByVal innerException As Exception, ByVal sqlStatement As String)
			Me.New(innerException, sqlStatement, Nothing)
		End Sub

		''' <summary>
		''' Uses "SQL Statement Failed" as the head. The argument order differs from the
		''' four-argument constructor, which takes the message first and the inner exception last.
		''' </summary>
		Public Sub New(ByVal innerException As Exception, ByVal sqlStatement As String, ByVal parameters As IEnumerable)
			Me.New("SQL Statement Failed", sqlStatement, parameters, innerException)
		End Sub

		Public Sub New(ByVal message As String, ByVal statement As String, ByVal parameters As IEnumerable, ByVal innerException As Exception)
			MyBase.New(BuildMessage(message, statement, parameters), innerException)
		End Sub

		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Private Shared Function BuildMessage(ByVal message As String, ByVal statement As String, ByVal parameters As IEnumerable) As String
			Dim builder As New StringBuilder(message & ":" & Environment.NewLine & statement)
			If parameters IsNot Nothing Then
				For Each item As Object In parameters
					Dim parameter As IDataParameter = TryCast(item, IDataParameter)
					If parameter IsNot Nothing Then builder.Append(Environment.NewLine & parameter.ParameterName & " = " & Convert.ToString(parameter.Value))
				Next
			End If
			Return builder.ToString()
		End Function

	End Class
End Namespace
