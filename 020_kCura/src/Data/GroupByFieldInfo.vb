Option Strict On

Namespace Data

	''' <summary>
	''' Public fields with no validation; marked serializable so instances can pass through .NET
	''' serialization.
	''' </summary>
	<Serializable()>
	Public Class GroupByFieldInfo
		''' <summary>
		''' This is the field Name
		''' </summary>
		''' <remarks></remarks>
		Public Name As String

		''' <summary>
		''' Determines if a field is a multivalue field.
		''' </summary>
		''' <remarks></remarks>
		Public IsMultiValue As Boolean

		''' <summary>
		''' The field that determines what character(s) are used to delimit a multivalue string
		''' </summary>
		''' <remarks></remarks>
		Public MultiValueDelimiter As String

	End Class
End Namespace
