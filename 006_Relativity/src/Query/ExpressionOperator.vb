Namespace Query

    ''' <summary>
    ''' Specifies the mathematical or boolean operator used
    ''' for defining query criteria.
    ''' </summary>
    <Obsolete("ExpressionOperators have been deprecated. Use Operator instead.")>
    Public Enum ExpressionOperator


        ''' <summary>
        ''' Specifies whether a value is Equal To another value.
        ''' </summary>
        [Equals]

        ''' <summary>
        ''' Specifies whether a value is greater than another value.
        ''' </summary>
        GreaterThan

        ''' <summary>
        ''' Specifies whether a value is greater than or equal to 
        ''' anther value.
        ''' </summary>
        GreaterThanOrEqualTo

        ''' <summary>
        ''' Specifies whether a value is less than another value.
        ''' </summary>
        LessThan

        ''' <summary>
        ''' Specifies whether a value is less than or equal to 
        ''' anther value.
        ''' </summary>
        LessThanOrEqualTo

        ''' <summary>
        ''' Specifies that both conditions need to be fulfilled.
        ''' </summary>
        LogicalAnd

        ''' <summary>
        ''' Specifies that at least one of two conditions need to be fulfilled.
        ''' </summary>
        LogicalOr

        ''' <summary>
        ''' Determines if a value contains another value.
        ''' </summary>
        Contains

    End Enum


End Namespace
