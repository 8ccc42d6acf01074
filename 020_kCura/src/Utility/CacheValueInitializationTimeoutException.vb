' Timeout-specific form of the cache initialization failure; because it derives from
' CacheItemValueInitializationException, handlers that catch the base type also catch it.
Namespace Utility
<Serializable()> _
Public Class CacheValueInitializationTimeoutException
  Inherits CacheItemValueInitializationException

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  Public Sub New(ByVal message As String, ByVal innerException As Exception)
    MyBase.New(message, innerException)
  End Sub

  ''' <summary>
  ''' Deserialization constructor, which passes the stored state straight to the base class.
  ''' </summary>
  Public Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

End Class

End Namespace
