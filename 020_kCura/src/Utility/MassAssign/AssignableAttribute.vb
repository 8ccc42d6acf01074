' Property attribute holding an Assignable option, which is ReadWrite unless set otherwise.
Namespace Utility.MassAssign
''' <summary>
''' Allowed once per property; overriding properties in derived classes inherit it.
''' </summary>
<AttributeUsage(AttributeTargets.[Property], AllowMultiple:=False, Inherited:=True)>
Public NotInheritable Class AssignableAttribute
    Inherits Attribute
    Public Property Options As Assignable = Assignable.ReadWrite
End Class
End Namespace
