' Holds the outcome of a capped directory listing: a Result status, which starts as Valid, and
' separate file and subdirectory name lists that are re-sorted after every add.
Namespace Utility
Public Class DirectoryElements

  Public Enum Results
    Valid
    Invalid
    TooManyFilesAndFolders
  End Enum

  Private _directories As List(Of String)
  Private _files As List(Of String)
  Public Property Result As Results
  Public Sub New()
    Result = Results.Valid
    _directories = New List(Of String)
    _files = New List(Of String)
  End Sub

  ''' <summary>
  ''' Sorting on each insert keeps the list ordered at every point, at the cost of one full sort per
  ''' added name.
  ''' </summary>
  Public Sub AddDirectory(ByVal directory As String)
    _directories.Add(directory)
    _directories.Sort()
  End Sub

  Public Sub AddFile(ByVal file As String)
    _files.Add(file)
    _files.Sort()
  End Sub

  Public ReadOnly Property Directories As List(Of String)
    Get
      Return _directories
    End Get
  End Property

  Public ReadOnly Property Files As List(Of String)
    Get
      Return _files
    End Get
  End Property
End Class
End Namespace
