''' <summary>
''' Different options available to configure reading and rendering
''' sources from Relativity
''' </summary>
<Serializable()>
Public Class ReadRenderingOptions

	Public Sub New()
		' New instances default to Trimmed long-text treatment unless callers set
		' LongTextTreatment themselves.
		LongTextTreatment = QueryRenderingOptions.LongTextTransformType.Trimmed
	End Sub

	Private _LongTextTreatment As Relativity.QueryRenderingOptions.LongTextTransformType
	Public Property LongTextTreatment() As QueryRenderingOptions.LongTextTransformType
		Get
			Return _LongTextTreatment
		End Get
		Set(ByVal value As QueryRenderingOptions.LongTextTransformType)
			_LongTextTreatment = value
		End Set
	End Property

	''' <summary>
	''' Nullable. Nothing means no maximum return length has been set, and no range check is applied
	''' here.
	''' </summary>
	Private _LongTextMaxReturnLength As Integer?
	Public Property LongTextMaxReturnLength() As Integer?
		Get
			Return _LongTextMaxReturnLength
		End Get
		Set(ByVal value As Integer?)
			_LongTextMaxReturnLength = value
		End Set
	End Property

End Class
