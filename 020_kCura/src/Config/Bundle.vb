Imports System.Collections.Concurrent

Namespace Config
	''' <summary>
	''' Instance settings by section and name, read from the sections of the application's config
	''' file through Manager and kept until ForceRefresh.
	''' </summary>
	Public Class Bundle
		Implements IInstanceSettingsBundle

		Private Shared ReadOnly _instance As New Lazy(Of Bundle)(Function() New Bundle())
		Private ReadOnly _sections As New ConcurrentDictionary(Of String, IReadOnlyDictionary(Of String, Object))(StringComparer.OrdinalIgnoreCase)

		Public Shared ReadOnly Property Instance As IInstanceSettingsBundle
			Get
				Return _instance.Value
			End Get
		End Property

		Private Shared Function ReadSection(ByVal section As String) As IReadOnlyDictionary(Of String, Object)
			Dim values As New System.Collections.Generic.Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
			Dim settings As IDictionary = Manager.GetConfig(section)
			If settings IsNot Nothing Then
				For Each entry As DictionaryEntry In settings
					values(entry.Key.ToString()) = entry.Value
				Next
			End If
			Return values
		End Function

		Private Function GetValue(ByVal section As String, ByVal name As String) As Object
			Dim value As Object = Nothing
			_sections.GetOrAdd(section, AddressOf ReadSection).TryGetValue(name, value)
			Return value
		End Function

		''' <summary>
		''' Nothing when the value is missing or does not parse.
		''' </summary>
		Private Function GetParsed(Of T As Structure)(ByVal section As String, ByVal name As String, ByVal parse As Func(Of String, T)) As T?
			Dim value As Object = GetValue(section, name)
			If value Is Nothing Then Return Nothing
			Try
				Return parse(value.ToString().Trim())
			Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
				Return Nothing
			End Try
		End Function

		Public Function GetString(ByVal section As String, ByVal name As String) As String Implements IInstanceSettingsBundle.GetString
			Dim value As Object = GetValue(section, name)
			Return If(value Is Nothing, Nothing, value.ToString())
		End Function

		Public Function GetUInt(ByVal section As String, ByVal name As String) As UInteger? Implements IInstanceSettingsBundle.GetUInt
			Return GetParsed(section, name, AddressOf UInteger.Parse)
		End Function

		Public Function GetInt(ByVal section As String, ByVal name As String) As Integer? Implements IInstanceSettingsBundle.GetInt
			Return GetParsed(section, name, AddressOf Integer.Parse)
		End Function

		Public Function GetLong(ByVal section As String, ByVal name As String) As Long? Implements IInstanceSettingsBundle.GetLong
			Return GetParsed(section, name, AddressOf Long.Parse)
		End Function

		Public Function GetULong(ByVal section As String, ByVal name As String) As ULong? Implements IInstanceSettingsBundle.GetULong
			Return GetParsed(section, name, AddressOf ULong.Parse)
		End Function

		Public Function GetBool(ByVal section As String, ByVal name As String) As Boolean? Implements IInstanceSettingsBundle.GetBool
			Return GetParsed(section, name, AddressOf Boolean.Parse)
		End Function

		Public Function GetRawValues() As IReadOnlyDictionary(Of String, IReadOnlyDictionary(Of String, Object)) Implements IInstanceSettingsBundle.GetRawValues
			Return _sections.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value, StringComparer.OrdinalIgnoreCase)
		End Function

		Public Sub ForceRefresh() Implements IInstanceSettingsBundle.ForceRefresh
			For Each section As String In _sections.Keys
				System.Configuration.ConfigurationManager.RefreshSection(section)
			Next
			_sections.Clear()
		End Sub

		Public Function GetStringAsync(ByVal section As String, ByVal name As String) As Task(Of String) Implements IInstanceSettingsBundle.GetStringAsync
			Return Task.FromResult(GetString(section, name))
		End Function

		Public Function GetUIntAsync(ByVal section As String, ByVal name As String) As Task(Of UInteger?) Implements IInstanceSettingsBundle.GetUIntAsync
			Return Task.FromResult(GetUInt(section, name))
		End Function

		Public Function GetIntAsync(ByVal section As String, ByVal name As String) As Task(Of Integer?) Implements IInstanceSettingsBundle.GetIntAsync
			Return Task.FromResult(GetInt(section, name))
		End Function

		Public Function GetLongAsync(ByVal section As String, ByVal name As String) As Task(Of Long?) Implements IInstanceSettingsBundle.GetLongAsync
			Return Task.FromResult(GetLong(section, name))
		End Function

		Public Function GetULongAsync(ByVal section As String, ByVal name As String) As Task(Of ULong?) Implements IInstanceSettingsBundle.GetULongAsync
			Return Task.FromResult(GetULong(section, name))
		End Function

		Public Function GetBoolAsync(ByVal section As String, ByVal name As String) As Task(Of Boolean?) Implements IInstanceSettingsBundle.GetBoolAsync
			Return Task.FromResult(GetBool(section, name))
		End Function

		Public Function GetRawValuesAsync() As Task(Of IReadOnlyDictionary(Of String, IReadOnlyDictionary(Of String, Object))) Implements IInstanceSettingsBundle.GetRawValuesAsync
			Return Task.FromResult(GetRawValues())
		End Function

	End Class
End Namespace
