Namespace Query
'Represents the current artifact id into the SQL stack
<Serializable(), System.Runtime.Serialization.DataContract()> _
 Public Class LoggedInUser

    ''' <summary>
    ''' This holds no data. Its type alone marks the logged-in-user operand.
    ''' </summary>
    Public Sub New()

    End Sub
End Class
End Namespace
