Namespace Data.RowFilter
    ''' <summary>
    ''' Literal text for a filter. The generator escapes Value and picks its quoting from DataType,
    ''' IsUnicode and the operator that came before it.
    ''' </summary>
    <Serializable()>
    Public Class LiteralValue
        Implements IComparable
        Public Sub New()
            'Nothing
        End Sub
        Public Sub New(ByVal value As String)
            _value = value
        End Sub
        Public Sub New(ByVal value As String, ByVal dataType As DataTypeEnum)
            _value = value
            _dataType = dataType
        End Sub

        ''' <summary>
        ''' Unknown is the default and is rendered as a quoted string. Boolean maps TRUE and FALSE
        ''' to 1 and 0. Date uses # delimiters, or an N-prefixed string when dynamic.
        ''' </summary>
        Public Enum DataTypeEnum
            Unknown
            [Boolean]
            [Date]
        End Enum

        ''' <summary>
        ''' Defaults to True. The generator adds an N prefix only when both this and its dynamic
        ''' flag are set.
        ''' </summary>
        Private _isUnicode As Boolean = True

        Private _dataType As DataTypeEnum
        Public Property DataType() As DataTypeEnum
            Get
                Return _dataType
            End Get
            Set(ByVal value As DataTypeEnum)
                _dataType = value
            End Set
        End Property

        Private _value As String
        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value
            End Set
        End Property

        Public Property IsUnicode() As Boolean
            Get
                Return _isUnicode
            End Get
            Set(ByVal Value As Boolean)
                _isUnicode = Value
            End Set
        End Property

        ''' <summary>
        ''' Two literals are equal only when DataType and IsUnicode match and the values agree
        ''' ignoring case. Any other difference, or a non-LiteralValue, returns 1.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If Not TypeOf obj Is LiteralValue Then Return 1
            Dim other As LiteralValue = DirectCast(obj, LiteralValue)
            If DataType <> other.DataType Then Return 1
            If IsUnicode <> other.IsUnicode Then Return 1
            Return Value.ToLower.CompareTo((other.Value.ToLower))
        End Function
    End Class
End Namespace
