' Describes a view by artifact ID, name and ViewType. Display strings such as "Admin
' Update/Delete" are converted by their position in GetViewTypeValues, whose empty first slot
' aligns each label's index with its enum value.
Option Explicit On

Imports System

Public Class ViewInfo

	Public Shared Function ParseViewType(ByVal input As String) As ViewType
		If String.IsNullOrWhiteSpace(input) Then
			Throw New ArgumentNullException(String.Format("Cannot parse empty or null strings into ViewTypes", input))
		End If

		' The lookup is exact and case-sensitive: "Search" sits at index 4 and becomes
		' ViewType.Search, while "search" gives -1. The check below rejects -1 and also 0, the
		' blank placeholder slot.
		Dim index As Integer = Array.IndexOf(Of String)(GetViewTypeValues(), input)
		If index < 1 Then
			Throw New InvalidCastException(String.Format("'{0}' is an unknown ViewType", input))
		Else
			Return CType(index, ViewType)
		End If

	End Function

	Public Sub New()
	End Sub
	Public Sub New(ByVal artifactID As Integer, ByVal name As String, ByVal viewType As String)
		Me.ArtifactID = artifactID
		Me.Name = name
		Me.Type = ParseViewType(viewType)
	End Sub

	Protected _ArtifactID As Integer
	Public Property ArtifactID() As Integer
		Get
			Return _ArtifactID
		End Get
		Set(ByVal value As Integer)
			_ArtifactID = value
		End Set
	End Property

	Protected _Name As String
	Public Property Name() As String
		Get
			Return _Name
		End Get
		Set(ByVal value As String)
			_Name = value
		End Set
	End Property

	Public Enum ViewType As Integer
		Developer = 1
		AdminUpdate = 2
		AdminUpdateDelete = 3
		Search = 4
	End Enum

	Protected _Type As ViewType
	Public Property Type() As ViewType
		Get
			Return _Type
		End Get
		Set(ByVal value As ViewType)
			_Type = value
		End Set
	End Property

	''' <summary>
	''' The array order must match the ViewType values, so adding an enum member means inserting its
	''' label at the same index here.
	''' </summary>
	Public Shared Function GetViewTypeValues() As String()
		Return New String() {"", "Developer", "Admin Update", "Admin Update/Delete", "Search"}
	End Function

	Public Shared Function GetSearchFreeViewTypeValues() As String()
		Return New String() {"", "Developer", "Admin Update", "Admin Update/Delete"}
	End Function

End Class
