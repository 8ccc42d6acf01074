' Abstract, serializable base for import errors. Besides the standard constructors, it has
' overloads that build a message naming the row and a field, or the line and a spreadsheet-style
' column letter.
Namespace Utility
<Serializable()>
Public MustInherit Class ImporterExceptionBase
    Inherits Exception

    Protected Sub New()
    End Sub

    Protected Sub New(message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Produces a message such as: Error in row 5, field "Name".  followed by additionalInfo.
    ''' </summary>
    Protected Sub New(ByVal row As Long, ByVal fieldName As String, ByVal additionalInfo As String)
        Me.New(Nothing, row, fieldName, additionalInfo)
    End Sub

    Protected Sub New(ByVal innerException As Exception, ByVal row As Long, ByVal fieldName As String, ByVal additionalInfo As String)
        MyBase.New(String.Format("Error in row {0}, field ""{1}"".  {2}", row, fieldName, additionalInfo), innerException)
    End Sub

    Protected Sub New(ByVal row As Long, ByVal column As Integer, ByVal additionalInfo As String)
        Me.New(Nothing, row, column, additionalInfo)
    End Sub

    Protected Sub New(ByVal innerException As Exception, ByVal row As Long, ByVal column As Integer, ByVal additionalInfo As String)
        MyBase.New(String.Format("Error in line {0}, column ""{1}"".  {2}", row, GetExcelStyleColumnOrdinal(column), additionalInfo), innerException)
    End Sub

    ''' <summary>
    ''' Turns a zero-based column index into letters: 0 gives "A" and 25 gives "Z". For 26, the
    ''' recursion on Floor(26/26) - 1 = 0 gives "A" and 26 Mod 26 = 0 gives "A", so the result is
    ''' "AA"; 27 gives "AB", 701 gives "ZZ" and 702 gives "AAA".
    ''' </summary>
    Private Shared Function GetExcelStyleColumnOrdinal(ByVal i As Integer) As String
        If i < 26 Then
            Return ChrW(i + AscW("A")).ToString()
        End If
        Return GetExcelStyleColumnOrdinal(CInt(Math.Floor(i/26)) - 1) & GetExcelStyleColumnOrdinal(i Mod 26)
    End Function
End Class
End Namespace
