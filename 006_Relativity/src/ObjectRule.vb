Imports System.ComponentModel

#If EnumsOnly = "" Then
#End If


Public Enum ObjectRule


	''' <summary>
	''' Kept far below the real rules so it never clashes with one.
	''' </summary>
	DONOTUSE_ThisIsForUnitTest = -999

	''' <summary>
	''' Used for specifing a default layout.
	''' </summary>
	DefaultLayout = 0

	''' <summary>
	''' Used for specifing a default layout for newly created artifacts.
	''' </summary>
	DefaultLayoutOnNew = 1

	''' <summary>
	''' Used for specifying New, Embedded Text, and Tally buttons.
	''' </summary>
	<Description("Global Button Visibility")>
	GlobalButtonVisibility = 2

	''' <summary>
	''' Used for specifying New, Delete, Show and Add link, Edit and Add link, Remove, and Remove current buttons.
	''' </summary>
	ConditionalButtonVisibility = 3
	ListOptions = 4
	ChoiceAddLinkVisibility = 5
	<Description("New Button Override")>
	NewButtonOverride = 6

	CustomSingleObjectAddLinkVisibility = 7
	''' <summary>
	''' No member has the value 8; numbering skips from 7 to 9.
	''' </summary>
	MassActionVisibility = 9

	''' <summary>
	''' Used for overwriting the url for the 'preview' icon in list views
	''' </summary>
	<Description("Override View Link URL")>
	OverrideViewLinkURL = 10

	''' <summary>
	''' Used for overwriting the url for the 'edit' icon in list views
	''' </summary>
	<Description("Override Edit Link URL")>
	OverrideEditLinkURL = 11
End Enum

#If EnumsOnly = "" Then

#End If
