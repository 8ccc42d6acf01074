''' <summary>
''' The base of ObjectLoadInfo. Written for the build: serializable, as ObjectLoadInfo's binary
''' serialization needs; the files read no member of it.
''' </summary>
<System.Serializable()>
Public Class NativeLoadInfo
End Class
