Namespace Config
	''' <summary>
	''' Settings values shared by the section dictionaries: one Hashtable of name to value per
	''' section.
	''' </summary>
	Public Class Collection
		Public ReadOnly SectionHash As New Hashtable(StringComparer.OrdinalIgnoreCase)
		Public LastRefresh As DateTime
	End Class
End Namespace
