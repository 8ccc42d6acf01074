Namespace Utility
	Public Class Type
		Private _type As System.Type

		Public Sub New(ByVal typeThing As System.Type)
			_type = typeThing
		End Sub

		Public ReadOnly Property ActualType() As System.Type
			Get
				Return _type
			End Get
		End Property

#Region " Operators "

		Public Shared Narrowing Operator CType(ByVal obj As System.Type) As Type
			Return New Type(obj)
		End Operator

		Public Shared Widening Operator CType(ByVal obj As Type) As System.Type
			Return obj.ActualType
		End Operator

		Public Shared Operator =(ByVal type1 As Type, ByVal type2 As Type) As Boolean
			' Two wrappers are equal when they wrap the same type. Either one being Nothing
			' throws, and Equals throws on an argument that is not a Type.
			Return type1.ActualType.Equals(type2.ActualType)
		End Operator

		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			Return DirectCast(obj, Type) = Me
		End Function

		Public Overrides Function GetHashCode() As Integer
			Return _type.GetHashCode
		End Function

		Public Shared Operator <>(ByVal type1 As Type, ByVal type2 As Type) As Boolean
			Return Not (type1 = type2)
		End Operator

#End Region

	End Class
End Namespace
