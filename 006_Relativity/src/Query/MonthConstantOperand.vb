' Holds a month number and a UTC flag. The constructor rejects anything outside 1 to 12, so a
' constructed instance always has a valid month.
Namespace Query
'Represents a month in an integer into the SQL stack
<Serializable(), System.Runtime.Serialization.DataContract()> _
Public Class MonthConstantOperand
        

    Public Sub New(ByVal monthValue As Int32)
        ' Defaults to local time.
        Me.New(monthValue, False)
    End Sub

    Public Sub New(ByVal monthValue As Int32, isUtc As Boolean)
        Me._monthValue = monthValue
        ' Both 0 and 13 throw ArgumentException, so no instance escapes with a bad month even
        ' though the value is stored before the check.
        If Me._monthValue < 1 OrElse Me._monthValue > 12 Then
            Throw New ArgumentException("Month Values can only be between 1 and 12")
        End If

        Me._isUtc = isUtc
    End Sub


    <System.Runtime.Serialization.DataMember()> _
    Private _monthValue As Int32

    Public ReadOnly Property Value() As Int32
        Get
            Return _monthValue
        End Get
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Private _isUtc As Boolean

    Public ReadOnly Property IsUtc() As Boolean
        Get
            Return Me._isUtc
        End Get
    End Property


End Class
End Namespace
