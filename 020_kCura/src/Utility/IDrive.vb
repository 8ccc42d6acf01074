Namespace Utility
''' <summary>
''' Defines the basic functions used for computing disk usage.
''' </summary>
Public Interface IDrive
    Function GetTotalSize(ByVal path As String) As Long
    Function GetAvailableSize(ByVal path As String) As Long
    ''' <summary>
    ''' Returns an Integer while the sizes are Long, so usage comes back as a whole number.
    ''' </summary>
    Function GetDiskUsage(ByVal path As String) As Integer
End Interface
End Namespace
