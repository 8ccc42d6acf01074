''' <summary>
''' Holds assembly names that count as deprecated and lazily builds a matching ".dll" file name list
''' on first use. IsBlacklistedDll does an exact, case-sensitive match against that list, so
''' "kCura.Data.dll" matches but "kCura.Data" does not.
''' </summary>
Public Module DeprecatedAssemblies
	Public DEPRECATED_ASSEMBLIES As IReadOnlyCollection(Of String) = New String() {"kCura.Config", "kCura.Crypto", "kCura.Data.RowDataGateway", "kCura.Utility", "kCura.Utility.MassAssign", "kCura.Data", "kCura.Notification"}

	Private _deprecatedDlls As New Lazy(Of IReadOnlyCollection(Of String))(Function() DEPRECATED_ASSEMBLIES.Select(Function(x) x & ".dll").ToArray())
	Public ReadOnly Property DeprecatedDlls As IReadOnlyCollection(Of String)
		Get
			Return _deprecatedDlls.Value
		End Get
	End Property

	Public Function IsBlacklistedDll(assemblyName As String) As Boolean
		Return DeprecatedDlls.Contains(assemblyName)
	End Function
End Module
