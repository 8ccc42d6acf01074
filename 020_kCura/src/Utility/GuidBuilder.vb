' Hands out one lazily created shared instance; the overridable NewGuid and protected constructor
' let a subclass replace plain random GUID generation.
Imports System

Namespace Utility
	Public Class GuidBuilder

		Private Shared ReadOnly _instance As New Lazy(Of GuidBuilder)(Function() New GuidBuilder())
		Protected Sub New()
		End Sub
		Public Shared ReadOnly Property Instance As GuidBuilder
			Get
				Return _instance.Value
			End Get
		End Property

		Public Overridable Function NewGuid() As Guid
			Return Guid.NewGuid()
		End Function
	End Class


End Namespace
