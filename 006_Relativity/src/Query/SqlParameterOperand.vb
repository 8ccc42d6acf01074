Imports System.Runtime.Serialization

Namespace Query
    ' These classes are designed to act as markers for "OnDemandBundle" queries.
    ' 
    ' Logic applied to queries containing an instance of one these types suggests that we ought to use
    ' cached secrets named as the value of the ParameterName property. Consider these namings to be vetted
    ' names referring to names of arguments in a stored procedure (in other words, they can be exposed in logs,
    ' used as parameters to stored procedures, etc.).
    '
    ' If you add a new type of SqlParameterOperand subtype, make sure it follows the contract outlined above.
    ' Once you create the new parameter, be sure to add it to the Condition deserialization list so that it can
    ' be correctly deserialized.
    <Serializable(), DataContract()>
    Public Class SqlParameterOperand
        <DataMember> Private _parameterName As String
        <DataMember> Private _type As SqlDbType

        ''' <summary>
        ''' Defines a parameter operand with a name and type.
        ''' </summary>
        Public Sub New(ByVal parameterName As String, ByVal type As SqlDbType)
            ' Name and type are stored as given, with no checks. Both properties are read-only, so
            ' the values cannot change after construction.
            _parameterName = parameterName
            _type = type
        End Sub

        Public ReadOnly Property ParameterName() As String
            Get
                Return _parameterName
            End Get
        End Property

        ''' <summary>
        ''' This is the SQL type of the parameter as sent. For list operands it is Xml or
        ''' Structured, not the type of the values carried inside.
        ''' </summary>
        Public ReadOnly Property Type() As SqlDbType
            Get
                Return _type
            End Get
        End Property
    End Class
End Namespace
