Imports System.IO

Namespace Utility
  ''' <summary>Combines a sequence of TextReaders by sequentially enumerating their characters.</summary>
  Public Class CombinedTextReader
    Inherits TextReader

#Region "Private Constants"
    ''' <summary>
    ''' TextReader's end-of-data value for both Read and Peek.
    ''' </summary>
    Private Const _NO_DATA As Integer = -1
#End Region

#Region "Private Members"
    ''' <summary>Enumerates and holds onto the sequence of TextReaders.</summary>
    ''' <remarks></remarks>
    Private ReadOnly _readers As IEnumerator(Of TextReader)

    ''' <summary>Indicates whether there are any TextReaders left in the sequence.</summary>
    ''' <remarks></remarks>
    Private _HasReader As Boolean
#End Region

#Region "Constructors"
    ''' <summary>Creates a new instance with the given sequence of TextReaders.</summary>
    ''' <param name="readers">The TextReaders to combine into a single TextReader.</param>
    ''' <remarks>Null entries in the input sequence are removed silently.</remarks>
    Public Sub New(ByVal readers As IEnumerator(Of TextReader))
      _readers = readers
      ' Positions on the first reader. An empty sequence leaves HasReader False, so every Read and
      ' Peek returns -1. This class disposes each reader it finishes with.
      HasReader = _readers.MoveNext
    End Sub

    ''' <summary>Creates a new instance with the given sequence of TextReaders.</summary>
    ''' <param name="readers">The TextReaders to combine into a single TextReader.</param>
    ''' <remarks>Null entries in the input sequence are removed silently.</remarks>
    Public Sub New(ByVal readers As IEnumerable(Of TextReader))
      Me.New(readers.GetEnumerator)
    End Sub

    ''' <summary>Creates a new instance with the given params array of TextReaders.</summary>
    ''' <param name="readers">The TextReaders to combine into a single TextReader.</param>
    ''' <remarks>Null entries in the input array are removed silently.</remarks>
    Public Sub New(ByVal ParamArray readers() As TextReader)
      Me.New(readers.AsEnumerable)
    End Sub
#End Region

#Region "Peek and Read Implementations"
    Public Overrides Function Read() As Integer
      Dim result As Integer = _NO_DATA
      ' Keeps moving to the next reader until one yields a character, so -1 comes back only after
      ' every reader is exhausted. Example: readers "ab", Nothing, "" and "c" read as a, b, c,
      ' then -1.
      While (Me.HasReader) AndAlso (result = _NO_DATA)
        ' A Nothing entry reads as -1 and is skipped; this is how null entries are silently
        ' dropped.
        result = If(Me.FirstReader Is Nothing, _NO_DATA, Me.FirstReader.Read())
        If (result = _NO_DATA) Then
          Me.RemoveReader()
        End If
      End While

      Return result
    End Function

    Public Overrides Function Peek() As Integer
      Dim result As Integer = _NO_DATA
      While (Me.HasReader) AndAlso (result = _NO_DATA)
        ' Peek also removes and disposes exhausted readers, so it changes state. Any reader whose
        ' Peek reports -1 is treated as finished.
        result = If(Me.FirstReader Is Nothing, _NO_DATA, Me.FirstReader.Peek())
        If (result = _NO_DATA) Then
          Me.RemoveReader()
        End If
      End While

      Return result
    End Function
#End Region

#Region "Reader Enumeration"
    ''' <summary>Whether there are any TextReaders left in the sequence.</summary>
    ''' <value>Whether there are any TextReaders left in the sequence.</value>
    ''' <remarks></remarks>
    Private Property HasReader() As Boolean
      Get
        Return Me._HasReader
      End Get
      Set(ByVal value As Boolean)
        Me._HasReader = value
      End Set
    End Property

    ''' <summary>The current TextReader.</summary>
    ''' <value>The current TextReader.</value>
    ''' <remarks></remarks>
    Private ReadOnly Property FirstReader() As TextReader
      Get
        Return Me._readers.Current
      End Get
    End Property

    ''' <summary>Removes the current TextReader and preps the next TextReader, if it exists.</summary>
    ''' <remarks></remarks>
    Private Sub RemoveReader()
      'Dispose the current reader iff it's non-null.
      Me._readers.Current?.Dispose()

      'Move the enumeration onto the next TextReader, if applicable.
      Me.HasReader = Me._readers.MoveNext()
    End Sub

    ''' <summary>Disposes of the TextReader and its enumeration.</summary>
    ''' <param name="disposing">Whether we are disposing of the object.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)

      If (disposing) Then
        'We need to dispose of all of our TextReaders.
        While (Not Me._readers Is Nothing) AndAlso (Me.HasReader)
          Me.RemoveReader()
        End While
      End If
    End Sub
#End Region

  End Class
End Namespace
