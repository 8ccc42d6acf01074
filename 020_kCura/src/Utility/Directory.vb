' Wraps System.IO directory calls and adds Win32 FindFirstFile/FindNextFile scans that test
' whether a directory is empty, whether it can be listed, and that list it up to a size cap. Each
' scan appends a separator and "*" to the path, converts the result with MakeLongPath, and walks
' the entries while skipping "." and "..". The search handle is released by a Using block. One
' shared object is created lazily and handed out through Instance.
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports System.Text.RegularExpressions
Imports System.IO

Namespace Utility
Public Class Directory
  Implements IDirectoryHelper

  ''' <summary>
  ''' Protected, so outside code obtains the object through Instance or through a subclass.
  ''' </summary>
  Protected Sub New()
  End Sub

	''' <summary>
	''' Managed mirror of the native find-data record, filled in place by FindFirstFile and
	''' FindNextFile; each FILETIME is split into low and high 32-bit halves, and the name fields
	''' are fixed buffers of 260 and 14 characters.
	''' </summary>
	<Serializable()>
	<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
	<BestFitMapping(False)>
	Friend Class WIN32_FIND_DATA
		Friend dwFileAttributes As Integer = 0
		Friend ftCreationTime_dwLowDateTime As Integer = 0
		Friend ftCreationTime_dwHighDateTime As Integer = 0
		Friend ftLastAccessTime_dwLowDateTime As Integer = 0
		Friend ftLastAccessTime_dwHighDateTime As Integer = 0
		Friend ftLastWriteTime_dwLowDateTime As Integer = 0
		Friend ftLastWriteTime_dwHighDateTime As Integer = 0
		Friend nFileSizeHigh As Integer = 0
		Friend nFileSizeLow As Integer = 0
		Friend dwReserved0 As Integer = 0
		Friend dwReserved1 As Integer = 0
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
		Friend cFileName As String = Nothing
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)>
		Friend cAlternateFileName As String = Nothing
	End Class

  ''' <summary>
  ''' Bit masks for the attribute word; the code tests only the directory bit (0x10), against
  ''' dwFileAttributes and against GetFileAttributes results.
  ''' </summary>
  Friend Const FILE_ATTRIBUTE_READONLY As Integer = &H1&
  Friend Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2&
  Friend Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4&
  Friend Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10&
  Friend Const FILE_ATTRIBUTE_ARCHIVE As Integer = &H20&
  Friend Const FILE_ATTRIBUTE_DEVICE As Integer = &H40&
  Friend Const FILE_ATTRIBUTE_NORMAL As Integer = &H80&
  Friend Const FILE_ATTRIBUTE_TEMPORARY As Integer = &H100&
  Friend Const FILE_ATTRIBUTE_SPARSE_FILE As Integer = &H200&
  Friend Const FILE_ATTRIBUTE_REPARSE_POINT As Integer = &H400&
  Friend Const FILE_ATTRIBUTE_COMPRESSED As Integer = &H800&
  Friend Const FILE_ATTRIBUTE_OFFLINE As Integer = &H1000&
  Friend Const FILE_ATTRIBUTE_NOT_CONTENT_INDEXED As Integer = &H2000&
  Friend Const FILE_ATTRIBUTE_ENCRYPTED As Integer = &H4000&
  Friend Const FILE_ATTRIBUTE_VIRTUAL As Integer = &H10000&

  ''' <summary>
  ''' Fills findData with the first entry that matches the pattern; the returned handle is invalid
  ''' when nothing can be opened or matched.
  ''' </summary>
  <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
  Friend Shared Function FindFirstFile(ByVal pFileName As String, <[In], Out, MarshalAs(UnmanagedType.LPStruct)> ByVal pFindFileData As WIN32_FIND_DATA) As SafeFindHandle
  End Function

  ''' <summary>
  ''' Declared as a call that will not corrupt state, so it can be used in constrained execution
  ''' regions.
  ''' </summary>
  <DllImport("kernel32.dll")>
  <System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)>
  Friend Shared Function FindClose(ByVal hndFindFile As IntPtr) As Boolean
  End Function

  ''' <summary>
  ''' Returns False when there are no more entries, which ends the scan loops below.
  ''' </summary>
  <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
  Friend Shared Function FindNextFile(ByVal hndFindFile As SafeFindHandle, <[In], Out, MarshalAs(UnmanagedType.LPStruct)> ByVal lpFindFileData As WIN32_FIND_DATA) As Boolean
  End Function

  ''' <summary>
  ''' Returns -1 (INVALID_FILE_ATTRIBUTES read as a signed Integer) on failure, which IsDirectory
  ''' detects with its attr &gt;= 0 check.
  ''' </summary>
  <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
  Friend Shared Function GetFileAttributes(<[In], MarshalAs(UnmanagedType.LPWStr)> ByVal lpFindFileData As String) As Integer
  End Function

	''' <summary>
	''' Lazy(Of T) with the default mode is thread-safe, so concurrent first reads of Instance still
	''' build exactly one Directory.
	''' </summary>
	Private Shared _instance As New Lazy(Of Directory)(Function() New Directory())

	Public Shared ReadOnly Property Instance As Directory
		Get
			Return _instance.Value
		End Get
	End Property

  ''' <summary>
  ''' Runs the existence check through the overridable Exists; with exceptOnExistenceCheckError
  ''' True, an access error raised during the check is thrown instead of the delete being skipped.
  ''' </summary>
  Public Overridable Sub DeleteDirectoryIfExists(ByVal directory As String, ByVal recursive As Boolean, ByVal exceptOnExistenceCheckError As Boolean)
    If Exists(directory, exceptOnExistenceCheckError) Then
      System.IO.Directory.Delete(directory, recursive)
    End If
  End Sub

  Public Overridable Function GetDirectoryList(ByVal path As String) As String()
    Return System.IO.Directory.GetDirectories(path)
  End Function

  ''' <summary>
  ''' Adds the Win32 long-path prefix only to paths longer than 258 characters that lack it. A
  ''' 300-character "C:\data\..." has ':' as its second character and becomes "\\?\C:\data\...". A
  ''' 300-character "\\server\share\..." drops its two leading backslashes and becomes
  ''' "\\?\UNC\server\share\...". Shorter or already-prefixed paths come back unchanged.
  ''' </summary>
  Public Shared Function MakeLongPath(ByVal path As String) As String
    If path.Length > 258 AndAlso Not path.StartsWith("\\?\", StringComparison.Ordinal) Then
      If path.Length >= 2 AndAlso path.Chars(1) <> IO.Path.VolumeSeparatorChar Then
        path = "\\?\UNC\" & path.Substring(2)
      Else
        path = "\\?\" & path
      End If
    End If
    Return path
  End Function

  ''' <summary>
  ''' Returns True when the search finds no entry other than "." and "..". An invalid handle,
  ''' meaning a missing or unreadable directory, leaves result False and so also returns True.
  ''' </summary>
  Public Overridable Function IsEmpty(ByVal fullPath As String) As Boolean
    Dim result As Boolean
    Dim findData As New WIN32_FIND_DATA
    Using findHandle As SafeFindHandle = FindFirstFile(MakeLongPath(fullPath & System.IO.Path.DirectorySeparatorChar & "*"), findData)
      Dim found As Boolean = True
      Do While Not findHandle.IsInvalid AndAlso found <> False
        ' Win32 enumeration reports the "." and ".." pseudo-entries, which must not count as
        ' content.
        If Not findData.cFileName = "." AndAlso Not findData.cFileName = ".." Then
          result = True
          Exit Do
        End If
        found = FindNextFile(findHandle, findData)
      Loop
    End Using
    Return Not result
  End Function

  ''' <summary>
  ''' True exactly when FindFirstFile can open a search on "fullPath\*", meaning the directory
  ''' exists and can be listed.
  ''' </summary>
  Public Overridable Function IsValid(ByVal fullPath As String) As Boolean
    Dim result As Boolean = True
    Dim findData As New WIN32_FIND_DATA
    Using findHandle As SafeFindHandle = FindFirstFile(MakeLongPath(fullPath & System.IO.Path.DirectorySeparatorChar & "*"), findData)
      result = Not findHandle.IsInvalid
    End Using
    Return result
  End Function

  ''' <summary>
  ''' With exceptOnAccessError False, Directory.Exists reports False for both missing and
  ''' inaccessible paths. With it True, GetCreationTimeUtc throws on access errors but returns the
  ''' 1601-01-01 sentinel for a missing path, and that sentinel makes the result False.
  ''' </summary>
  Public Overridable Function Exists(ByVal directory As String, ByVal exceptOnAccessError As Boolean) As Boolean
    Dim result As Boolean
    If exceptOnAccessError = False Then
      result = System.IO.Directory.Exists(directory)
    Else
      result = Not System.IO.Directory.GetCreationTimeUtc(directory).CompareTo(New System.DateTime(1601, 1, 1)) = 0
    End If
    Return result
  End Function

  Public Function Combine(ByVal path1 As String, ByVal path2 As String) As String Implements IDirectoryHelper.Combine
    Return System.IO.Path.Combine(path1, path2)
  End Function

  Public Sub Delete(ByVal directory As String, ByVal recursive As Boolean) Implements IDirectoryHelper.Delete
    System.IO.Directory.Delete(directory, recursive)
  End Sub

  Public Overridable Sub CreateDirectory(ByVal directory As String) Implements IDirectoryHelper.CreateDirectory
    System.IO.Directory.CreateDirectory(directory)
  End Sub

  Public Overridable Function GetTempPath() As String Implements IDirectoryHelper.GetTempPath
    Return System.IO.Path.GetTempPath
  End Function

  Public Overridable Function GetFiles(ByVal path As String) As String()
    Return System.IO.Directory.GetFiles(path)
  End Function

  Public Overridable Function GetFiles(path As String, searchPattern As String, searchOption As IO.SearchOption) As String()
    Return System.IO.Directory.GetFiles(path, searchPattern, searchOption)
  End Function

  ''' <summary>
  ''' Sorts each real entry name into Directories or Files by its directory attribute bit; names are
  ''' bare, without the parent path. An unopenable path gives Result Invalid with empty lists.
  ''' </summary>
  Public Function GetFilesAndDirectories(ByVal fullpath As String, ByVal maximumElements As Integer) As DirectoryElements
    Dim result As New DirectoryElements()
    Dim findData As New WIN32_FIND_DATA
    Dim numElements As Integer = 0
    Using findHandle As SafeFindHandle = FindFirstFile(MakeLongPath(fullpath & System.IO.Path.DirectorySeparatorChar & "*"), findData)
      Dim found As Boolean = True
      If findHandle.IsInvalid Then
        result.Result = DirectoryElements.Results.Invalid
      Else
        Do While Not findHandle.IsInvalid AndAlso found <> False
          If Not findData.cFileName = "." AndAlso Not findData.cFileName = ".." Then
            If (findData.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
              result.AddDirectory(findData.cFileName)
            Else
              result.AddFile(findData.cFileName)
            End If
            numElements += 1
            ' The count is checked after each add, so exactly maximumElements entries stays Valid.
            ' With maximumElements 2 and three entries, the third raises the count to 3, and the
            ' lists are emptied and marked TooManyFilesAndFolders. A cap of 0 trips on the first
            ' entry.
            If numElements > maximumElements Then
              result.Directories.Clear()
              result.Files.Clear()
              result.Result = DirectoryElements.Results.TooManyFilesAndFolders
              Exit Do
            End If
          End If
          found = FindNextFile(findHandle, findData)
        Loop
      End If
    End Using
    Return result
  End Function

  ''' <summary>
  ''' Clears only the ReadOnly bit, first on the directory itself and then on each file and
  ''' subfolder, either the top level only or recursively; the And Not mask keeps every other
  ''' attribute as it was.
  ''' </summary>
  Public Sub MakeNotReadOnly(ByVal path As String, ByVal recursive As Boolean)
    Dim directoryInfo As New System.IO.DirectoryInfo(path)
    If (directoryInfo.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
      directoryInfo.Attributes = directoryInfo.Attributes And Not IO.FileAttributes.ReadOnly
    End If
    Dim searchOption As IO.SearchOption = If(recursive, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly)
    For Each file As System.IO.FileSystemInfo In directoryInfo.EnumerateFileSystemInfos("*", searchOption)
      If (file.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
        file.Attributes = file.Attributes And Not IO.FileAttributes.ReadOnly
      End If
    Next
  End Sub

  ''' <summary>
  ''' Probes write access by creating and then deleting a GUID-named .tst file inside path. A
  ''' missing directory, or any exception during the create or delete, yields False.
  ''' </summary>
  Public Shared Function PathIsWritable(ByVal path As String) As Boolean
    Dim result As Boolean = False
    Dim testFilePath As String = System.IO.Path.Combine(path, Guid.NewGuid.ToString & ".tst")
    Try
      If System.IO.Directory.Exists(path) Then
        System.IO.File.Create(testFilePath).Close()
        System.IO.File.Delete(testFilePath)
        result = True
      Else
        result = False
      End If
    Catch
      result = False
    End Try
    Return result
  End Function

  ''' <summary>
  ''' The pattern requires two leading backslashes, then any number of backslash-terminated
  ''' segments, then a final name and an optional trailing backslash. A segment is ".", "..", or a
  ''' name that neither starts nor ends with a dot or a space and contains none of \ / : * ? " |
  ''' &lt; &gt;. So "\\server\share\" matches, while "\\.hidden" and "\\srv\a:b" do not.
  ''' </summary>
  Public Shared Function IsValidUNCPath(ByVal fullpath As String) As Boolean
    Dim result As Boolean
    Try

      If Not Regex.IsMatch(fullpath, "^[\\]{2}(((\.)|(\.\.)|([^\\/:\*\?""\|<>\. ](([^\\/:\*\?""\|<>\. ])|([^\\/:\*\?""\|<>]*[^\\/:\*\?""\|<>\. ]))?))\\)*[^\\/:\*\?""\|<>\. ](([^\\/:\*\?""\|<>\. ])|([^\\/:\*\?""\|<>]*[^\\/:\*\?""\|<>\. ]))?\\?$") Then
        result = False
      ElseIf System.IO.Path.GetPathRoot(fullpath).Length >= 248 Then
        result = False
      Else
        result = True
      End If
    Catch ex As Exception
      result = False
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Works on long paths via MakeLongPath. It throws DirectoryNotFoundException whenever the
  ''' attributes cannot be read, so a missing path raises an error rather than returning False,
  ''' while an existing file returns False.
  ''' </summary>
  Public Overridable Function IsDirectory(ByVal path As String) As Boolean
    Dim result As Boolean
    Dim attr As Integer = GetFileAttributes(MakeLongPath(path))
    If attr >= 0 Then
      If (attr And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
        result = True
      Else
        result = False
      End If
    Else
      Throw New DirectoryNotFoundException("Directory was invalid.")
    End If
    Return result
  End Function

  ''' <summary>
  ''' Lazily enumerates every file below the directory, including all subfolders, as the caller
  ''' iterates.
  ''' </summary>
  Public Overridable Function EnumerateFiles(ByVal directoryInfo As System.IO.DirectoryInfo) As IEnumerable(Of System.IO.FileInfo)
    Return directoryInfo.EnumerateFiles("*", IO.SearchOption.AllDirectories)
  End Function

  ''' <summary>
  ''' Unlike the two-argument overload, this one never throws on access problems and reports them as
  ''' False.
  ''' </summary>
  Public Function Exists(ByVal directoryPath As String) As Boolean Implements IDirectoryHelper.Exists
    Return System.IO.Directory.Exists(directoryPath)
  End Function

End Class
End Namespace
