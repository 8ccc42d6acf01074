''' <summary>
''' Builds SQL object names for a relational field from its artifact ID. The column name is RI_ plus
''' the ID, and the two index names are IX_ plus the ID, with the second adding _RI. For ID 42 these
''' give RI_42, IX_42 and IX_42_RI.
''' </summary>
Public Class RelationalIndexHelper

        Public Const RELATIONAL_INDEX_COLUMN_PREFIX As String = "RI_"

        Public Shared Function GetRelationalIndexColumnName(ByVal relationalFieldArtifactID As Integer) As String
            Return RELATIONAL_INDEX_COLUMN_PREFIX & relationalFieldArtifactID.ToString()
        End Function

        Public Shared Function GetRelationalIndexFieldColumnIndexName(ByVal relationalFieldArtifactID As Integer) As String
            Return "IX_" & relationalFieldArtifactID
        End Function

        Public Shared Function GetRelationalIndexFieldIndexColumnIndexName(ByVal relationalFieldArtifactID As Integer) As String
            Return "IX_" & relationalFieldArtifactID & "_RI"
        End Function

End Class
