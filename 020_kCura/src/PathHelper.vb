''' <summary>
''' Interface and implementation pair wrapping temporary-file name creation, so callers can
''' substitute it in tests.
''' </summary>
Public Interface IPathHelper

	Function GetTempFileName() As String
End Interface
Public Class PathHelper : Implements IPathHelper

	Public Function GetTempFileName() As String Implements IPathHelper.GetTempFileName
		Return System.IO.Path.GetTempFileName()
	End Function
End Class
