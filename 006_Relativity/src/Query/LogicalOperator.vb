Namespace Query

    ''' <summary>
    ''' Specifies the mathematical or boolean operator used
    ''' for defining query criteria.
    ''' </summary>
    <Obsolete("LogicalOperators have been deprecated. Use the versions in BooleanOperator instead.")>
    Public Enum LogicalOperator


        ''' <summary>
        ''' Specifies that both conditions need to be fulfilled.
        ''' </summary>
        [And]

        ''' <summary>
        ''' Specifies that at least one of two conditions need to be fulfilled.
        ''' </summary>
        [Or]


    End Enum

End Namespace
