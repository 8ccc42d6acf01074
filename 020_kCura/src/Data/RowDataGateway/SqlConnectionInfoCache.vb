' Caches SqlConnectionInfo by string key in a concurrent dictionary so connection strings are
' parsed and enriched once, and empties the cache when the connection string changes.
Namespace Data.RowDataGateway
	Class SqlConnectionInfoCache
		Implements ISqlConnectionInfoCache

		Private ReadOnly _connectionStringCache As New System.Collections.Concurrent.ConcurrentDictionary(Of String, SqlConnectionInfo)

		Public Function GetOrAdd(key As String, factory As Func(Of SqlConnectionInfo)) As SqlConnectionInfo Implements ISqlConnectionInfoCache.GetOrAdd
			If (factory Is Nothing) Then
				Throw New ArgumentNullException("factory")
			End If

			' Under contention, ConcurrentDictionary.GetOrAdd may run the factory more than once,
			' but only one result is stored and returned. A Nothing key throws
			' ArgumentNullException.
			Dim queryResult = _connectionStringCache.GetOrAdd(key, Function(x) factory.Invoke())
			Return queryResult
		End Function

		Public Sub OnConnectionStringUpdated() Implements ISqlConnectionInfoCache.OnConnectionStringUpdated
			_connectionStringCache.Clear()
		End Sub
	End Class
End Namespace
