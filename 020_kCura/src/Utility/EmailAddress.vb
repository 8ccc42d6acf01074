Imports System.Net.Mail

Namespace Utility
Public Class EmailAddress

  Public Shared Function IsValid(ByVal value As String) As Boolean

    ' Null throws instead of returning False.
    If value Is Nothing Then
      Throw New ArgumentNullException("value")
    End If

    Dim isValid_ As Boolean = False

    ' Leading or trailing whitespace fails here.
    If value.Trim.Equals(value) Then
      Try

        Dim address As MailAddress = New MailAddress(value)
        isValid_ = (address.Address.Equals(value, StringComparison.OrdinalIgnoreCase))
      Catch ex As Exception
      End Try

    End If

    Return isValid_

  End Function

End Class
End Namespace
