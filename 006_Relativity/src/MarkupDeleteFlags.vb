''' <summary>
''' Specifies which kinds of markups are deleted.
''' </summary>
<Flags()>
Public Enum MarkupDeleteFlags
	''' <summary>
	''' Powers of two so kinds can be combined; 3 means both redaction kinds.
	''' </summary>
	NonFullPageRedactions = 1
	FullPageRedactions = 2
	Annotations = 4
End Enum
