' Builds on a ViewFieldInfo passed to the base constructor, then sets DataSource to the given
' string.
Imports System.Runtime.Serialization

<Serializable>
<DataContract>
Public Class EditColumnAclViewFieldInfo : Inherits ViewFieldInfo

	Public Sub New(ByVal viewFieldInfo As ViewFieldInfo, dataSource As String)
		MyBase.New(viewFieldInfo)
		Me.DataSource = dataSource
	End Sub

End Class
