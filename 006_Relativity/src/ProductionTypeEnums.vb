''' <summary>
''' Groups two integer enums: an on/off focus mode and a three-state document skip setting.
''' </summary>
Public Class UserEnums

    Public Enum DataFocusMode As Integer
        Off = 0
        [On] = 1
    End Enum

Public Enum DocumentSkip As Integer
Disabled = 0
Enabled = 1
ForceEnabled = 2
End Enum

End Class
