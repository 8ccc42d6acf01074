Namespace Query

	''' <summary>
	''' The values 5 and 6 match the obsolete Operator.And and Operator.Or.
	''' </summary>
	Public Enum BooleanOperator

		''' <summary>
		''' Specifies that both conditions need to be fulfilled.
		'''</summary>
		[And] = 5
		''' <summary>
		''' Specifies that at least one of two conditions need to be fulfilled.
		''' </summary>
		[Or] = 6

	End Enum

End Namespace
