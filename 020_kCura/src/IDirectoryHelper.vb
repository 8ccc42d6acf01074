''' <summary>
''' Describes methods used on the <see cref="System.IO.Directory"/> class.
''' </summary>
Public Interface IDirectoryHelper
	''' <summary>
	''' Combines two strings into a path.
	''' If the <paramref name="path2"/> parameter includes a root, <paramref name="path2"/> is returned.
	''' If <paramref name="path1"/> does not end in directory separator character (for example, "\"), a directory separator character is appended to
	''' <paramref name="path1"/> before concatenation. The relative path, <paramref name="path2"/>, is then concatenated.
	''' </summary>
	''' <param name="path1">The first path. The path can end or not end with a directory separator.</param>
	''' <param name="path2">The second path. The path cannot start with a directory separator.</param>
	''' <returns></returns>
	Function Combine(ByVal path1 As String, ByVal path2 As String) As String
	''' <summary>
	''' Determines whether the given path exists.
	''' </summary>
	''' <param name="path">The path to test.</param>
	''' <returns>True if <paramref name="path"/> exists; false otherwise.</returns>
	Function Exists(ByVal path As String) As Boolean
	''' <summary>
	''' Creates all directories and subdirectories in the specified path.
	''' </summary>
	''' <param name="path">The directory path to create.</param>
	Sub CreateDirectory(ByVal path As String)
	''' <summary>
	''' Deletes the specified directory, and, if <paramref name="recursive"/>, any subdirectories and files in the directory;
	''' otherwise, deletes an empty directory.
	''' </summary>
	''' <param name="path">The name of the directory to remove.</param>
	''' <param name="recursive">true to remove directories, subdirectories, and files in path; otherwise, false.</param>
	Sub Delete(ByVal path As String, ByVal recursive As Boolean)
	''' <summary>
	''' Returns the path of the current user's temporary folder.
	''' </summary>
	''' <returns>The path to a temp directory with write access.</returns>
	Function GetTempPath() As String
End Interface
