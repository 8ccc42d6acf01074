' Integer codes for annotation types (0 to 2) and for the style of a highlight-or-redact
' annotation (10 and 11); the two ranges don't overlap, so the groups never share a value.
Option Explicit On
Option Strict On

Public Class OIAnnotationConstants

' annotation types -------------------------------------------------------------------------------
	Public Const ANNOTATION_TYPE_HIGHLIGHT_OR_REDACT As Integer = 0
	Public Const ANNOTATION_TYPE_LINK As Integer = 1
	Public Const ANNOTATION_TYPE_TAG As Integer = 2


	' hilite style ----------------------------------------------------------------------------------
	Public Const HILITE_STYLE_HIGHLIGHT As Integer = 10
	Public Const HILITE_STYLE_REDACTION As Integer = 11

End Class
