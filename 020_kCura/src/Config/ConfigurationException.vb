Namespace Config
	''' <summary>
	''' A setting the program needs is missing or unusable.
	''' </summary>
	<Serializable()>
	Public Class ConfigurationException
		Inherits Exception

		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub

		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

	End Class
End Namespace
