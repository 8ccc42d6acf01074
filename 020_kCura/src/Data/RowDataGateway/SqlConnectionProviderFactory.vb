' Creates a SqlConnectionProvider for a connection string or a set of overrides. It resolves the
' SqlConnectionInfo through SqlConnectionInfoFactory and passes along a Boolean read from a
' replaceable toggle at each creation.
Namespace Data.RowDataGateway
	Friend Class SqlConnectionProviderFactory
		Implements ISqlConnectionProviderFactory

		Private _sqlConnectionInfoFactory As ISqlConnectionInfoFactory

		Private Shared _instance As New Lazy(Of SqlConnectionProviderFactory)(
			Function() New SqlConnectionProviderFactory(SqlConnectionInfoFactory.Instance))
		Public Shared ReadOnly Property Instance As ISqlConnectionProviderFactory
			Get
				Return _instance.Value
			End Get
		End Property

		''' <summary>
		''' Shared across all instances, and False by default. SetToggleLogic replaces it
		''' process-wide for every provider created afterwards.
		''' </summary>
		Private Shared _toggle As Func(Of Boolean) = Function() False ' we don't want this always enabled in case any unusual tests come into play.
		Friend Shared Sub SetToggleLogic(logic As Func(Of Boolean))
			_toggle = logic
		End Sub

		Protected Sub New(sqlConnectionInfoFactory As ISqlConnectionInfoFactory)
			_sqlConnectionInfoFactory = sqlConnectionInfoFactory
		End Sub


		Public Function GetSqlConnectionProvider(connectionString As String) As ISqlConnectionProvider Implements ISqlConnectionProviderFactory.GetSqlConnectionProvider
			' The toggle is invoked on every call, so providers created before a SetToggleLogic
			' change keep the value they were given.
			Return New SqlConnectionProvider(_sqlConnectionInfoFactory.GetConnectionInfo(connectionString), _toggle.Invoke())
		End Function

		Public Function GetSqlConnectionProvider(override As SqlConnectionOverrides) As ISqlConnectionProvider Implements ISqlConnectionProviderFactory.GetSqlConnectionProvider
			Return New SqlConnectionProvider(_sqlConnectionInfoFactory.GetConnectionInfo(override), _toggle.Invoke())
		End Function
	End Class
End Namespace
