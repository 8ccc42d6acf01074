Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Serialization

Namespace Utility
	Public Class XmlHelper

		Private Shared ReadOnly _logger As Relativity.Logging.ILog = Relativity.Logging.Log.Logger.ForContext(Of XmlHelper)

		''' <summary>
		''' This method generates an Audit Message (<auditElement></auditElement>) with 1 default sub element using the provided name
		''' and all the provided values as the elements under the default element.
		''' </summary>
		''' <param name="name"></param>
		''' <param name="values"></param>
		''' <returns></returns>
		Public Shared Function GenerateAuditElement(ByVal name As String, ByVal values As System.Collections.IDictionary) As String
			Dim xmlString As New StringWriter
			Dim xmlWriter As New XmlTextWriter(xmlString)
			xmlWriter.WriteStartElement("auditElement")
			xmlWriter.WriteStartElement(name)
			' Each key becomes an element name, so it must be a valid XML name or the writer
			' throws.
			For Each key As String In values.Keys
				xmlWriter.WriteElementString(key, CStr(values(key)))
			Next
			xmlWriter.WriteEndElement() 'name
			xmlWriter.WriteEndElement() 'audit element
			' Flushing the writer pushes buffered output into the StringWriter before it is read.
			xmlWriter.Flush()
			xmlWriter.Close()
			xmlString.Flush()
			Return xmlString.ToString()
		End Function

		''' <summary>
		''' This method generates an Audit Message of the form <auditElement><name><subElementTag name="keyItem0">valueItem0</subElementTag><subElementTag name="keyItem1">valueItem1</subElementTag></name></auditElement>
		''' </summary>
		''' <param name="name"></param>
		''' <param name="subElementTag"></param>
		''' <param name="values"></param>
		''' <returns></returns>
		Public Shared Function GenerateAuditElement(ByVal name As String, ByVal subElementTag As String, ByVal values As System.Collections.IDictionary) As String
			Dim xmlString As New StringWriter
			Dim xmlWriter As New XmlTextWriter(xmlString)
			xmlWriter.WriteStartElement("auditElement")
			xmlWriter.WriteStartElement(name)
			Try
				For Each key As String In values.Keys
					' Nothing values become empty text, so every key still produces one sub
					' element.
					Dim s As String = If(values(key) Is Nothing, String.Empty, values(key).ToString())
					xmlWriter.WriteStartElement(subElementTag)
					' Keys go into an attribute value rather than an element name, so any string
					' is accepted as a key.
					xmlWriter.WriteAttributeString("name", key)
					xmlWriter.WriteString(s)
					xmlWriter.WriteEndElement() 'sub element tag
				Next
			Catch ex As Exception
				' The values are logged, then the original exception is rethrown to the caller.
				_logger.LogWarning(ex, "Exception generating audit from Name:{Name}, SubElementTag:{SubElementTag}, Values:{Values}", name, subElementTag, If(values IsNot Nothing, String.Join(";", values), "Nothing"))
				Throw
			End Try
			xmlWriter.WriteEndElement() 'name
			xmlWriter.WriteEndElement() 'audit element
			xmlWriter.Flush()
			xmlWriter.Close()
			xmlString.Flush()
			Return xmlString.ToString()
		End Function

		''' <summary>
		''' Writes the simple, current approved, audit message format as the audit element in a valid xml audit audit message format
		''' This format does NOT support multi-object modification audits. For multi-object modification audits use GenerateCollectionAwareAuditElement
		''' </summary>
		''' <param name="auditMessage">The audit message, not including tags, that you wish to convert to a valid audit message</param>
		''' <returns>A valid audit message string that can be written to the audit doc field</returns>
		''' <remarks></remarks>
		Public Shared Function GenerateAuditElement(ByVal auditMessage As String) As String
			Dim xmlString As New StringWriter
			Dim xmlWriter As New XmlTextWriter(xmlString)
			xmlWriter.WriteStartElement("auditElement")
			xmlWriter.WriteStartElement("auditMessage")
			Try
				' WriteString escapes markup characters, so the message is stored as text, not as
				' nested XML.
				xmlWriter.WriteString(auditMessage)
			Catch ex As Exception
				_logger.LogWarning(ex, "Exception generating audit from {AuditMessage}", auditMessage)
				Throw
			End Try
			xmlWriter.WriteEndElement() 'auditMessage
			xmlWriter.WriteEndElement() 'audit element
			xmlWriter.Flush()
			xmlWriter.Close()
			xmlString.Flush()
			Return xmlString.ToString()
		End Function

		''' <summary>
		''' This method generates an Audit Message of the form <auditElement><name><subElementTag name="keyItem0">valueItem0</subElementTag><subElementTag name="keyItem1">valueItem1</subElementTag></name></auditElement>
		''' </summary>
		''' <param name="name"></param>
		''' <param name="subElementTag"></param>
		''' <param name="values"></param>
		''' <returns></returns>
		Public Shared Function GenerateCollectionAwareAuditElement(ByVal name As String, ByVal subElementTag As String, ByVal values As System.Collections.IDictionary) As String
			Dim xmlString As New StringWriter
			Dim xmlWriter As New XmlTextWriter(xmlString)
			xmlWriter.WriteStartElement("auditElement")
			xmlWriter.WriteStartElement(name)
			Try
				For Each key As String In values.Keys
					xmlWriter.WriteStartElement(subElementTag)
					xmlWriter.WriteAttributeString("name", key)
					' A String is IEnumerable(Of Char), not IEnumerable(Of String), so plain
					' strings take the Else branch and are written as text.
					If values(key) IsNot Nothing AndAlso TypeOf (values(key)) Is IEnumerable(Of String) Then
						For Each item As String In CType(values(key), IEnumerable(Of String))
							xmlWriter.WriteStartElement("object")
							' Null or empty items still emit an empty <object> element, so item
							' count and order are preserved.
							If Not String.IsNullOrEmpty(item) Then
								xmlWriter.WriteString(item.ToString())
							End If
							xmlWriter.WriteEndElement()
						Next
					Else
						' A Nothing value leaves the sub element empty.
						If values(key) IsNot Nothing Then xmlWriter.WriteString(values(key).ToString())
					End If
					xmlWriter.WriteEndElement() 'sub element tag
				Next
			Catch ex As Exception
				_logger.LogWarning(ex, "Exception generating audit from Name:{Name}, SubElementTag:{SubElementTag}, Values:{Values}", name, subElementTag, If(values IsNot Nothing, String.Join(";", values), "Nothing"))
				Throw
			End Try
			xmlWriter.WriteEndElement() 'name
			xmlWriter.WriteEndElement() 'audit element
			xmlWriter.Flush()
			xmlWriter.Close()
			xmlString.Flush()
			Return xmlString.ToString()
		End Function

		''' <summary>
		''' Deserializes the given input string into a Dictionary
		''' </summary>
		''' <param name="input">string input. The string needs to be the same format as generated from the Serialize() method.</param>
		''' <returns>A Dictionary represenation of the object.</returns>
		Public Shared Function DeserializeToDictionary(ByVal input As String) As Dictionary(Of String, String)
			Dim dict As New Dictionary(Of String, String)
			If Not String.IsNullOrEmpty(input) Then
				Using s As StringReader = New StringReader(input)
					Using reader As XmlReader = XmlReader.Create(s)
						' Input must start at the root with no XML declaration, as
						' SerializeDictionaryToXML writes it. After these two reads the reader is
						' on the root's first child.
						reader.Read() 'document node
						reader.Read() 'Data node
						While Not reader.EOF
							If reader.NodeType = XmlNodeType.Element Then
								' ReadInnerXml moves past the element, so no extra Read is needed.
								' HtmlDecode turns escapes back into characters, e.g. "a &amp; b"
								' becomes "a & b". A repeated element name throws from
								' Dictionary.Add.
								dict.Add(reader.Name, HttpUtility.HtmlDecode(reader.ReadInnerXml()))
							Else
								reader.Read()
							End If
						End While
					End Using
				End Using
			End If
			Return dict
		End Function

		''' <summary>
		''' Serializes a Dictionary to xml
		''' </summary>
		''' <param name="input">Dictionary<string, string> input.</param>
		''' <returns>A string of the xml representation of the input.</returns>
		Public Shared Function SerializeDictionaryToXML(ByVal input As Dictionary(Of String, String)) As String
			' Nothing or an empty dictionary gives an empty string, which DeserializeToDictionary
			' reads back as an empty dictionary.
			Dim val As String = String.Empty
			If input IsNot Nothing AndAlso input.Any() Then
				Dim data As XElement = New XElement("data")
				data.Add("")

				data.Add(From kvp As KeyValuePair(Of String, String) In input
						 Select New XElement(kvp.Key) With {.Value = If(kvp.Value, String.Empty)})

				val = data.ToString()
			End If

			' All CR and LF characters are removed, including those inside values, so the result
			' is a single line.
			val = val.Replace(Chr(13), "").Replace(Chr(10), "")
			Return val
		End Function

		Public Shared Function LoadUntrustedString(input As String) As XmlDocument
			Dim output As XmlDocument = Nothing
			Using inputStream As System.IO.Stream = Stream.CreateStream(input)
				output = LoadUntrustedStream(inputStream)
			End Using

			Return output
		End Function

		Public Shared Function LoadUntrustedStream(stream As System.IO.Stream) As XmlDocument
			Dim settings As New XmlReaderSettings
			' Prohibiting DTDs and clearing the resolver stop entity expansion and external
			' resource lookups. A DOCTYPE makes Load throw.
			settings.DtdProcessing = DtdProcessing.Prohibit
			settings.XmlResolver = Nothing

			' XmlTextReader defaults to parsing DTDs on .NET Framework, so it is set to Prohibit
			' too.
			Dim reader As XmlReader = XmlReader.Create(New XmlTextReader(stream) With {
				.DtdProcessing = DtdProcessing.Prohibit
			}, settings)

			Dim output As New XmlDocument
			output.Load(reader)
			' The stream is not closed here; the caller keeps ownership of it.
			Return output
		End Function

		''' <summary>
		''' Serializes a generic object to xml
		''' </summary>
		''' <typeparam name="T">The type of object to be serialized</typeparam>
		''' <param name="obj">The object to be serialized</param>
		Public Shared Function Serialize(Of T)(obj As T) As String
			' Defaults: namespace declarations are kept and the XML declaration is written.
			Return Serialize(obj, True, False)
		End Function

		''' <summary>
		''' Serializes a generic object to xml
		''' </summary>
		''' <typeparam name="T">The type of object to be serialized</typeparam>
		''' <param name="obj">The object to be serialized</param>
		''' <param name="includeNamespaceInfo">Optional boolean (default true) that determines whether the namespace information is included in the xml string.</param>
		Public Shared Function Serialize(Of T)(obj As T, includeNamespaceInfo As Boolean) As String
			Return Serialize(obj, includeNamespaceInfo, False)
		End Function

		''' <summary>
		''' Serializes a generic object to xml
		''' </summary>
		''' <typeparam name="T">The type of object to be serialized</typeparam>
		''' <param name="obj">The object to be serialized</param>
		''' <param name="includeNamespaceInfo">Optional boolean (default true) that determines whether the namespace information is included in the xml string.</param>
		''' <param name="omitXMLDeclaration">Optional boolean (default false) that determines whether the XML declaration is included in the xml string.</param>
		Public Shared Function Serialize(Of T)(obj As T, includeNamespaceInfo As Boolean, omitXMLDeclaration As Boolean) As String
			Dim result As String
			' XmlWriterSettings defaults to UTF-8 with a byte order mark. The StreamReader below
			' detects the mark and drops it from the result.
			Dim xmlSettings As XmlWriterSettings = New XmlWriterSettings() With {
				.OmitXmlDeclaration = omitXMLDeclaration
			}

			Using sw As New MemoryStream()
				Using writer As XmlWriter = XmlWriter.Create(sw, xmlSettings)
					Dim x As New XmlSerializer(GetType(T))
					If includeNamespaceInfo Then
						x.Serialize(writer, obj)
					Else
						Dim ns As New XmlSerializerNamespaces()
						' An empty prefix and namespace pair suppresses the default xmlns:xsi and
						' xmlns:xsd declarations.
						ns.Add("", "")
						x.Serialize(writer, obj, ns)
					End If
					' Rewinding is needed because writing left the position at the end of the
					' stream.
					sw.Position = 0
					Dim reader As New StreamReader(sw)
					result = reader.ReadToEnd()
				End Using
			End Using

			Return result
		End Function

		''' <summary>
		''' Deserializes an xml string into the generic object type specified
		''' </summary>
		''' <typeparam name="T">The type of object to which the input xml should be deserialized</typeparam>
		''' <param name="input">string input. The string needs to be the same format as generated from the Serialize(T obj) method.</param>
		Public Shared Function Deserialize(Of T)(input As String) As T
			Dim returnValue As T

			' Nothing input throws from GetBytes. This loads with default XmlDocument settings,
			' unlike LoadUntrustedStream.
			Using stream As MemoryStream = New MemoryStream(Encoding.UTF8.GetBytes(input))
				Dim doc As XmlDocument = New XmlDocument()
				doc.Load(stream)
				Dim xnr As XmlNodeReader = New XmlNodeReader(doc)
				Dim xs As XmlSerializer = New XmlSerializer(GetType(T))
				returnValue = CType(xs.Deserialize(xnr), T)
			End Using

			Return returnValue
		End Function

		''' <summary>
		''' Searches and replaces invalid xml character references (such as &#4;) with the specified replacement.
		''' </summary>
		''' <param name="dirtyString">The xml-like string that contains invalid characters</param>
		''' <param name="replacement">Optional string that specifies a replacement for the invalid characters (default is empty string)</param>
		Public Shared Function ScrubInvalidXmlStrings(dirtyString As String, Optional replacement As String = "") As String
			'see Appendix B of the XML standard for details.
			'Note the _#1000 or _x1, _x2... schemas are okay 
			'     and so the following regEx finds instances of:  _#0000
			'(which are the ones that break xml parsers)
			Dim reg As Regex = New Regex("&#(0?x((?i)(0*FFF[E-F])|(0*7F)|(0*1[0-9A-F])|(0*[0-8BCEF]))|(0*6553[4-5])|(0*127)|(0*1[124-9])|(0*2[0-9])|(0*3[0-1])|(0*[0-8]));")
			' Example: "&#4;", "&#x1F;" and "&#65535;" are replaced, while "&#9;", "&#10;" and "&#13;"
			' are kept.
			Return reg.Replace(dirtyString, replacement)
		End Function

		''' <summary>
		''' Cleans the input XML string by removing any characters that cannot be interpreted as a valid XML character. This method will either
		''' remove any illegal characters (NOTE: replacement is empty string) or replace the illegal character (and any others of that specific char value)
		''' with the provided replacement string. The regex in <see cref="ScrubInvalidXmlStrings"/> above handles already encoded characters
		''' </summary>
		''' <param name="textInput"></param>
		''' <param name="replacement"></param>
		''' <returns></returns>
		Public Shared Function StripIllegalXmlCharacters(ByVal textInput As String, Optional ByVal replacement As String = Nothing) As String
			' Block XML already encodes high-order ASCII Control Chars Range 0-31 (x00-x1F)
			' Invalid Xml Chars: &#4; is an invalid xml character, so is &#8;
			' Valid Xml Chars: &#10; is an escaped newline char that is okay.
			Dim output As String

			' Nothing and empty input both return String.Empty, never Nothing.
			If (String.IsNullOrEmpty(textInput)) Then
				output = String.Empty
			Else
				Dim TAB As Char = Chr(&H9)
				Dim NEWLINE As Char = Chr(&HA)
				Dim CR As Char = Chr(&HD)
				Dim SPACE As Char = Chr(&H20)
				Dim UNICODE_LOW As Char = ChrW(&HFFFE)
				Dim UNICODE_HIGH As Char = ChrW(&HFFFF)

				' The capacity is only a starting size. Output grows past it when the replacement
				' is longer than one character.
				Dim outputCharList As New List(Of Char)(textInput.Length)

				' Straight Char by Char test for Xml Valid charset at the lowest level
				For Each currentChar As Char In textInput
					' Below space, only tab, LF and CR are legal XML. Other control characters are
					' dropped or replaced.
					If currentChar < SPACE Then
						' Char comparison for ASCII Filter
						If (currentChar = NEWLINE OrElse currentChar = TAB OrElse currentChar = CR) Then
							outputCharList.Add(currentChar)
						ElseIf (Not String.IsNullOrEmpty(replacement)) Then
							' Each illegal char becomes the whole replacement string: with "?",
							' "a" & Chr(1) & "b" becomes "a?b".
							For Each c As Char In replacement
								outputCharList.Add(c)
							Next
						End If
					ElseIf (currentChar < UNICODE_LOW) Then
						' Char comparison for max UNICODE byte values
						outputCharList.Add(currentChar)
					ElseIf (Not String.IsNullOrEmpty(replacement)) Then
						' Only U+FFFE and U+FFFF reach this branch, and each is replaced or
						' dropped.
						For Each c As Char In replacement
							outputCharList.Add(c)
						Next
					End If
				Next

				output = New String(outputCharList.ToArray())
			End If

			Return output
		End Function

		''' <summary>
		''' Returns the innerxml of the root node of an XDocument. The return value of XDocument's CreateReader method is a dumb reader that must be manually commanded
		''' to advance by way of its MoveToContent and Read methods. This difference in behavior results in different objects returned by ReadInnerXml when calling this
		''' method on an XDocument reader vs. calling it on an XmlDocument reader. XDocument's CreateReader method returns the Xml Document minus prolog and root node, whereas
		''' XmlDocument simple returns the node and its children after the reader is positioned there. Therefore, this method emulates the results you would see by calling ReadInnerXml
		''' an XmlDocument reader but for a XDocument reader.
		''' </summary>
		''' <param name="xDoc"></param>
		''' <returns></returns>
		Public Shared Function GetInnerXml(ByVal xDoc As System.Xml.Linq.XDocument) As String
			Dim document As XmlReader = xDoc.CreateReader()
			' MoveToContent skips the prolog onto the root element, so ReadInnerXml returns only
			' the root's children.
			document.MoveToContent()
			Return document.ReadInnerXml()
		End Function

	End Class
End Namespace
