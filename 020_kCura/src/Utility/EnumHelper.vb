' Reads the DescriptionAttribute text of enum values and builds two things from a whole enum type:
' a SQL CASE expression and an integer-keyed dictionary.
Imports System.ComponentModel
Imports System.Text

Namespace Utility
Public Class EnumHelper

	Public Shared Function GetExecutionTypeDescription(ByVal et As [Enum]) As String
		Dim attributes() As DescriptionAttribute = DirectCast(et.GetType().GetField(et.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

		' A value without a DescriptionAttribute falls back to its member name.
		Return If((attributes.Length > 0), attributes(0).Description, et.ToString())
	End Function

	Public Sub New()
	End Sub

  ''' <summary>
  ''' For an enum whose member 1 is described as "Alpha" and a column "Type", this produces "CASE
  ''' WHEN [Type] = 1 THEN 'Alpha' ELSE '' END ". A "]" in the column name is doubled to "]]", and a
  ''' "'" in a description is doubled to "''".
  ''' </summary>
  Public Shared Function GetEnumCaseStatement(Of T)(ByVal columnName As String) As String
    Dim query As New StringBuilder
    query.Append("CASE ")
    Dim safeColumnName As String = If(columnName, String.Empty).Replace("]", "]]")

    For Each item As [Enum] In [Enum].GetValues(GetType(T))
      query.AppendFormat("WHEN [{2}] = {0} THEN '{1}' ", Convert.ToInt32(item), If(GetExecutionTypeDescription(item), String.Empty).Replace("'", "''"), safeColumnName)
    Next

    query.Append("ELSE '' END ")
    Return query.ToString
  End Function

  Public Shared Function GetEnumAsDictionary(Of T)() As Dictionary(Of Integer, String)
    Dim result As New Dictionary(Of Integer, String)

    For Each item As [Enum] In [Enum].GetValues(GetType(T))
      ' Dictionary.Add throws ArgumentException when two enum members share an underlying value.
      result.Add(Convert.ToInt32(item), GetExecutionTypeDescription(item))
    Next

    Return result
  End Function

End Class
End Namespace
