' Serialises an XmlDocument to a string with one tab per nesting level. It writes through an
' XmlTextWriter into a StringBuilder and returns the builder's text.
Imports System.Runtime.CompilerServices, System.Text

Namespace Utility.Extensions
	Public Module XmlDocument

		<Extension()> _
		Public Function GetFormattedXml(ByVal doc As System.Xml.XmlDocument) As String
			Dim sb As New StringBuilder()
			Dim writer As New System.Xml.XmlTextWriter(New System.IO.StringWriter(sb))
			writer.Formatting = System.Xml.Formatting.Indented
			writer.IndentChar = ControlChars.Tab
			writer.Indentation = 1

			doc.WriteTo(writer)

			Dim result As String = sb.ToString()
			Return result
		End Function

	End Module
End Namespace
