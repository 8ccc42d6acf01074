' String extensions for truncating text, reading XML into data rows, pulling GUIDs out of XML,
' decoding Base64 text and adding a trailing slash. XmlToGuidList reads its data through
' XmlToDataSet, which returns the rows of the first table found in the XML, or an empty row
' collection.
Imports System.IO
Imports System.Linq.Expressions

Namespace Utility.Extensions
	Public Module StringExtenstion

		Private Const _FORWARD_SLASH As Char = "/"c
		Private Const _BACK_SLASH As Char = "\"c

		<System.Runtime.CompilerServices.Extension()> _
		Public Function Limit(ByVal source As String, ByVal count As Integer) As String
			' A string no longer than count comes back whole; "abcdef" with count 3 becomes "abc".
			If source.Length < count Then
				Return source
			End If
			Return source.Substring(0, count)
		End Function

		<System.Runtime.CompilerServices.Extension()> _
		Public Function XmlToDataSet(ByVal xmlString As String) As System.Data.DataRowCollection
			Dim returnRows As System.Data.DataRowCollection = New System.Data.DataTable().Rows
			If Not String.IsNullOrEmpty(xmlString) Then
				' Any parse error is swallowed by the empty Catch, and the empty row collection is
				' returned instead.
				Try
					Dim returnDataSet As New System.Data.DataSet
					Dim reader As StringReader = New StringReader(xmlString)
					Dim xmlReader As System.Xml.XmlTextReader = New System.Xml.XmlTextReader(reader)
					' DTD processing is prohibited and no resolver is set, so the reader does not
					' fetch external entities.
					xmlReader.DtdProcessing = System.Xml.DtdProcessing.Prohibit
					xmlReader.XmlResolver = Nothing
					returnDataSet.ReadXml(xmlReader)
					If Not returnDataSet Is Nothing AndAlso returnDataSet.Tables.Count > 0 Then
						returnRows = returnDataSet.Tables(0).Rows
					End If
				Catch
				End Try
			End If
			Return returnRows
		End Function

		<System.Runtime.CompilerServices.Extension()> _
		Public Function XmlToGuidList(ByVal xmlGuidList As String) As List(Of Guid)
			Dim guidDataList As System.Collections.Generic.List(Of Guid) = New List(Of Guid)
			Dim guidData As System.Data.DataRowCollection = xmlGuidList.XmlToDataSet
			For Each row As System.Data.DataRow In guidData
				Dim parsedGuid As Guid
				' Only the first column of each row is read. A null cell, or text that is not a
				' GUID, is skipped.
				If Guid.TryParse(Convert.ToString(If(row.Item(0), String.Empty)), parsedGuid) Then
					guidDataList.Add(parsedGuid)
				End If
			Next
			Return guidDataList
		End Function

		<System.Runtime.CompilerServices.Extension()> _
		Public Function ConvertFromBase64(ByVal input As String, Optional ByVal encoding As System.Text.Encoding = Nothing) As String
			If encoding Is Nothing Then
				encoding = System.Text.Encoding.UTF8
			End If

			' Without an encoding, the decoded bytes are read as UTF-8. Malformed Base64 makes
			' Convert.FromBase64String throw.
			Return encoding.GetString(Convert.FromBase64String(input))
		End Function

		<System.Runtime.CompilerServices.Extension()> _
		Public Function EnsureTrailingSlash(ByVal input As String, Optional ByVal useBackslash As Boolean = False) As String
			Dim slash As Char
			If useBackslash Then
				slash = _BACK_SLASH
			Else
				slash = _FORWARD_SLASH
			End If

			If Not input.EndsWith(slash) Then
				input = String.Concat(input, slash)
			End If

			Return input
		End Function


	End Module
End Namespace
