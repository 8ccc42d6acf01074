Namespace Query

	''' <summary>
	''' For the sort of fuzzy query 
	''' </summary>
	Public Enum LikeOperatorType

		''' <summary>
		''' For the sort of fuzzy query 
		''' </summary>
		Contains = 0
		''' <summary>
		''' Contains is zero, so it is the default when none is set.
		''' </summary>
		BeginsWith = 1
		EndsWith = 2
	End Enum


End Namespace
