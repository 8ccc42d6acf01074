Imports System.Data

Namespace Data
	Public Class Compare

		''' <summary>
		''' Returns True only when both tables have the same row and column counts and every cell
		''' matches by position; column names and column types are not compared.
		''' </summary>
		Public Shared Function CompareDataTables(dataTableOne As DataTable, dataTableTwo As DataTable) As Boolean

			Dim i, j As Integer

			If dataTableOne.Rows.Count <> dataTableTwo.Rows.Count Then Return False
			If dataTableOne.Columns.Count <> dataTableTwo.Columns.Count Then Return False

			For i = 0 To dataTableOne.Rows.Count - 1
				For j = 0 To dataTableOne.Columns.Count - 1

					If Not CompareObjects(dataTableOne.Rows(i)(j), dataTableTwo.Rows(i)(j)) Then
						Return False
					End If
				Next
			Next

			Return True

		End Function

		Private Shared Function CompareObjects(objectOne As Object, objectTwo As Object) As Boolean
			' Values of different runtime types never match, so Integer 5 against Long 5 returns
			' False before any value check.
			If objectOne.GetType IsNot objectTwo.GetType Then
				Return False
			Else
				If TypeOf objectOne Is Boolean Then
					Return CType(objectOne, Boolean) = CType(objectTwo, Boolean)
				ElseIf TypeOf objectOne Is DateTime Then
					Return (CType(objectOne, DateTime).CompareTo(CType(objectTwo, DateTime)) = 0)
				ElseIf TypeOf objectOne Is DBNull AndAlso TypeOf objectTwo Is DBNull Then
					Return True
				ElseIf TypeOf objectOne Is Decimal Then
					Return (CType(objectOne, Decimal).CompareTo(CType(objectTwo, Decimal)) = 0)
				ElseIf TypeOf objectOne Is Integer Then
					Return CType(objectOne, Integer) = CType(objectTwo, Integer)
				ElseIf TypeOf objectOne Is Double Then
					Return CType(objectOne, Double) = CType(objectTwo, Double)
				ElseIf TypeOf objectOne Is String Then
					Return CType(objectOne, String) = CType(objectTwo, String)
				ElseIf TypeOf objectOne Is Byte() Then
					' Byte arrays are compared element by element, not by reference.
					Return CType(objectOne, Byte()).SequenceEqual(CType(objectTwo, Byte()))
				Else
					' Any other type, such as Single or Guid, throws instead of returning False,
					' and this also ends CompareDataTables.
					Throw New ApplicationException("Unhandled data type encountered, please refactor.")
				End If
			End If
		End Function

	End Class
End Namespace
