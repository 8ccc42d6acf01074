Imports System.Configuration
Imports System.Data.SqlClient

Namespace Config
	''' <summary>
	''' Process-wide settings: the application name and workstation that SQL connections carry,
	''' and the appSettings of the application's config file.
	''' </summary>
	Public NotInheritable Class Config

		Private Shared _applicationName As String

		Private Sub New()
		End Sub

		''' <summary>
		''' Until set, the name of the running application domain.
		''' </summary>
		Public Shared Property ApplicationName As String
			Get
				If String.IsNullOrEmpty(_applicationName) Then Return AppDomain.CurrentDomain.FriendlyName
				Return _applicationName
			End Get
			Set(ByVal value As String)
				_applicationName = value
			End Set
		End Property

		Public Shared ReadOnly Property WorkstationID As String
			Get
				Return Environment.MachineName
			End Get
		End Property

		Public Shared ReadOnly Property ConfigSettings As IDictionary
			Get
				Dim settings As New Hashtable(StringComparer.OrdinalIgnoreCase)
				For Each key As String In ConfigurationManager.AppSettings.AllKeys
					settings(key) = ConfigurationManager.AppSettings(key)
				Next
				Return settings
			End Get
		End Property

		''' <summary>
		''' Puts ApplicationName and WorkstationID into a connection string that carries the
		''' SqlClient defaults. An empty string stays empty.
		''' </summary>
		Public Shared Function EnsureAppNameInConnectionString(ByVal connectionString As String) As String
			If String.IsNullOrEmpty(connectionString) Then Return connectionString
			Dim builder As New SqlConnectionStringBuilder(connectionString)
			Data.RowDataGateway.SqlConnectionEnricher.Instance.EnsureConnectionString(builder)
			Return builder.ConnectionString
		End Function

	End Class
End Namespace
