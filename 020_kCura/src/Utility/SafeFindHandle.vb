Imports Microsoft.Win32.SafeHandles

Namespace Utility
	''' <summary>
	''' The search handle of FindFirstFile; releasing it calls FindClose.
	''' </summary>
	Friend NotInheritable Class SafeFindHandle
		Inherits SafeHandleZeroOrMinusOneIsInvalid

		Private Sub New()
			MyBase.New(True)
		End Sub

		Protected Overrides Function ReleaseHandle() As Boolean
			Return Directory.FindClose(handle)
		End Function
	End Class
End Namespace
