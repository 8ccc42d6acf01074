Namespace Query

    ''' <summary>
    ''' Specifies the relational operator used
    ''' for defining query criteria.
    ''' </summary>
    <Obsolete("RelationalOperators have been deprecated. Use Operator instead.")>
    Public Enum RelationalOperator

        ''' <summary>
        ''' Specifies whether a value is Equal To another value.
        ''' </summary>
        EqualTo

        ''' <summary>
        ''' Specifies whether a value is greater than another value.
        ''' </summary>
        GreaterThan

        ''' <summary>
        ''' Specifies whether a value is greater than or equal to 
        ''' anther value.
        ''' </summary>
        GreaterThanEqualTo

        ''' <summary>
        ''' Specifies whether a value is less than another value.
        ''' </summary>
        LessThan

        ''' <summary>
        ''' Specifies whether a value is less than or equal to 
        ''' anther value.
        ''' </summary>
        LessThanEqualTo

        ''' <summary>
        ''' Determines if a value contains another value.
        ''' </summary>
        Contains = 8

        ''' <summary>
        ''' Specifies whether a value is equal to a value
        ''' in an array of values.  All values must be of the
        ''' same type.
        ''' </summary>
        [In] = 11

    End Enum

End Namespace
