' Sort fixed to RankFieldInfo.RankField; callers choose only the direction, given as text or as a
' SortDirectionType.
Imports System.Runtime.Serialization
Imports Relativity.Constant

Namespace Query
	<Serializable(), DataContract()> _
	Public Class SortRank
		Inherits Sort

		Public Sub New(ByVal direction As String)
			MyBase.New(RankFieldInfo.RankField, direction)
		End Sub

		Public Sub New(ByVal direction As SortDirectionType)
			MyBase.New(RankFieldInfo.RankField, direction)
		End Sub

		Protected Sub New()
			MyBase.New()
		End Sub

	End Class
End Namespace
