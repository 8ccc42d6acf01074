' Produces SqlConnectionInfo either from a raw connection string or from overrides applied to
' Config.ConnectionString. It builds the info through the enricher and memoizes it in the cache. A
' raw string is its own cache key, while overrides are keyed by their ToString text. Because that
' key omits the base string, override entries keep whatever Config.ConnectionString held when they
' were first built, until OnConnectionStringUpdated clears the cache; the
' ConnectionString.Instance setter triggers that.
Namespace Data.RowDataGateway
	Public Class SqlConnectionInfoFactory
		Implements ISqlConnectionInfoFactory

		Private _cache As ISqlConnectionInfoCache
		Private _enricher As ISqlConnectionEnricher

		Public Shared ReadOnly Property Instance As ISqlConnectionInfoFactory
			Get
				Return _instance.Value
			End Get
		End Property
		Private Sub New()
			Me.New(New SqlConnectionInfoCache(), SqlConnectionEnricher.Instance)
		End Sub
		Friend Sub New(cache As ISqlConnectionInfoCache, enricher As ISqlConnectionEnricher)
			_cache = cache
			_enricher = enricher
		End Sub
		Private Shared _instance As New Lazy(Of ISqlConnectionInfoFactory)(Function() New SqlConnectionInfoFactory())
		Public Function GetConnectionInfo(connectionString As String) As SqlConnectionInfo Implements ISqlConnectionInfoFactory.GetConnectionInfo
			' Keyed by the raw string, and enriched with no overrides, so only the default-filling
			' step applies.
			Dim queryResult = _cache.GetOrAdd(connectionString, Function() GetSqlConnectionInfo(connectionString, Nothing))
			Return queryResult
		End Function
		Private Function GetConnectionInfo(override As SqlConnectionOverrides) As SqlConnectionInfo Implements ISqlConnectionInfoFactory.GetConnectionInfo
			' override must not be Nothing, since ToString is called on it to form the key;
			' SqlConnectionOverrides.Empty gives the key "::".
			Dim queryResult = _cache.GetOrAdd(override.ToString(), Function() GetSqlConnectionInfo(Config.ConnectionString, override))
			Return queryResult
		End Function

		Private Function GetSqlConnectionInfo(connectionString As String, override As SqlConnectionOverrides) As SqlConnectionInfo
			' The SqlConnectionStringBuilder constructor throws ArgumentException for a malformed
			' connection string, and nothing is cached in that case.
			Dim builder = New SqlClient.SqlConnectionStringBuilder(connectionString)
			_enricher.EnsureConnectionString(builder, override)
			Return New SqlConnectionInfo(builder)
		End Function

		Private Function GetConnectionInfo() As SqlConnectionInfo Implements ISqlConnectionInfoFactory.GetConnectionInfo
			' The parameterless form is the override path with no changes, so it shares the "::"
			' cache entry.
			Return GetConnectionInfo(SqlConnectionOverrides.Empty)
		End Function

		Public Sub OnConnectionStringUpdated() Implements ISqlConnectionInfoFactory.OnConnectionStringUpdated
			_cache.OnConnectionStringUpdated()
		End Sub
	End Class
End Namespace
