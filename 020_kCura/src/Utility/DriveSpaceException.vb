' Raised by DriveSpace when every attempt to read drive space fails.
Namespace Utility
Public Class DriveSpaceException
  Inherits Exception
  Public Sub New(ByVal message As String)
    MyBase.new(message)
  End Sub
End Class
End Namespace
