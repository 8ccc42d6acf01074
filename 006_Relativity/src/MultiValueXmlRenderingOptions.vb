''' <summary>
''' Holds two plain settings: whether to exclude the root node and the name of each value node.
''' ValueNodeName stays Nothing until it is assigned.
''' </summary>
Public Class MultiValueXmlRenderingOptions
  Private _ExcludeRootNode As Boolean
  Private _ValueNodeName As String
  Public Property ExcludeRootNode() As Boolean
    Get
      Return _ExcludeRootNode
    End Get
    Set(ByVal Value As Boolean)
      _ExcludeRootNode = Value
    End Set
  End Property
  Public Property ValueNodeName() As String
    Get
      Return _ValueNodeName
    End Get
    Set(ByVal Value As String)
      _ValueNodeName = Value
    End Set
  End Property
End Class
