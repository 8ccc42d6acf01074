' Internal cache contract, keyed by string, for SqlConnectionInfo values.
Namespace Data.RowDataGateway
Friend Interface ISqlConnectionInfoCache
	''' <summary>
	''' The factory is passed in so that a value is created only when the key is missing.
	''' </summary>
	Function GetOrAdd(key As String, factory As Func(Of SqlConnectionInfo)) As SqlConnectionInfo
	Sub OnConnectionStringUpdated()
End Interface
End Namespace
