''' <summary>
''' One entry of DataGridOffSetInfo's list. Written for the build: the files use it only as the
''' list's element type and read no member of it.
''' </summary>
Public Class DataGridFieldOffSetInfo
End Class
