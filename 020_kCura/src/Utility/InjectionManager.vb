' Gives the program one lazily created shared instance whose injection-point methods have empty
' bodies. Because of the Conditional attribute, calls to these methods are compiled in only where
' the calling code defines EnableInjections.
Namespace Utility
	Public Class InjectionManager
		Public Shared ReadOnly Property Instance() As InjectionManager
			Get
				Return _instance.Value
			End Get
		End Property

		''' <summary>
		''' System.Lazy builds the instance on the first read of Instance and, by default, creates
		''' it only once even across threads.
		''' </summary>
		Private Shared ReadOnly _instance As New System.Lazy(Of InjectionManager)(Function() New InjectionManager())

		Protected Sub New()

		End Sub

		<System.Diagnostics.Conditional("EnableInjections")>
		Public Sub SetController(ByVal controller As kCura.Injection.IController)
		End Sub

		<System.Diagnostics.Conditional("EnableInjections")>
		Public Sub Evaluate(ByVal injectionPointID As String)
		End Sub

		<System.Diagnostics.Conditional("EnableInjections")>
		Public Sub Evaluate(ByVal injectionPointGuid As Guid)
		End Sub

		<System.Diagnostics.Conditional("EnableInjections")>
		Public Sub Evaluate(ByVal injectionPointID As String, ByVal parameters As IEnumerable(Of Object))
		End Sub
	End Class
End Namespace
