' Maps an OverwriteType to a display label; Append and Overlay get their own text, and every other
' value falls through to "Append/Overlay".
Option Strict

Namespace MassImport

	Public Class OverwriteTypeHelper

		Public Shared Function ConvertToDisplayString (ByVal mode As OverwriteType) As String

			Select Case mode
				Case OverwriteType.Append
					Return "Append Only"
				Case OverwriteType.Overlay
					Return "Overlay Only"
				Case Else
					Return "Append/Overlay"
			End Select

		End Function
	End Class
End Namespace
