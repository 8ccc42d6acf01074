' Holds four strings naming the header and footer to add to a transcript and the header and footer
' to remove from it. They are set together through the constructor and can be changed later
' through the properties. The class is marked serializable so the arguments can be serialized.
Imports System.Xml.Serialization

<System.Serializable()> _
Public Class ProcessTranscriptArguments
	Private _headerToAdd As String
	Public Property HeaderToAdd() As String
		Get
			Return _headerToAdd
		End Get
		Set(ByVal value As String)
			_headerToAdd = value
		End Set
	End Property

	Private _footerToAdd As String
	Public Property FooterToAdd() As String
		Get
			Return _footerToAdd
		End Get
		Set(ByVal value As String)
			_footerToAdd = value
		End Set
	End Property

	Private _headerToRemove As String
	Public Property HeaderToRemove() As String
		Get
			Return _headerToRemove
		End Get
		Set(ByVal value As String)
			_headerToRemove = value
		End Set
	End Property

	Private _footerToRemove As String
	Public Property FooterToRemove() As String
		Get
			Return _footerToRemove
		End Get
		Set(ByVal value As String)
			_footerToRemove = value
		End Set
	End Property

	''' <summary>
	''' Arguments are stored in the same order as the properties; none is checked, so Nothing is
	''' kept as given.
	''' </summary>
	Public Sub New(ByVal headerToAdd As String, ByVal footerToAdd As String, ByVal headerToRemove As String, ByVal footerToRemove As String)
		_headerToAdd = headerToAdd
		_footerToAdd = footerToAdd
		_headerToRemove = headerToRemove
		_footerToRemove = footerToRemove
	End Sub
End Class
