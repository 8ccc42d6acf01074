' Defines the "ApplicationGuid" key string shared by custom-page code.
Namespace Constant
    Public Class CustomPages
				Public Const ApplicationGuidKey As String = "ApplicationGuid"
    End Class
End Namespace
