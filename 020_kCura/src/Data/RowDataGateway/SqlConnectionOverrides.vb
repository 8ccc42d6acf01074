' Holds optional replacements for the database, server and user in a connection string; an empty
' value means the original is kept.
Namespace Data.RowDataGateway
	Public Class SqlConnectionOverrides

		Public Shared ReadOnly Empty As SqlConnectionOverrides = New SqlConnectionOverrides("", "", "")
		Public Sub New(Optional ByVal database As String = "", Optional ByVal server As String = "", Optional ByVal user As String = "")
			DatabaseOverride = database
			ServerOverride = server
			UserOverride = user
		End Sub
		Public ReadOnly DatabaseOverride As String
		Public ReadOnly ServerOverride As String
		Public ReadOnly UserOverride As String

		Public Overrides Function ToString() As String
			' The result doubles as the cache key in SqlConnectionInfoFactory. For example,
			' New("Db1", "", "sa") gives "Db1::sa".
			Return String.Format("{0}:{1}:{2}", DatabaseOverride, ServerOverride, UserOverride)
		End Function
	End Class
End Namespace
