Imports System.Runtime.Serialization

<Serializable>
<DataContract>
Public Class EditColumnSingleValueViewFieldInfo : Inherits ViewFieldInfo

	Private ReadOnly _hasPermission As Boolean

	''' <summary>
	''' Has the user requesting the permission info been granted edit permissions on this field
	''' </summary>
	Public ReadOnly Property HasPermission As Boolean
		Get
			Return _hasPermission
		End Get
	End Property

	''' <summary>
	''' Builds from the given field info through the base constructor. The permission flag is
	''' fixed once constructed, because its backing field is ReadOnly.
	''' </summary>
	Public Sub New(ByVal viewFieldInfo As ViewFieldInfo, hasPermission As Boolean)
		MyBase.New(viewFieldInfo)
		Me._hasPermission = hasPermission
	End Sub
End Class
