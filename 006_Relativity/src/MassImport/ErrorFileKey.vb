' Carries two unrelated string keys, OpticonKey and LogKey, through plain get/set properties that
' store values unchecked; both start as Nothing.
Namespace MassImport
	Public Class ErrorFileKey

		Private _opticonKey As String
		Private _logKey As String

		Public Property OpticonKey() As String
			Get
				Return _opticonKey
			End Get
			Set(ByVal value As String)
				_opticonKey = value
			End Set
		End Property

		Public Property LogKey() As String
			Get
				Return _logKey
			End Get
			Set(ByVal value As String)
				_logKey = value
			End Set
		End Property
	End Class
End Namespace
