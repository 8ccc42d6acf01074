Imports System.Data.SqlClient

Namespace Data
	''' <summary>
	''' Provides an easy way to keep track of query parameters
	''' </summary>
	''' <remarks></remarks>
	Public Class ParameterList
		Inherits List(Of SqlParameter)

#Region "Constructors"

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal capacity As Integer)
			MyBase.New(capacity)
		End Sub

		Public Sub New(ByVal collection As IEnumerable(Of SqlParameter))
			MyBase.New(collection)
		End Sub

		Public Sub New(param As SqlParameter)
			' Builds a list holding just the given parameter.
			Me.New
			MyBase.Add(param)
		End Sub

		Public Sub New(ByVal parameterName As String, ByVal dbType As SqlDbType, ByVal value As Object)
			Me.New

			' Goes through the typed Add overload below, not List.Add.
			Add(parameterName, dbType, value)
		End Sub

#End Region
#Region "Methods"
		''' <summary>
		''' Adds a parameter to the internal list
		''' </summary>
		''' <param name="parameterName"></param>
		''' <param name="dbType"></param>
		''' <param name="value"></param>
		''' <remarks></remarks>
		Public Overloads Sub Add(parameterName As String, dbType As SqlDbType, value As Object)
			Dim p As SqlParameter = New SqlParameter(parameterName, dbType)
			' Use DBNull.Value for SQL NULL; a value of Nothing leaves the parameter unsupplied.
			p.Value = value

			MyBase.Add(p)
		End Sub

		''' <summary>
		''' Adds a parameter to the internal list
		''' </summary>
		''' <param name="parameterName"></param>
		''' <param name="dbType"></param>
		''' <param name="fieldLength"></param>
		''' <param name="value"></param>
		''' <remarks></remarks>
		Public Overloads Sub Add(parameterName As String, dbType As SqlDbType, fieldLength As Integer, value As Object)
			Dim p As SqlParameter = New SqlParameter(parameterName, dbType, fieldLength)
			p.Value = value

			MyBase.Add(p)
		End Sub

		''' <summary>
		''' Returns a comma seperated list of parameter names.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetParameterNameCsv() As String
			Dim arr As String()

			' Names come out in insertion order with duplicates kept, e.g. "@a,@b"; an empty list
			' gives "".
			arr = (From p As SqlParameter In Me Select p.ParameterName).ToArray

			Dim csv As String = String.Empty

			If arr.Any Then csv = String.Join(",", arr)

			Return csv
		End Function

#End Region

	End Class
End Namespace
