''' <summary>
''' Converts a name or numeric string to SystemLockout through Enum.Parse, which throws on
''' unrecognized input.
''' </summary>
Public Class SystemLockoutHelper

    Public Shared Function Parse(ByVal s As String) As SystemLockout
        Return DirectCast([Enum].Parse(GetType(SystemLockout), s), SystemLockout)
    End Function

End Class
