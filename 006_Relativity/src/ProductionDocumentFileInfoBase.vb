''' <summary>
''' Serializable record of one production document file: its source and image GUIDs, its Bates
''' number and its image size. The GUIDs are kept as strings, not Guid values, so their text passes
''' through unchanged.
''' </summary>
<System.Serializable()> _
Public Class ProductionDocumentFileInfoBase
	Private _sourceGuid As String
	Public Property SourceGuid() As String
		Get
			Return _sourceGuid
		End Get
		Set(ByVal value As String)
			_sourceGuid = value
		End Set
	End Property

	Private _imageGuid As String
	Public Property ImageGuid() As String
		Get
			Return _imageGuid
		End Get
		Set(ByVal value As String)
			_imageGuid = value
		End Set
	End Property

	Private _batesNumber As String
	Public Property BatesNumber() As String
		Get
			Return _batesNumber
		End Get
		Set(ByVal value As String)
			_batesNumber = value
		End Set
	End Property

	Private _imageSize As Long
	Public Property ImageSize() As Long
		Get
			Return _imageSize
		End Get
		Set(ByVal value As Long)
			_imageSize = value
		End Set
	End Property

End Class
