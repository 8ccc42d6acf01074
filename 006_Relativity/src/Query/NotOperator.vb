Namespace Query

	''' <summary>
	''' Specifies unary operators used for defining query criteria.
	''' </summary>
	<Obsolete("NotOperator has been deprecated. Use the Negate property on the Condition object instead.")>
	Public Enum NotOperator


		''' <summary>
		''' Specifies Not
		''' </summary>
		[Not] = 7

	End Enum

End Namespace
