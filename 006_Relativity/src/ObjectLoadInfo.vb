' Carries an artifact type ID alongside whatever NativeLoadInfo holds, and is marked serializable
' so instances can be serialized.
Imports System.Xml.Serialization

<System.Serializable()>
Public Class ObjectLoadInfo
	Inherits NativeLoadInfo

#Region "Member Variables"

	Private _artifactTypeID As Integer

#End Region

#Region "Accessors"

	Public Property ArtifactTypeID As Integer
		Get
			Return _artifactTypeID
		End Get
		Set(ByVal value As Integer)
			_artifactTypeID = value
		End Set
	End Property

#End Region
End Class
