Imports System.Runtime.Serialization

Namespace Data.RowDataGateway

  ''' <summary>
  ''' Carries only a message and an optional inner exception. The protected serialization
  ''' constructor lets the Serializable attribute round-trip the base Exception state.
  ''' </summary>
  <Serializable()> Public Class UpdateFailedException
    Inherits ApplicationException

    '
    ' For guidelines regarding the creation of new exception types, see
    '    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpgenref/html/cpconerrorraisinghandlingguidelines.asp
    ' and
    '    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dncscol/html/csharp07192001.asp
    '

    Public Sub New()
      MyBase.New()
    End Sub


    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub


    Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
    End Sub


    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

  End Class

  ''' <summary>
  ''' InnerException holds the rollback failure. The failure that caused the abort is kept in
  ''' OriginalException and is also written into Message.
  ''' </summary>
  <Serializable()> Public Class RollbackFailedException
    Inherits ApplicationException
    Private _originalException As Exception

#Region " Constructors "

    ''' <summary>
    ''' Instantiates the exception with both the original exception and the exception thrown
    ''' when rollback failed.
    ''' </summary>
    ''' <param name="originalException">The exception which caused the database transaction to abort.</param>
    ''' <param name="rollbackFailedException">The exception thrown when rollback failed.</param>
    Public Sub New(ByVal originalException As Exception, ByVal rollbackFailedException As Exception)
      ' The original exception's full ToString text, stack trace included, goes into Message, so a
      ' log that prints only the message still shows both failures. FullMessage runs before the
      ' base constructor, so a Nothing originalException throws there.
      MyBase.New(FullMessage(originalException), rollbackFailedException)
      _originalException = originalException
    End Sub


    Private Shared Function FullMessage(ByVal originalException As Exception) As String
      Dim messageBuilder As New System.Text.StringBuilder
      messageBuilder.AppendLine("Rollback failed.")
      messageBuilder.AppendLine("----[ Original Exception ]----")
      messageBuilder.AppendLine(originalException.ToString)
      messageBuilder.AppendLine("----[ End Of Original Exception ]----")
      Return messageBuilder.ToString
    End Function


    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      _originalException = CType(info.GetValue("OriginalException", GetType(Exception)), Exception)
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns the underlying exception which caused the database transaction to abort.
    ''' </summary>
    ''' <value>An exception.</value>
    Public ReadOnly Property OriginalException() As Exception
      Get
        Return _originalException
      End Get
    End Property

#End Region

    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)
      info.AddValue("OriginalException", _originalException, GetType(Exception))
    End Sub

    '
    ' For guidelines regarding the creation of new exception types, see
    '    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cpgenref/html/cpconerrorraisinghandlingguidelines.asp
    ' and
    '    http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dncscol/html/csharp07192001.asp
    '

  End Class
End Namespace
