''' <summary>
''' Serializable. Every string property starts as Nothing.
''' </summary>
<Serializable()> _
Public Class FileInfoBase

#Region "Members"
	''' <summary>
	''' Each backing field stores exactly what its setter receives, with no validation, trimming or
	''' copying.
	''' </summary>
	Private _fileName As String
	Private _fileGuid As String
	Private _identifier As String
	Private _location As String
#End Region

#Region "Constructors"
	''' <summary>
	''' Leaves every field unset, so callers must assign properties after construction.
	''' </summary>
	Public Sub New()

	End Sub
#End Region

#Region "Properties"
	Public Property FileName() As String
		Get
			Return _fileName
		End Get
		Set(ByVal value As String)
			' Value and value name the same parameter, because Visual Basic identifiers ignore
			' case.
			_fileName = Value
		End Set
	End Property
	''' <summary>
	''' Any string is accepted here; nothing checks GUID format.
	''' </summary>
	Public Property FileGuid() As String
		Get
			Return _fileGuid
		End Get
		Set(ByVal value As String)
			_fileGuid = value
		End Set
	End Property
	Public Property Identifier() As String
		Get
			Return _identifier
		End Get
		Set(ByVal value As String)
			_identifier = value
		End Set
	End Property
	Public Property Location() As String
		Get
			Return _location
		End Get
		Set(ByVal value As String)
			_location = value
		End Set
	End Property
#End Region
End Class
