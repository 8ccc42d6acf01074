Namespace Utility.MassAssign
	''' <summary>
	''' Relates the name of objects that are permitted to have values set on them to their degree of assignability.
	''' </summary>
	Public Enum Assignable
		''' <summary>
		''' The named property or field can accept the incoming value, but will never send it back out.
		''' </summary>
		[Read] = 1
		
		''' <summary>
		''' The named property or field will always return the default value.
		''' </summary>
		Write = 2
		
		''' <summary>
		''' The named property or field is fully bidirectional and can both be read from and written to.
		''' </summary>
		ReadWrite = 3
	End Enum
End Namespace
