' Accumulates elapsed milliseconds per identifier in the dictionary it inherits from. LogTime
' returns a disposable that starts a stopwatch, and disposing it adds the elapsed time to that
' identifier's entry. Counters is created lazily on first read.
Namespace Utility
Public Class ExecutionTimer
  Inherits Dictionary(Of String, Long) 'the time in milliseconds

  Private _counters As Dictionary(Of String, Integer)
  Public Property Counters As Dictionary(Of String, Integer)
    Get
      If _counters Is Nothing Then
        _counters = New Dictionary(Of String, Integer)
      End If
      Return _counters
    End Get
    Set(ByVal value As Dictionary(Of String, Integer))
      _counters = value
    End Set
  End Property

  Private Class OperationTimer
    Implements IDisposable
    Private ReadOnly _identifier As String
    Private ReadOnly _parent As ExecutionTimer
    Private ReadOnly _timer As System.Diagnostics.Stopwatch

    Public Sub New(ByVal identifier As String, ByVal parent As ExecutionTimer)
      _identifier = identifier
      _parent = parent
      _timer = New System.Diagnostics.Stopwatch()
      _timer.Start()
    End Sub

    ''' <summary>
    ''' TryGetValue leaves current at 0 for a new identifier. Repeated timings add up, so blocks of
    ''' 30 ms and 20 ms under one key store 50; disposing twice adds again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      Dim current As Long
      _parent.TryGetValue(_identifier, current)
      current += _timer.ElapsedMilliseconds
      _parent(_identifier) = current
    End Sub
  End Class

  Public Function LogTime(ByVal identifier As String) As IDisposable
    Return New OperationTimer(identifier, Me)
  End Function

  Public HasQueryAnalysisError As Boolean = False
End Class
End Namespace
