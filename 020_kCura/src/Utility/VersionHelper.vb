' Compares dotted version strings numerically and returns a fallback when either string fails to
' parse. The two-argument form falls back to True.
Namespace Utility
	Public Class VersionHelper

		Public Shared Function Greater(ByVal version1 As String, ByVal version2 As String, ByVal fallbackValue As Boolean) As Boolean
			Dim v1 As Version = Nothing
			Dim v2 As Version = Nothing
			Dim ret = fallbackValue
			If Version.TryParse(version1, v1) AndAlso Version.TryParse(version2, v2) Then
				' Example: "10.0" is greater than "9.5" here, although plain string comparison
				' would say otherwise.
				ret = (v1 > v2)
			End If
			Return ret
		End Function

		Public Shared Function Greater(ByVal version1 As String, ByVal version2 As String) As Boolean
			Return VersionHelper.Greater(version1, version2, True)
		End Function

	End Class
End Namespace
