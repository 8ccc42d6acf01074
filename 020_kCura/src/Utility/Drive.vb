' Reports total size, free space and used percentage for an arbitrary path by building a DriveInfo
' and overwriting its private name field through reflection, so the path need not be a drive root.
Imports System.IO
Imports System.Reflection

Namespace Utility
  Public Class Drive
    Implements IDrive

    ''' <summary>
    ''' Builds on the system folder's drive so that construction succeeds, then sets DriveInfo's
    ''' non-public _name field to path, which ties this code to that internal field.
    ''' </summary>
    Private Function GetDriveInfo(ByVal path As String) As DriveInfo
      Dim realDriveInfo As New DriveInfo(Environment.GetFolderPath(Environment.SpecialFolder.System))
      GetType(DriveInfo).InvokeMember("_name",
                                BindingFlags.SetField Or BindingFlags.NonPublic Or BindingFlags.Instance,
                                Nothing,
                                realDriveInfo,
                                New Object() {path})
      Return realDriveInfo
    End Function

    Public Function GetTotalSize(ByVal path As String) As Long Implements IDrive.GetTotalSize
      Dim driveInfo As DriveInfo = GetDriveInfo(path)
      Return driveInfo.TotalSize
    End Function

    Public Function GetAvailableSize(ByVal path As String) As Long Implements IDrive.GetAvailableSize
      Dim driveInfo As DriveInfo = GetDriveInfo(path)
      Return driveInfo.AvailableFreeSpace
    End Function

    Public Function GetDiskUsage(ByVal path As String) As Integer Implements IDrive.GetDiskUsage
      Dim available As Long = GetAvailableSize(path)

      Dim total As Long = GetTotalSize(path)

      ' Each size call builds its own DriveInfo. With 25 of 100 bytes available, the result is 100
      ' - 0.25 * 100 = 75; Convert.ToInt32 rounds halves to the nearest even integer.
      Return Convert.ToInt32((100 - (CType(available / total, Double)) * 100))
    End Function

  End Class
End Namespace
