Namespace Data.RowFilter
	''' <summary>
	''' Represents the operators for use in SQL SELECT WHERE clauses.
	''' </summary>
	Public Enum OperatorEnum
		''' <summary>
		''' NotSet = 0 is the value of an unassigned OperatorEnum variable.
		''' </summary>
		NotSet = 0
		BeginsWith = 1
		EndsWith = 2
		Contains = 3
		Equals = 4
		[Is] = 5
		IsGreaterThan = 6
		IsGreaterThanOrEqualTo = 7
		IsLessThan = 8
		IsLessThanOrEqualTo = 9
		LogicalAnd = 10
		LogicalOr = 11
		LogicalNot = 12
		[In] = 13
		Between = 14
	End Enum
End Namespace
