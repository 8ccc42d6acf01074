Imports System.Runtime.Serialization

Namespace Query
    ''' <summary>
    ''' One join between a local table and a source table. Equals and GetHashCode use all six stored
    ''' values, so two joins built from the same inputs count as duplicates.
    ''' </summary>
    <Serializable(), DataContract()> _
    Public MustInherit Class Join
        <DataMember()> ReadOnly _sourceTableName As String
        <DataMember()> ReadOnly _sourceConnectorFieldColumn As String
        <DataMember()> ReadOnly _localConnectorFieldColumn As String
        <DataMember()> ReadOnly _localTableName As String
        <DataMember()> ReadOnly _queryAlias As String
        <DataMember()> ReadOnly _type As JoinType

        ''' <summary>
        ''' Gets the name of the foreign table upon which we are going to join.
        ''' </summary>
        ''' <value>The name of the foreign table upon which we are going to join.</value>
        Public ReadOnly Property SourceTableName() As String
            Get
                Return _sourceTableName
            End Get
        End Property

        ''' <summary>
        ''' An alias used to represent the SourceTableName in the final query.
        ''' </summary>
        Public ReadOnly Property QueryAlias() As String
            Get
                Return Me._queryAlias
            End Get
        End Property

        ''' <summary>
        ''' Gets the column in the SourceTable used to relate SourceTable records to LocalTable records.
        ''' </summary>
        ''' <value>The column in the SourceTable used to relate SourceTable records to LocalTable records.</value>
        ''' <exception cref="ArgumentException">
        ''' Thrown when the default value is passed for the <paramref>SourceConnectorFieldColumn</paramref> parameter.
        ''' </exception>
        ''' <exception cref="ArgumentNullException">
        ''' Thrown when <c>null</c> is passed for the <paramref>SourceConnectorFieldColumn</paramref> parameter.
        ''' </exception>
        Public ReadOnly Property SourceConnectorFieldColumn() As String
            Get
                Return _sourceConnectorFieldColumn
            End Get
        End Property

        ''' <summary>
        ''' Gets the column in the LocalTable used to relate LocalTable records to SourceTable records.
        ''' </summary>
        ''' <value>The column in the LocalTable used to relate LocalTable records to SourceTable records.</value>
        ''' <exception cref="ArgumentException">
        ''' Thrown when the default value is passed for the <paramref>LocalConnectorFieldColumn</paramref> parameter.
        ''' </exception>
        ''' <exception cref="ArgumentNullException">
        ''' Thrown when <c>null</c> is passed for the <paramref>LocalConnectorFieldColumn</paramref> parameter.
        ''' </exception>
        Public ReadOnly Property LocalConnectorFieldColumn() As String
            Get
                Return _localConnectorFieldColumn
            End Get
        End Property

        Public ReadOnly Property LocalTableName() As String
            Get
                Return _localTableName
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of join.  Either <see cref="JoinType.Inner"/> Or <see cref="JoinType.Left"/>.
        ''' </summary>
        ''' <value>The type of join.  Either <see cref="F:Query.JoinType.Inner"/> Or <see cref="F:Query.JoinType.Left"/>.</value>
        Public ReadOnly Property Type() As JoinType
            Get
                Return _type
            End Get
        End Property

        ''' <summary>
        ''' Only sourceTableName is stored raw. The two connector columns, the alias and the local
        ''' table all pass through GetSqlFriendlyName before storing. Equality therefore compares
        ''' the normalized forms.
        ''' </summary>
        Protected Sub New(ByVal type As JoinType, ByVal sourceTableName As String, ByVal sourceConnectorFieldColumn As String, ByVal localConnectorFieldColumn As String, ByVal queryAlias As String, ByVal localTableName As String)
            _type = type

            _sourceTableName = sourceTableName

            _sourceConnectorFieldColumn = SqlNameHelper.GetSqlFriendlyName(sourceConnectorFieldColumn)
            _localConnectorFieldColumn = SqlNameHelper.GetSqlFriendlyName(localConnectorFieldColumn)
            _queryAlias = SqlNameHelper.GetSqlFriendlyName(queryAlias)
            _localTableName = SqlNameHelper.GetSqlFriendlyName(localTableName)
        End Sub

        ''' <summary>
        ''' Any object that is not a Join, including Nothing, returns False. Two different
        ''' subclasses holding the same six values compare equal.
        ''' </summary>
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim joinObject As Join

            joinObject = TryCast(obj, Join)

            If IsNothing(joinObject) Then
                Return False
            Else
                Return (joinObject._sourceTableName = _sourceTableName) AndAlso (joinObject._sourceConnectorFieldColumn = _sourceConnectorFieldColumn) AndAlso (joinObject._localTableName = _localTableName) AndAlso (joinObject._localConnectorFieldColumn = _localConnectorFieldColumn) AndAlso (joinObject._queryAlias = _queryAlias) AndAlso (joinObject._type = _type)
            End If
        End Function

        Public Overloads Overrides Function GetHashCode() As Integer
            ' In VB, * binds tighter than Xor, so each weighted product is computed before the
            ' XOR. Widening to Long keeps the multiplications from overflowing. This line fails if
            ' the source table name is Nothing.
            Dim hc1 As Long = CLng(_sourceTableName.GetHashCode()) * 3 Xor CLng(_sourceConnectorFieldColumn.GetHashCode()) * 3 Xor CLng(_localTableName.GetHashCode()) * 5 Xor CLng(_localConnectorFieldColumn.GetHashCode()) * 5 Xor CLng(_queryAlias.GetHashCode()) * 7
            ' Masking with Integer.MaxValue drops the upper bits and the sign bit, so CInt cannot
            ' overflow and the hash is never negative. Example: &H180000001 And &H7FFFFFFF gives
            ' 1.
            Return CInt((hc1 Xor CLng(_type.GetHashCode()) * 11) And Integer.MaxValue)
        End Function

        Public Enum JoinType
            ''' <summary>
            ''' Represents an INNER JOIN
            ''' </summary>
            ''' <remarks>SQL Standards recommend using INNER JOIN rather than JOIN.</remarks>
            Inner
            ''' <summary>
            ''' Represents the LEFT JOIN type of join.
            ''' </summary>
            Left
        End Enum
    End Class
End Namespace
