' Adjusts a SqlConnectionStringBuilder in place before connection info is built. Caller-supplied
' overrides replace the database, server and user. Then the application name and workstation ID
' from kCura.Config fill in values the builder still has at their defaults, and
' PersistSecurityInfo is forced off. One shared, lazily created instance is exposed through
' Instance.
Imports System.Data.SqlClient
Imports System.Web

Namespace Data.RowDataGateway
	Friend Class SqlConnectionEnricher
		Implements ISqlConnectionEnricher

		Private Const _DEFAULT_SQL_DATAPROVIDER As String = ".Net SqlClient Data Provider"
		Private Const _LOCALHOST As String = "localhost"
		Private Shared _instance As New Lazy(Of SqlConnectionEnricher)(Function() New SqlConnectionEnricher())
		Friend Sub New()
		End Sub
		Public Shared ReadOnly Property Instance As ISqlConnectionEnricher
			Get
				Return _instance.Value
			End Get
		End Property

		''' <summary>
		''' Mutates the given builder and returns nothing. Overrides are applied first, then the
		''' default-filling step, which touches only other keys.
		''' </summary>
		Public Sub EnsureConnectionString(connectionStringBuilder As SqlConnectionStringBuilder, Optional override As SqlConnectionOverrides = Nothing) Implements ISqlConnectionEnricher.EnsureConnectionString
			ApplyOverrides(connectionStringBuilder, override)
			EnsureConnectionStringContainsValues(connectionStringBuilder, kCura.Config.Config.ApplicationName, kCura.Config.Config.WorkstationID)
		End Sub

		Private Sub ApplyOverrides(connectionStringBuilder As SqlConnectionStringBuilder, override As SqlConnectionOverrides)
			If Not override Is Nothing Then
				' An override field that is Nothing or empty leaves the builder's value alone, so
				' SqlConnectionOverrides.Empty changes nothing.
				If Not String.IsNullOrEmpty(override.DatabaseOverride) Then connectionStringBuilder.InitialCatalog = override.DatabaseOverride
				If Not String.IsNullOrEmpty(override.ServerOverride) Then connectionStringBuilder.DataSource = override.ServerOverride
				If Not String.IsNullOrEmpty(override.UserOverride) Then connectionStringBuilder.UserID = override.UserOverride
			End If
		End Sub

		Friend Sub EnsureConnectionStringContainsValues(ByVal connectionBuilder As SqlConnectionStringBuilder, ByVal applicationName As String,
									 ByVal workstationName As String)
			' Replaces the application name only while the builder still holds the provider's
			' default name, so an application name given explicitly in the connection string is
			' kept.
			If String.Equals(_DEFAULT_SQL_DATAPROVIDER, connectionBuilder.ApplicationName) AndAlso Not String.IsNullOrEmpty(applicationName) Then
				connectionBuilder.ApplicationName = applicationName
			End If

			' Replaces the workstation ID when it is blank or any casing of "localhost", such as
			' "LocalHost"; any other explicit value is kept.
			If (String.IsNullOrWhiteSpace(connectionBuilder.WorkstationID) OrElse
										  String.Equals(connectionBuilder.WorkstationID, _LOCALHOST,
														StringComparison.InvariantCultureIgnoreCase)) AndAlso
									 Not String.IsNullOrEmpty(workstationName) Then
				connectionBuilder.WorkstationID = workstationName
			End If

			' With PersistSecurityInfo off, an opened connection's ConnectionString no longer
			' exposes the password.
			If connectionBuilder.PersistSecurityInfo Then connectionBuilder.PersistSecurityInfo = False
		End Sub
	End Class
End Namespace
