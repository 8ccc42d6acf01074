' Describes an IN-clause operand passed as an Xml-typed SQL parameter. The parameter's own type is
' always Xml. DataType keeps a second SqlDbType, which is Int when the one-argument constructor is
' used.
Imports System.Runtime.Serialization

Namespace Query
	<Serializable, DataContract()> _
	Public Class InClauseOperandXmlParameterBacked
		Inherits SqlParameterOperand

		Private _DataType As SqlDbType
		Public ReadOnly Property DataType() As SqlDbType
			Get
				Return _DataType
			End Get
		End Property

        ''' <summary>
        ''' Defaults the data type to integer.
        ''' </summary>
        Public Sub New(ByVal parameterName As String)
            Me.New(parameterName, SqlDbType.Int)
        End Sub

        Public Sub New(ByVal parameterName As String, ByVal dataType As SqlDbType)
            MyBase.New(parameterName, SqlDbType.Xml)
            _DataType = dataType
        End Sub
    End Class


End Namespace
