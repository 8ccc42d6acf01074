''' <summary>
''' Contract wrapping file-system operations on single files: creating, deleting, copying, moving,
''' sizing and reading. The Create overloads and ReopenAndTruncate return a FileStream that the
''' caller holds and should dispose. The Copy overloads differ only by an explicit overwrite flag.
''' </summary>
Public Interface IFileHelper
	Function Create(ByVal filePath As String) As System.IO.FileStream
	Sub Delete(ByVal filePath As String)
	Sub Copy(ByVal sourceFilePath As String, ByVal destinationFilePath As String)
	Sub Copy(ByVal sourceFilePath As String, ByVal destinationFilePath As String, ByVal overwrite As Boolean)
	Function Exists(ByVal filePath As String) As Boolean
	Function Create(ByVal filePath As String, ByVal append As Boolean) As System.IO.FileStream
	Function ReopenAndTruncate(ByVal filePath As String, ByVal position As Long) As System.IO.FileStream
	Function GetFileSize(ByVal filePath As String) As Long
	Function GetFullPath(ByVal filePath As String) As String
	Sub Move(ByVal sourceFilePath As String, ByVal destinationFilePath As String)
	Function ReadFileAsString(ByVal path As String) As String
End Interface
