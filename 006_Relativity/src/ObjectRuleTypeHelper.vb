''' <summary>
''' Turns ObjectRule values into labelled name/value pairs for a dropdown, and parses rule names
''' back into the enum. The dropdown labels are display text, not enum member names, so they cannot
''' be passed to Parse.
''' </summary>
Public Class ObjectRuleType
	Public Property Name As String
	Public Property Value As Integer
End Class

Public Class ObjectRuleTypeHelper
	''' <summary>
	''' Enum.Parse matches member names case-sensitively, also accepts numeric strings, and throws
	''' ArgumentException for an unknown name; its Object result converts implicitly to ObjectRule.
	''' </summary>
	Public Shared Function Parse(ByVal toParse As String) As ObjectRule
		Return [Enum].Parse(GetType(ObjectRule), toParse)
	End Function

	''' <summary>
	''' Lists ten rules in display order, not numeric order; ListOptions and the unit-test member
	''' are left out.
	''' </summary>
	Public Shared Function GetAllToPopulateDropdown() As List(Of ObjectRuleType)
		Return New List(Of ObjectRuleType) From
		{
			New ObjectRuleType With {.Name = "Default Layout", .Value = ObjectRule.DefaultLayout},
			New ObjectRuleType With {.Name = "Custom Single Object Add Link Visibility", .Value = ObjectRule.CustomSingleObjectAddLinkVisibility},
			New ObjectRuleType With {.Name = "Default Layout on New", .Value = ObjectRule.DefaultLayoutOnNew},
			New ObjectRuleType With {.Name = "Global Button Visibility", .Value = ObjectRule.GlobalButtonVisibility},
			New ObjectRuleType With {.Name = "Mass Action Visibility", .Value = ObjectRule.MassActionVisibility},
			New ObjectRuleType With {.Name = "New Button Override", .Value = ObjectRule.NewButtonOverride},
			New ObjectRuleType With {.Name = "Choice Behavior", .Value = ObjectRule.ChoiceAddLinkVisibility},
			New ObjectRuleType With {.Name = "Sub-List Button Visibility", .Value = ObjectRule.ConditionalButtonVisibility},
			New ObjectRuleType With {.Name = "Override View Link URL", .Value = ObjectRule.OverrideViewLinkURL},
			New ObjectRuleType With {.Name = "Override Edit Link URL", .Value = ObjectRule.OverrideEditLinkURL}
		}
	End Function
End Class
