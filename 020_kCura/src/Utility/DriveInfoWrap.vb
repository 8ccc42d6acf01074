' Wraps System.IO.DriveInfo behind IDriveInfo so callers can depend on the interface. Every
' property and the Equals, GetHashCode, GetType and ToString members forward to the wrapped
' instance. The parameterless constructor leaves that instance Nothing, and on such an object only
' GetDrives works, because it builds its own wrappers; the forwarding members would throw
' NullReferenceException.
Imports System.IO
Namespace Utility
Public Class DriveInfoWrap
  Implements IDriveInfo

  Private _driveInfo As DriveInfo


  Public Sub New(ByVal driveInfo As DriveInfo)
    _driveInfo = driveInfo
  End Sub

  Public Sub New()
    _driveInfo = Nothing
  End Sub

  Public ReadOnly Property AvailableFreeSpace As Long Implements IDriveInfo.AvailableFreeSpace
    Get
      Return _driveInfo.AvailableFreeSpace
    End Get
  End Property

  Public ReadOnly Property DriveFormat As String Implements IDriveInfo.DriveFormat
    Get
      Return _driveInfo.DriveFormat
    End Get
  End Property

  Public ReadOnly Property DriveType As System.IO.DriveType Implements IDriveInfo.DriveType
    Get
      Return _driveInfo.DriveType
    End Get
  End Property

  Public ReadOnly Property IsReady As Boolean Implements IDriveInfo.IsReady
    Get
      Return _driveInfo.IsReady
    End Get
  End Property

  Public ReadOnly Property Name As String Implements IDriveInfo.Name
    Get
      Return _driveInfo.Name
    End Get
  End Property

  Public ReadOnly Property RootDirectory As System.IO.DirectoryInfo Implements IDriveInfo.RootDirectory
    Get
      Return _driveInfo.RootDirectory
    End Get
  End Property

  Public ReadOnly Property TotalFreeSpace As Long Implements IDriveInfo.TotalFreeSpace
    Get
      Return _driveInfo.TotalFreeSpace
    End Get
  End Property

  Public ReadOnly Property TotalSize As Long Implements IDriveInfo.TotalSize
    Get
      Return _driveInfo.TotalSize
    End Get
  End Property

  Public ReadOnly Property VolumeLabel As String Implements IDriveInfo.VolumeLabel
    Get
      Return _driveInfo.VolumeLabel
    End Get
  End Property

  Public Function GetDrives() As IDriveInfo() Implements IDriveInfo.GetDrives
    Dim driveInfos() As DriveInfo = DriveInfo.GetDrives()
    ' Allocates one slot per drive, with an upper bound of Length - 1; the DriveInfoWrap array is
    ' stored in an IDriveInfo() variable through array covariance.
    Dim wDriveInfos As IDriveInfo() = New DriveInfoWrap(driveInfos.Length - 1) {}

    For i As Integer = 0 To driveInfos.Length - 1
      wDriveInfos(i) = New DriveInfoWrap(driveInfos(i))
    Next
    Return wDriveInfos
  End Function

  ''' <summary>
  ''' Passes o unchanged to the wrapped DriveInfo's Equals, so the comparison is made from the
  ''' wrapped object's side.
  ''' </summary>
  Public Overrides Function Equals(ByVal o As Object) As Boolean Implements IDriveInfo.Equals
    Return _driveInfo.Equals(o)
  End Function

  Public Overrides Function GetHashCode() As Integer Implements IDriveInfo.GetHashCode
    Return _driveInfo.GetHashCode
  End Function

  ''' <summary>
  ''' Bracketed to reuse the name of Object.GetType; it reports the wrapped DriveInfo's type, not
  ''' DriveInfoWrap.
  ''' </summary>
  Public Function [GetType]() As System.Type Implements IDriveInfo.GetType
    Return _driveInfo.GetType
  End Function

  Public Overrides Function ToString() As String Implements IDriveInfo.ToString
    Return _driveInfo.ToString
  End Function
End Class
End Namespace
