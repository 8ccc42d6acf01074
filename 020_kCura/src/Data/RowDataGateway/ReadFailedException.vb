Imports System.Text

Namespace Data.RowDataGateway
''' <summary>
''' An exception that records the attempted query text and a database name, and passes message and
''' inner exception to ApplicationException. Both values are set only by constructors, kept across
''' serialization under the keys "AttemptedQuery" and "DatabaseName", and appended to the ToString
''' output.
''' </summary>
<Serializable()>
Public Class ReadFailedException
	Inherits ApplicationException

	Private _attemptedQuery As String
	''' <summary>
	''' The database name has no accessor, so it shows up only in ToString and serialized data.
	''' </summary>
	Private _databaseName As String
	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(ByVal message As String, ByVal innerException As Exception)
		MyBase.New(message, innerException)
	End Sub

	''' <summary>
	''' The database name stays Nothing here, so ToString omits the Database line.
	''' </summary>
	Public Sub New(ByVal message As String, ByVal attemptedQuery As String, ByVal innerException As Exception)
		MyBase.New(message, innerException)
		_attemptedQuery = attemptedQuery
	End Sub

	Public Sub New(ByVal message As String, ByVal attemptedQuery As String, ByVal databasename As String, ByVal innerException As Exception)
		MyBase.New(message, innerException)
		_attemptedQuery = attemptedQuery
		_databaseName = databasename
	End Sub

	Public ReadOnly Property AttemptedQuery() As String
		Get
			Return _attemptedQuery
		End Get
	End Property

	''' <summary>
	''' Reads back the keys GetObjectData writes, so the key names in both methods must match.
	''' </summary>
	Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
		_attemptedQuery = info.GetString("AttemptedQuery")
		_databaseName = info.GetString("DatabaseName")
	End Sub

	Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
		MyBase.GetObjectData(info, context)
		info.AddValue("AttemptedQuery", _attemptedQuery)
		info.AddValue("DatabaseName", _databaseName)
	End Sub

	Public Overrides Function ToString() As String
		Dim sb As New StringBuilder
		sb.Append(MyBase.ToString())

		' In VB, Nothing equals String.Empty, so the database line is skipped for both.
		If _databaseName <> String.Empty Then
			sb.AppendFormat(Environment.NewLine + "Database: {0}", _databaseName)
		End If
		' The query header is always written, even when no query was recorded.
		sb.Append(Environment.NewLine + "----[ Query Text ]----" + Environment.NewLine)
		' With no query recorded, the output ends at the header line.
		If (_attemptedQuery IsNot Nothing) Then
			sb.Append(_attemptedQuery + Environment.NewLine)
		End If
		Return sb.ToString()
	End Function

End Class

End Namespace
