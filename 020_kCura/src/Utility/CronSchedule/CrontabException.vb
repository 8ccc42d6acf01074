' Exception type for crontab errors. It offers the standard constructors, including the
' serialization one, so instances can be serialized.
Imports System.Runtime.Serialization

Namespace Utility.CronSchedule

  <Serializable()>
  Public Class CrontabException
    Inherits System.Exception
    ''' <summary>
    ''' The parameterless form supplies a fixed generic message.
    ''' </summary>
    Public Sub New()
      MyBase.New("Crontab error.")
    End Sub
    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
    End Sub
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
  End Class
End Namespace
