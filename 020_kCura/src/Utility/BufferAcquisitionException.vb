' Signals that no pooled buffer became free before the given millisecond timeout expired.
Namespace Utility
Public Class BufferAcquisitionException
  Inherits Exception

  Public Sub New(ByVal timeout As Integer)
    MyBase.New(String.Format("Unable to acquire a free buffer from the pool before the timeout of {0} milliseconds elapsed.", timeout))
  End Sub
End Class
End Namespace
