Imports System.Collections.Generic


Namespace Query

	''' <summary>
	''' Specifies the mathematical or boolean operator used
	''' for defining query criteria.
	''' </summary>
	Public Enum [Operator]

		''' <summary>
		''' Specifies whether a value is Equal To another value.
		''' </summary>
		EqualTo = 0

		''' <summary>
		''' Specifies whether a value is greater than another value.
		''' </summary>
		GreaterThan = 1

		''' <summary>
		''' Specifies whether a value is greater than or equal to 
		''' anther value.
		''' </summary>
		GreaterThanEqualTo = 2

		''' <summary>
		''' Specifies whether a value is less than another value.
		''' </summary>
		LessThan = 3

		''' <summary>
		''' Specifies whether a value is less than or equal to 
		''' anther value.
		''' </summary>
		LessThanEqualTo = 4

		''' <summary>
		''' Deprecated. Use the version in <see cref="BooleanOperator"></see>.
		''' </summary>
		<Obsolete("The And Operator has been deprecated. Use the version in BooleanOperator instead.")>
		[And] = 5

		''' <summary>
		''' Deprecated. Use the version in <see cref="BooleanOperator "></see>.
		''' </summary>
		<Obsolete("The Or Operator has been deprecated. Use the version in BooleanOperator instead.")>
		[Or] = 6

		''' <summary>
		''' Deprecated. Use Negate on the parent object instead.
		''' </summary>
		<Obsolete("The Not operator has been deprecated. Use the Negate property on the Condition object instead.")>
		[Not] = 7

		''' <summary>
		''' Specifies that the containing match on list
		''' field must have a value and that it is like
		''' the given value(s).
		''' </summary>
		Search = 8

		''' <summary>
		''' Specifies that a value is set or not.
		''' </summary>
		IsSet = 9

		''' <summary>
		''' Specifies whether a value is Like a another value.
		''' </summary>
		[Like] = 10


		''' <summary>
		''' Specifies whether a value is equal to a value
		''' in an array of values.  All values must be of the
		''' same type.
		''' </summary>
		[In] = 11


		''' <summary>
		''' Specifies whether a value is between two other values.
		''' All values must be of the same type.
		''' </summary>
		Between = 12

	End Enum

End Namespace
