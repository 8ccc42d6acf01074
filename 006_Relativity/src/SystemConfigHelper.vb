Imports Microsoft.Win32

''' <summary>
''' Provides interface to key information about a Relativity application.
''' </summary>
Public Module SystemConfigHelper
	''' <summary>
	''' The path that Relativity source code is expected to be located relative to.
	''' </summary>
	Public ReadOnly Property DeveloperPath As String
		Get
			' Falls back to the default path when the Trunk variable is missing or empty.
			Dim path As String = System.Environment.GetEnvironmentVariable("Trunk")
			If String.IsNullOrEmpty(path) Then path = "C:" & "\" & "SourceCode" & "\" & "Mainline"
			' Ends with exactly one backslash, e.g. "D:\src\\" becomes "D:\src\" and "D:\src"
			' becomes "D:\src\".
			path = path.TrimEnd("\"c) & "\"
			Return path
		End Get
	End Property
	''' <summary>
	''' Retrieves the base installation path of Relativity from the registry.
	''' </summary>
	Public ReadOnly Property GetInstallDirFromRegistry As String
		Get
			Dim returnValue As String
			Using localMachine As RegistryKey = Registry.LocalMachine
				' If the key or the BaseInstallDir value is absent, OpenSubKey or GetValue
				' yields Nothing and this line throws NullReferenceException.
				Using relativitySubKey As RegistryKey = localMachine.OpenSubKey("SOFTWARE\kCura\Relativity\FeaturePaths")
					returnValue = relativitySubKey.GetValue("BaseInstallDir").ToString()
				End Using
			End Using
			Return returnValue
		End Get
	End Property
End Module
