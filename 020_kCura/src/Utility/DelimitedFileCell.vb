Option Explicit On
Namespace Utility
Public Class DelimitedFileCell
	''' <summary>
	''' Holds one of the two BackingType values declared below.
	''' </summary>
	Private _backing As BackingType
	Private _value As String
    Public Enum BackingType
        Memory
        File
    End Enum

    Public Sub Append(ByVal s As String)
    End Sub

    ''' <summary>
    ''' Char overload, which Visual Basic picks over the String version when the argument is a
    ''' single Char.
    ''' </summary>
    Public Sub Append(ByVal c As Char)
    End Sub

End Class
End Namespace
