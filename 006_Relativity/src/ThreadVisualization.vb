''' <summary>
''' Contains the different types of Analytics indices that can be built.
''' </summary>
Public Enum AnalyticsUsageType
	'**NOTE** These values are stored in SQL and cannot be changed.
	StructuredAnalytics = 0
	ConceptualAnalytics = 1
	ConceptualAnalytics_Svm = 2
End Enum

''' <summary>
''' Contains different methods to prevent email threads from being "hidden" from a reviewer.
''' </summary>
Public Class ThreadVisualization

	''' <summary>
	''' Provides options on how the thread will be visualized.
	''' </summary>
	Public Enum VisualizationType
		'**NOTE** These values are stored in SQL and cannot be changed.
		StandardList = 0
		IndentedList = 1
	End Enum

	''' <summary>
	''' Provides options for how the thread will be identified.
	''' </summary>
	Public Enum ThreadMethod
		'**NOTE** These values are stored in SQL and cannot be changed.
		ConversationIndex = 0
		Equivio = 1
		Numeric = 2
	End Enum

	''' <summary>
	''' Returns the friendly name of <typeparamref name="VisualizationType"/>
	''' by the <paramref name="value"/>.
	''' </summary>
	Shared Function GetFriendlyNameByEnumValue(ByVal value As VisualizationType) As String
		Select Case value
			Case ThreadVisualization.VisualizationType.StandardList
				Return "Standard List"
			Case ThreadVisualization.VisualizationType.IndentedList
				Return "Indented List"
			' Any other value, such as an undefined integer cast to the enum, returns an empty
			' string rather than throwing.
			Case Else
				Return ""
		End Select
	End Function

	''' <summary>
	''' Returns the friendly name of <typeparamref name="ThreadMethod"/>
	''' by the <paramref name="value"/>.
	''' </summary>
	Shared Function GetFriendlyNameByEnumValue(ByVal value As ThreadMethod) As String
		' The argument's enum type decides which GetFriendlyNameByEnumValue overload runs.
		Select Case value
			Case ThreadVisualization.ThreadMethod.ConversationIndex
				Return "Conversation Index"
			Case ThreadVisualization.ThreadMethod.Equivio
				Return "Equivio"
			Case ThreadVisualization.ThreadMethod.Numeric
				Return "Numeric"
			' Same empty-string fallback as the VisualizationType overload.
			Case Else
				Return ""
		End Select
	End Function
End Class
