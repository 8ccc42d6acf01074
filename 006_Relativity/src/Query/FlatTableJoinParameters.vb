' Maps flat-table join arguments onto Join's constructor. The flat table is the source table and
' also its own alias, and its column is the source connector. The RDO table and its column form
' the local side.
Imports System.Runtime.Serialization

Namespace Query
	<Serializable(), DataContract()> _
	Public Class FlatTableJoinParameters
        Inherits Join

		''' <seealso cref="Join.New(Join.JoinType, String, String, String, String, String)"/>
        Public Sub New(ByVal thisFlatTableName As String, ByVal thisRDOTableToJoinName As String, ByVal thisFlatTableColumn As String, ByVal thisRDOTableColumn As String)
            ' With no join type given, a left join is used.
            MyBase.New(Join.JoinType.Left, thisFlatTableName, thisFlatTableColumn, thisRDOTableColumn, thisFlatTableName, thisRDOTableToJoinName)
        End Sub

        Public Sub New(ByVal thisFlatTableName As String, ByVal thisRDOTableToJoinName As String, ByVal thisFlatTableColumn As String, ByVal thisRDOTableColumn As String, ByVal type As Join.JoinType)
            MyBase.New(type, thisFlatTableName, thisFlatTableColumn, thisRDOTableColumn, thisFlatTableName, thisRDOTableToJoinName)
        End Sub

	End Class
End Namespace
