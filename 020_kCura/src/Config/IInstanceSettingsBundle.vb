' Contract for reading typed settings, grouped by section and name, each getter in a blocking and
' a Task-returning form. The numeric and Boolean getters return nullable types, so an
' implementation can report a setting it cannot supply as Nothing rather than as a default value.
' GetRawValues exposes the untyped values as a read-only two-level map from section to name to
' value. ForceRefresh is the only member that is not a read, which lets callers ask for fresh
' values outside any refresh schedule an implementation keeps.
Imports System.Collections.Generic
Imports System.Threading.Tasks

Namespace Config

	Public Interface IInstanceSettingsBundle

		Function GetString(ByVal section As String, ByVal name As String) As String
		Function GetStringAsync(ByVal section As String, ByVal name As String) As Task(Of String)

		Function GetUInt(ByVal section As String, ByVal name As String) As UInteger?
		Function GetUIntAsync(ByVal section As String, ByVal name As String) As Task(Of UInteger?)

		Function GetInt(ByVal section As String, ByVal name As String) As Integer?
		Function GetIntAsync(ByVal section As String, ByVal name As String) As Task(Of Integer?)

		Function GetLong(ByVal section As String, ByVal name As String) As Long?
		Function GetLongAsync(ByVal section As String, ByVal name As String) As Task(Of Long?)

		Function GetULong(ByVal section As String, ByVal name As String) As ULong?
		Function GetULongAsync(ByVal section As String, ByVal name As String) As Task(Of ULong?)

		Function GetBool(ByVal section As String, ByVal name As String) As Boolean?
		Function GetBoolAsync(ByVal section As String, ByVal name As String) As Task(Of Boolean?)

		Function GetRawValues() As IReadOnlyDictionary(Of String, IReadOnlyDictionary(Of String, Object))
		Function GetRawValuesAsync() As Task(Of IReadOnlyDictionary(Of String, IReadOnlyDictionary(Of String, Object)))

		Sub ForceRefresh()

	End Interface


End Namespace
