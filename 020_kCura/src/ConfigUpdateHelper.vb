' Edits XmlDocument configuration trees by finding or building elements from slash-separated XPath
' paths, setting attributes, removing elements that match attribute criteria, and rendering the
' document as tab-indented text. EnsureNode and CreateNode call each other, so a missing path is
' built downward from its nearest existing ancestor, one element per segment. The removal methods
' first collect their matches and only then detach them from their parents. The namespace-aware
' overloads create each new element in the namespace of the parent it is attached to.
Imports System.Text
Imports System.Xml

Public Class ConfigUpdateHelper

    Public Sub EnsureAttribute(ByVal doc As XmlDocument, ByVal node As XmlNode, ByVal attributeName As String, ByVal attributeValue As String)
        ' A null node throws, and so does a node with no attribute collection, such as a text
        ' node. doc is only used when the attribute has to be created.
        If node Is Nothing OrElse node.Attributes Is Nothing Then Throw New ArgumentNullException("node")
        If node.Attributes(attributeName) Is Nothing Then
            Dim attr As XmlAttribute = doc.CreateAttribute(attributeName)
            attr.Value = attributeValue
            node.Attributes.Append(attr)
        End If
        ' This runs on both branches, so an existing attribute is overwritten with attributeValue.
        node.Attributes(attributeName).Value = attributeValue
    End Sub

    Public Function EnsureNode(ByVal doc As XmlDocument, ByVal path As String) As XmlNode
        If doc Is Nothing Then Throw New ArgumentNullException("doc")
        If path Is Nothing Then Throw New ArgumentNullException("path")
        ' A path that already selects a node returns that node untouched. Only a miss leads to
        ' creation.
        Dim retval As XmlNode = doc.SelectSingleNode(path)
        If retval Is Nothing Then
            retval = CreateNode(doc, path)
        End If
        Return retval
    End Function

    Public Function EnsureNode(ByVal doc As XmlDocument, ByVal path As String, ByVal namespaceManager As XmlNamespaceManager) As XmlNode
        If doc Is Nothing Then Throw New ArgumentNullException("doc")
        If path Is Nothing Then Throw New ArgumentNullException("path")
        Dim retval As XmlNode = doc.SelectSingleNode(path, namespaceManager)
        If retval Is Nothing Then
            retval = CreateNode(doc, path, namespaceManager)
        End If
        Return retval
    End Function

    Public Function CreateNode(ByVal doc As XmlDocument, ByVal path As String) As XmlNode
        Dim parentNode As XmlNode = Nothing
        ' The path must contain "/", because with none LastIndexOf gives -1 and Substring throws.
        ' Example: "/configuration/appSettings/add" gives the parent "/configuration/appSettings"
        ' and the element name "add".
        Dim parentPath As String = path.Substring(0, path.LastIndexOf("/"))

        ' Ancestors are ensured first, recursing through EnsureNode until a segment that already
        ' exists is reached.
        Me.EnsureNode(doc, parentPath)

        Dim node As XmlElement
        node = doc.CreateElement(path.Substring(path.LastIndexOf("/") + 1))
        ' The empty text child makes the element serialize as "<add></add>" and keeps
        ' RemoveNodeIfEmpty from treating it as empty.
        node.AppendChild(doc.CreateTextNode(String.Empty))

        Dim parentNodeXPath As XmlNode = doc.SelectSingleNode(parentPath)
        If (parentNodeXPath IsNot Nothing) Then
            parentNode = parentNodeXPath.AppendChild(node)
        End If

        ' Holds the newly appended element, since AppendChild returns the node it added, or
        ' Nothing when the parent lookup failed.
        Return parentNode
    End Function

    Public Function CreateNode(ByVal doc As XmlDocument, ByVal path As String, ByVal namespaceManager As XmlNamespaceManager) As XmlNode
        Dim parentNode As XmlNode = Nothing
        Dim parentPath As String = path.Substring(0, path.LastIndexOf("/"))

        Me.EnsureNode(doc, parentPath)

        Dim parentNodeXPath As XmlNode = doc.SelectSingleNode(parentPath, namespaceManager)
        If (parentNodeXPath IsNot Nothing) Then
            Dim node As XmlElement
            ' The new element takes the parent's NamespaceURI, so it sits in the same namespace as
            ' the parent it is appended to.
            node = doc.CreateElement(path.Substring(path.LastIndexOf("/") + 1), parentNodeXPath.NamespaceURI)
            node.AppendChild(doc.CreateTextNode(String.Empty))

            parentNode = parentNodeXPath.AppendChild(node)
        End If

        Return parentNode
    End Function

    Public Function CreateChildNode(ByVal doc As XmlDocument, ByVal parentNode As XmlNode, ByVal nodePath As String) As XmlNode
        Dim childNode As XmlNode = Nothing

        If (parentNode IsNot Nothing) Then
            Dim node As XmlElement
            ' Only the last segment of nodePath names the element. No ancestors are created and,
            ' unlike CreateNode, no empty text child is added. The result is Nothing when
            ' parentNode is Nothing.
            node = doc.CreateElement(nodePath.Substring(nodePath.LastIndexOf("/") + 1), parentNode.NamespaceURI)
            childNode = parentNode.AppendChild(node)
        End If

        Return childNode
    End Function

    Public Sub RemoveNodesByAllAttributes(ByVal nodelist As XmlNodeList, ByVal allAttributes As IDictionary(Of String, String))
        If nodelist IsNot Nothing AndAlso allAttributes IsNot Nothing Then

            Dim nodes As List(Of XmlNode) = New List(Of XmlNode)

            For Each node As XmlNode In nodelist
                ' This is an exact match on the attribute set, because the counts must be equal.
                ' Example: {key="a", value="1"} matches <add key="a" value="1"/> but not <add
                ' key="a" value="1" x="2"/>.
                If (node.Attributes IsNot Nothing) AndAlso node.Attributes.Count = allAttributes.Count Then
                    'We need to confirm the provided node has all the attributes provided in the allAttributes dictionary
                    Dim containsAllCriteria As Boolean = True
                    For Each attributeKVP As KeyValuePair(Of String, String) In allAttributes
                        ' String.Equals here is ordinal and case-sensitive, so "True" does not
                        ' match "true".
                        If node.Attributes(attributeKVP.Key) Is Nothing OrElse Not String.Equals(node.Attributes(attributeKVP.Key).Value, attributeKVP.Value) Then
                            containsAllCriteria = False
                            Exit For
                        End If
                    Next
                    'At this point, we have attributes that pass our test for criteria, so we grab those nodes
                    If containsAllCriteria Then nodes.Add(node)
                End If
            Next

            'Now that we have isolated all the nodes that needed the provided criteria, we remove them
            For Each node In nodes
                ' Removal waits until enumeration has finished, so the list is not altered while
                ' it is being walked.
                Dim parent As XmlNode = node.ParentNode
                If parent IsNot Nothing Then
                    parent.RemoveChild(node)
                End If
            Next
        End If
    End Sub

    Public Sub RemoveNodeIfEmpty(ByVal nodelist As XmlNodeList)
        ' Only the first node in the list is examined and removed, and only when it has no child
        ' nodes at all.
        If nodelist IsNot Nothing AndAlso nodelist.Count <> 0 AndAlso nodelist.Item(0).ChildNodes.Count <= 0 Then
            Dim parent As XmlNode = nodelist.Item(0).ParentNode
            If parent IsNot Nothing Then
                parent.RemoveChild(nodelist.Item(0))
            End If
        End If
    End Sub

    Public Sub RemoveNodesByAttribute(ByVal nodelist As XmlNodeList, ByVal attributeName As String, ByVal expectedValue As String)
        ' The comparison ignores case under the invariant culture, so "TRUE" matches "true".
        RemoveNodesByAttribute(nodelist, attributeName, Function(input As String) String.Equals(input, expectedValue, StringComparison.InvariantCultureIgnoreCase))
    End Sub

    Public Sub RemoveNodesByAttribute(ByVal nodelist As XmlNodeList, ByVal attributeName As String, ByVal compare As Func(Of String, Boolean))
        If nodelist IsNot Nothing Then
            Dim miscNodes As List(Of XmlNode) = New List(Of XmlNode)

            For Each node As XmlNode In nodelist
                ' Nodes that lack the attribute are never passed to compare and are kept.
                If node.Attributes IsNot Nothing AndAlso node.Attributes(attributeName) IsNot Nothing AndAlso compare(node.Attributes(attributeName).Value) Then
                    miscNodes.Add(node)
                End If
            Next

            'Now that we have isolated all the nodes that needed the provided criteria, we remove them
            For Each node In miscNodes
                ' As above, detaching happens only after all matches are collected.
                Dim parent As XmlNode = node.ParentNode
                If parent IsNot Nothing Then
                    parent.RemoveChild(node)
                End If
            Next
        End If
    End Sub

    Public Function GetFormattedXml(doc As XmlDocument) As String
        Dim sb As StringBuilder = New StringBuilder()
        Dim t As XmlTextWriter = New XmlTextWriter(New IO.StringWriter(sb))

        ' Each nesting level is indented by one tab character.
        t.Formatting = Formatting.Indented
        t.IndentChar = vbTab
        t.Indentation = 1

        doc.WriteTo(t)

        Return sb.ToString()
    End Function
End Class
