' Offers enum description lookup by delegating to EnumHelper.GetExecutionTypeDescription.
Namespace Utility
Public Module EnumExtensions
	Public Function GetDescription(ByVal value As [Enum]) As String
		Return EnumHelper.GetExecutionTypeDescription(value)
	End Function
End Module
End Namespace
