Namespace Constant
	''' <summary>
	''' Holds only the key name; the value itself is stored in the registry.
	''' </summary>
	Public Class RegistryKeys
		''' <summary>
		''' Name of HomeRealm Registry Key. HomeRealm Registry Key is a key that holds the hint to i.e. FormsAuth for HomeRealmProvider.
		''' </summary>
		Public Const HomeRealmKey As String = "HRDHint"
	End Class
End Namespace
