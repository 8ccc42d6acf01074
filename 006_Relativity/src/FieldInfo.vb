'Field information, when references from a View
Public Class FieldInfo
	Inherits FieldInfoBase
	''' <summary>
	''' Starts as an empty string rather than Nothing, so FormatString reads "" until it is set.
	''' </summary>
	Private _formatString As String = ""
	Private _isUnicodeEnabled As Boolean
	''' <summary>
	''' Nothing means no import behavior has been chosen, and HasValue tells that apart from the
	''' four choices.
	''' </summary>
	Private _ImportBehavior As Nullable(Of ImportBehaviorChoice)

	''' <summary>
	''' Values start at 1, so a stored zero matches no member.
	''' </summary>
	Public Enum ImportBehaviorChoice
		LeaveBlankValuesUnchanged = 1
		ReplaceBlankValuesWithIdentifier = 2
		ObjectFieldContainsArtifactId = 3
		ChoiceFieldIgnoreDuplicates = 4
	End Enum

	Public Sub New()
	End Sub

	Public Property FormatString() As String
		Get
			Return _formatString
		End Get
		Set(ByVal Value As String)
			_formatString = Value
		End Set
	End Property

	Public Property IsUnicodeEnabled() As Boolean
		Get
			Return Me._isUnicodeEnabled
		End Get
		Set(ByVal value As Boolean)
			Me._isUnicodeEnabled = value
		End Set
	End Property


	Public Property ImportBehavior As Nullable(Of ImportBehaviorChoice)
		Get
			Return Me._ImportBehavior
		End Get
		Set(ByVal value As Nullable(Of ImportBehaviorChoice))
			Me._ImportBehavior = value
		End Set
	End Property

End Class
