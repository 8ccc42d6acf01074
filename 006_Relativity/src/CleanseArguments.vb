' Holds the settings for one cleanse operation on a field: the target field and artifact type, the
' action (ReplaceWhole, Append, Insert or FindReplace), the search text, a delimiter, and whether
' the replacement comes from literal text or from another field's artifact ID. Two shared
' converters turn strings into the nested enums without regard to case. Instances compare only by
' target field artifact ID, so sorting a list groups operations by field. The class is marked
' serializable.
Imports System

<Serializable()>
Public Class CleanseArguments : Implements IComparable
	Private _fieldArtifactID As Int32
	Private _action As ActionType
	Private _searchFor As String
	Private _delimiter As String
	Private _replaceWith As ReplaceWithType
	Private _replaceWithText As String
	Private _replaceWithFieldArtifactID As Int32
	Private _artifactTypeID As Int32

	Public Sub New()
		MyBase.New()
	End Sub
	Public Property FieldArtifactID() As Int32
		Get
			Return _fieldArtifactID
		End Get
		Set(ByVal value As Int32)
			_fieldArtifactID = value
		End Set
	End Property
	Public Property Action() As ActionType
		Get
			Return _action
		End Get
		Set(ByVal value As ActionType)
			_action = value
		End Set
	End Property
	Public Property SearchFor() As String
		Get
			Return _searchFor
		End Get
		Set(ByVal value As String)
			_searchFor = value
		End Set
	End Property
	Public Property Delimiter() As String
		Get
			Return _delimiter
		End Get
		Set(ByVal value As String)
			_delimiter = value
		End Set
	End Property
	Public Property ReplaceWith() As ReplaceWithType
		Get
			Return _replaceWith
		End Get
		Set(ByVal value As ReplaceWithType)
			_replaceWith = value
		End Set
	End Property
	Public Property ReplaceWithText() As String
		Get
			Return _replaceWithText
		End Get
		Set(ByVal value As String)
			_replaceWithText = value
		End Set
	End Property
	Public Property ReplaceWithFieldArtifactID() As Int32
		Get
			Return _replaceWithFieldArtifactID
		End Get
		Set(ByVal value As Int32)
			_replaceWithFieldArtifactID = value
		End Set
	End Property
	Public Property ArtifactTypeID() As Int32
		Get
			Return _artifactTypeID
		End Get
		Set(ByVal value As Int32)
			_artifactTypeID = value
		End Set
	End Property

	Public Shared Function ActionTypeConverter(ByVal value As String) As ActionType
		' Enum.Parse with ignoreCase True maps "append" and "APPEND" alike to Append. It also
		' accepts numeric strings such as "2" (Insert), and throws ArgumentException for unknown
		' names.
		Return CType([Enum].Parse(GetType(ActionType), value, True), ActionType)
	End Function


	Public Shared Function ReplaceTypeConverter(ByVal value As String) As ReplaceWithType
		Return CType([Enum].Parse(GetType(ReplaceWithType), value, True), ReplaceWithType)
	End Function

	Public Enum ActionType As Integer
		ReplaceWhole = 0
		Append = 1
		Insert = 2
		FindReplace = 3
	End Enum

	Public Enum ReplaceWithType As Integer
		Text = 0
		Field = 1
	End Enum

	Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
		' CType throws InvalidCastException when obj is another type. Nothing passes the cast,
		' then fails on that.FieldArtifactID.
		Dim that As CleanseArguments = CType(obj, CleanseArguments)
		' Only FieldArtifactID is compared, so 10 vs 7 gives 1. Two instances on the same field
		' with different actions compare equal (0).
		If (Me.FieldArtifactID > that.FieldArtifactID) Then Return 1
		If (Me.FieldArtifactID = that.FieldArtifactID) Then Return 0
		Return -1
	End Function
End Class
