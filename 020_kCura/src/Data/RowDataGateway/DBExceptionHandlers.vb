' Defines three serializable exception types, each an ApplicationException with only a message and
' an optional inner exception, for a failed create, delete or existence check; every constructor
' forwards straight to the base class.
Imports System.Data.SqlClient

Namespace Data.RowDataGateway
	''' <summary>
	''' Marking the type Serializable lets its message and inner exception survive runtime
	''' serialization.
	''' </summary>
	<Serializable()>
	Public Class CreateFailedException
		Inherits ApplicationException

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
		''' The protected serialization constructor lets the runtime rebuild the exception when it
		''' is deserialized, which the Serializable attribute relies on.
		''' </summary>
		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub
	End Class

	<Serializable()>
	Public Class DeleteFailedException
		Inherits ApplicationException

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As Exception)
			MyBase.New(message, innerException)
		End Sub

		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub
	End Class

	<Serializable()>
	Public Class ExistsFailedException
		Inherits ApplicationException

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As Exception)
			MyBase.New(message, innerException)
		End Sub

		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub
	End Class

End Namespace
