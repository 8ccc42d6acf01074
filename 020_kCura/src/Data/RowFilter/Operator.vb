Namespace Data.RowFilter
    ''' <summary>
    ''' Wraps one OperatorEnum. In the generator it also sets the state that decides how the next
    ''' literal is wrapped.
    ''' </summary>
    <Serializable()>
    Public Class [Operator]
        Implements IComparable

        Private _value As OperatorEnum
        Public Property Value() As OperatorEnum
            Get
                Return _value
            End Get
            Set(ByVal value As OperatorEnum)
                _value = value
            End Set
        End Property

        ''' <summary>
        ''' Only LogicalAnd and LogicalOr count as connectors. LogicalNot and every comparison
        ''' operator return False.
        ''' </summary>
        Public ReadOnly Property IsBooleanConnector() As Boolean
            Get
                Select Case _value
                    Case OperatorEnum.LogicalAnd, OperatorEnum.LogicalOr
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Leaves Value at OperatorEnum's zero value until it is set.
        ''' </summary>
        Public Sub New()
            'Nothing
        End Sub

        Public Sub New(ByVal value As OperatorEnum)
            _value = value
        End Sub

        ''' <summary>
        ''' Returns 0 only for another Operator with the same Value and 1 otherwise, so it tests
        ''' equality rather than ordering.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If Not TypeOf obj Is [Operator] Then Return 1
            Dim other As [Operator] = DirectCast(obj, [Operator])
            If IsBooleanConnector <> other.IsBooleanConnector Then Return 1
            If Value <> other.Value Then Return 1
            Return 0
        End Function

    End Class
End Namespace
