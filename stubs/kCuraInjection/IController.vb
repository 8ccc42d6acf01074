' Stand-in for kCura.Injection.IController, the controller type that part 020's
' InjectionManager.SetController takes. InjectionManager calls no member of it.
Public Interface IController
End Interface
