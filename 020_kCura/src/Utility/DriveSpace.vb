' Reads a drive's space through GetDiskFreeSpaceEx when constructed and again on each Refresh. It
' retries with half-second pauses and caches the byte counts and percentages in fields that the
' read-only properties expose. If every attempt fails, it throws DriveSpaceException. ToReport and
' the shared converters turn the cached values into display text.
Imports System.Threading
Namespace Utility
Public Class DriveSpace
	Private Const BYTES_PER_MEGABYTE As Long = 1048576
	Private Const BYTES_PER_GIGABYTE As Long = 1073741824
	Private _driveName As String
	Private _userFreeSpace As Long
	Private _totalFreeSpace As Long
	Private _usedSpace As Long
	Private _freePercent As Double
	Private _usedPercent As Double
	Private _totalSpace As Long
	Private _uavailable As ULong
	Private _utotal As ULong
	Private _ufree As ULong
	''' <summary>
	''' Number of retries after the first attempt, so the default of 5 allows six calls.
	''' </summary>
	Private _retryCount As Integer = 5
	Private _success As Boolean = False

  Private Declare Auto Function GetDiskFreeSpaceEx Lib "kernel32.dll" (ByVal Drive As String, ByRef FreeBytesAvailableToCaller As ULong, ByRef TotalNumberOfBytes As ULong, ByRef TotalNumberOfFreeBytes As ULong) As Integer

  Public Sub New(ByVal driveName As String)
    Me.New(driveName, 5)
  End Sub

  Public Sub New(ByVal driveName As String, ByVal retries As Integer)

    _driveName = driveName
    ' Negative retry counts are clamped to 0, which still leaves one attempt.
    If retries < 0 Then
      _retryCount = 0
    Else
      _retryCount = retries
    End If
    Me.Refresh()

  End Sub

  Public Sub Refresh()
    _success = False
    ' With _retryCount 2, iterations 0, 1 and 2 each make one call; each failure, including the
    ' last, is followed by a 500 ms sleep, so up to 1.5 s passes before the exception.
    For i As Integer = 0 To _retryCount

	  ' A nonzero return means success. Convert.ToInt64 would throw OverflowException for a ULong
	  ' value above Long.MaxValue.
	  If (GetDiskFreeSpaceEx(DriveName, _uavailable, _utotal, _ufree) <> 0) Then
		  _driveName = DriveName
		  _userFreeSpace = Convert.ToInt64(_uavailable)
		  _totalFreeSpace = Convert.ToInt64(_ufree)
		  _totalSpace = Convert.ToInt64(_utotal)
		  ' Used space is total minus the caller-available free space, not total free space, so a
		  ' caller limited by a quota sees more space as used.
		  _usedSpace = _totalSpace - _userFreeSpace
		  ' Fractions between 0 and 1: 25 GB free out of 100 GB gives 0.25, which ToString("p")
		  ' renders as a percentage.
		  _freePercent = CType(_userFreeSpace / _totalSpace, Double)
		  _usedPercent = CType(_usedSpace / _totalSpace, Double)
		  _success = True
		  Exit For
	  End If
      Thread.Sleep(500)
    Next
    If (Not _success) Then
      Throw New DriveSpaceException("Unable to read the drive space with a return code of 0")
    End If


  End Sub

  Public ReadOnly Property DriveName() As String
    Get
      Return _driveName
    End Get
  End Property

  Public ReadOnly Property UserFreeSpace() As Long
    Get
      Return _userFreeSpace
    End Get
  End Property

  Public ReadOnly Property TotalFreeSpace() As Long
    Get
      Return _totalFreeSpace
    End Get
  End Property

  Public ReadOnly Property UsedSpace() As Long
    Get
      Return _usedSpace
    End Get
  End Property

  Public ReadOnly Property TotalSpace() As Long
    Get
      Return _totalSpace
    End Get
  End Property

  Public ReadOnly Property FreePercent() As Double
    Get
      Return _freePercent
    End Get
  End Property

  Public ReadOnly Property UsedPercent() As Double
    Get
      Return _usedPercent
    End Get
  End Property

  Public Function ToReport() As String()()
    ' The upper bound is 5, giving six label/value rows.
    Dim result(5)() As String
    result(0) = New String() {"Drive Name", DriveName}
    result(1) = New String() {"Free Space", ToFormattedMegabytes(UserFreeSpace)}
    result(2) = New String() {"Used Space", ToFormattedMegabytes(UsedSpace)}
    result(3) = New String() {"Total Space", ToFormattedMegabytes(TotalSpace)}
    result(4) = New String() {"%Free", FreePercent.ToString("p")}
    result(5) = New String() {"%Used", UsedPercent.ToString("p")}
    Return result
  End Function

  Public Shared Function ToGigabytes(ByVal numBytes As Long) As Long
    ' Rounds to the nearest whole gigabyte, with halves going to the nearest even value: 1.5 GiB
    ' of bytes gives 2, and 2.5 GiB also gives 2.
    Return Convert.ToInt64(numBytes / BYTES_PER_GIGABYTE)
  End Function

  Public Shared Function ToFormattedMegabytes(ByVal numBytes As Long) As String
    ' Shows grouped thousands and up to three decimals; 1,572,864 bytes gives "1.5 MB".
    Return (numBytes / BYTES_PER_MEGABYTE).ToString("#,#.### MB")
  End Function

End Class
End Namespace
