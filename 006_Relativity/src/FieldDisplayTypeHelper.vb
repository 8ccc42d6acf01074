Public Class FieldDisplayTypeHelper

	''' <summary>
	''' Values are explicit and not contiguous (13 to 15 and 17 to 18 are unassigned), so new
	''' members need explicit numbers. Trailing notes name the matching storage type.
	''' </summary>
	Public Enum FieldDisplayType
		Text = 0 'Varchar
		MultilineText = 1 'Text
		[Decimal] = 2
		[Integer] = 3 'Integer
		CodeDropDown = 4 'Code
		CodeRadioButtonList = 5
		[Date] = 6 'Date / Datetime
		BooleanDropDown = 7 'Boolean
		Currency = 8 'Currency
		CheckBox = 9 'Boolean
		CodeCheckBoxList = 10
		RichText = 11 'Layout Text
		File = 12 'File
		ObjectPicker = 16 'Object
		UserDropdown = 19
		UserPicker = 20 'User
		MultiCodePicker = 21 'MultiCode
		ObjectsPicker = 22 'Objects
		SingleCodePicker = 23
		BooleanRadioButton = 24
		ObjectDropDown = 25
		RichTextInline = 26
	End Enum
End Class
