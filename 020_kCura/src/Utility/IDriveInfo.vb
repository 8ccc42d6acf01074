Imports System.IO

Namespace Utility
''' <summary>
''' Provides access to information on System.IO.DriveInfo.
''' </summary>
Public Interface IDriveInfo
	''' <summary>
	''' Returns all assigned drives.
	''' </summary>
	''' <returns>An array of System.IO.DriveInfo Objects.</returns>
	Function GetDrives() As IDriveInfo()
	''' <summary>
	''' Determines whether the specified object is equal to the current object.
	''' </summary>
	''' <param name="o">The object to compare with the current object.</param>
	''' <returns>true if the specified object is equal to the current object; otherwise, false.</returns>
	Function Equals(ByVal o As Object) As Boolean
	''' <summary>
	''' Serves as a hash function for a particular type.
	''' </summary>
	''' <returns>A hash code for the current object.</returns>
	Function GetHashCode() As Integer
	''' <summary>
	''' Gets the type of the current instance.
	''' </summary>
	''' <returns>The runtime type of the current instance.</returns>
	Function [GetType]() As System.Type
	''' <summary>
	''' Returns a System.String representing the name of this drive.
	''' </summary>
	''' <returns>The name of this drive.</returns>
	Function [ToString]() As String

	''' <summary>
	''' Gets the amount of available free space on the drive.
	''' </summary>
	''' <returns>A long integer value that specifies the number of bytes available on the current drive or volume.</returns>
	ReadOnly Property AvailableFreeSpace() As Long
	''' <summary>
	''' Gets the name of the file system.
	''' </summary>
	''' <returns>The name of the storage device. On Windows systems, examples include NTFS and FAT32.</returns>
	ReadOnly Property DriveFormat() As String
	''' <summary>
	''' Gets a value that specifies the drive type.
	''' </summary>
	''' <returns>A value that specifies the drive type.</returns>
	ReadOnly Property DriveType() As DriveType
	''' <summary>
	''' Gets a value that indicates whether a drive is ready.
	''' </summary>
	''' <returns>true if the drive is ready; false if the drive is not ready.</returns>
	ReadOnly Property IsReady() As Boolean
	''' <summary>
	''' Gets the name of a drive.
	''' </summary>
	''' <returns>The name of the drive.</returns>
	ReadOnly Property Name() As String
	''' <summary>
	''' Gets the root directory of a drive.
	''' </summary>
	''' <returns>A System.IO.DirectoryInfo object that contains the root directory of the drive.</returns>
	ReadOnly Property RootDirectory() As DirectoryInfo
	''' <summary>
	''' Gets the total amount of free space available on the current drive.
	''' </summary>
	''' <returns>A long integer value that specifies the number of bytes available on the current drive or volume.</returns>
	ReadOnly Property TotalFreeSpace() As Long
	''' <summary>
	''' Gets the total size of storage space on the current drive or volume.
	''' </summary>
	''' <returns>A long integer value that specifies the size of the drive or volume, in bytes.</returns>
	ReadOnly Property TotalSize() As Long
	''' <summary>
	''' Gets the volume label of a drive.
	''' </summary>
	''' <returns>The volume label.</returns>
	ReadOnly Property VolumeLabel() As String
End Interface
End Namespace
