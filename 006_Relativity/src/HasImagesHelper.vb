''' <summary>
''' This enumeration is used in Upload/Load files form and specifically about the radio buttons that user can see on a form
''' </summary>
Public Class HasImagesHelper
	Public Shared Function Parse(ByVal s As String) As Relativity.HasImages
		' Case-sensitive parse that throws ArgumentException on an unknown name.
		Return DirectCast([Enum].Parse(GetType(Relativity.HasImages), s), HasImages)
	End Function
End Class
