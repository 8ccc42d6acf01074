' Lends a fixed number of equal-size byte arrays to Buffer handles under one lock. A flag per slot
' marks arrays in use; requests finding none free queue in FIFO order and are served as releases
' free slots. Changing count or size rebuilds the pool only once no array is lent out, so a
' pending resize makes new requests queue until the last release triggers it.
Namespace Utility
	Public Class BufferPool

		Private _prepareForResize As Boolean
		Private _activeBufferCount As Int32
		Private _bufferCount As Int32
		Private _bufferSize As Int32
		Private _poolLockObject As Object
		Private _waitList As System.Collections.ArrayList
		Private _pool()() As Byte
		Private _poolTracker() As Boolean

		Public Sub New(ByVal numberOfBuffers As Int32, ByVal bufferSize As Int32)
			_bufferSize = bufferSize
			_bufferCount = numberOfBuffers
			_poolLockObject = New Object
			_waitList = New System.Collections.ArrayList
			DoResize()
		End Sub

		Public Property BufferCount() As Int32
			Get
				Return _bufferCount
			End Get
			Set(ByVal Value As Int32)
				SyncLock _poolLockObject
					If _bufferCount <> Value Then
						_bufferCount = Value
						DoResize()
					End If
				End SyncLock
			End Set
		End Property
		Public Property BufferSize() As Int32
			Get
				Return _bufferSize
			End Get
			Set(ByVal Value As Int32)
				SyncLock _poolLockObject
					If _bufferSize <> Value Then
						_bufferSize = Value
						DoResize()
					End If
				End SyncLock
			End Set
		End Property
		Friend Sub AcquireBuffer(ByVal buffer As Buffer)
			SyncLock _poolLockObject
				Dim bufferPulled As Boolean

				' During a pending resize no array is handed out, even from a free slot, so no
				' handle receives an array about to be replaced.
				If Not _prepareForResize Then
					For i As Int32 = 0 To _poolTracker.Length - 1
						If Not _poolTracker(i) Then
							SetBufferData(buffer, i)
							bufferPulled = True
							Exit For
						End If
					Next
				End If

				If Not bufferPulled Then
					_waitList.Add(buffer)
				End If
			End SyncLock
		End Sub
		Friend Sub ReleaseBuffer(ByVal buffer As Buffer)
			SyncLock _poolLockObject
				Dim bufferIndex As Int32 = buffer.PoolIndex

				' A handle still in the wait list never got an array, so it is only dropped from
				' the queue.
				If _waitList.Contains(buffer) Then
					_waitList.Remove(buffer)
				ElseIf _poolTracker(bufferIndex) Then
					_activeBufferCount -= 1
					_poolTracker(bufferIndex) = False

					If Not _prepareForResize Then
						If _waitList.Count > 0 Then
							Dim bufferToFill As Buffer = CType(_waitList(0), Buffer)
							_waitList.RemoveAt(0)
							' The freed slot goes straight to the oldest waiter, which takes the
							' same index.
							SetBufferData(bufferToFill, bufferIndex)
						End If
					End If
				End If

				' Each release during a pending resize retries it; the rebuild happens once the
				' active count reaches zero.
				If _prepareForResize Then
					DoResize()
				End If
			End SyncLock
		End Sub
		Private Sub SetBufferData(ByVal buffer As Buffer, ByVal index As Int32)
			_activeBufferCount += 1
			_poolTracker(index) = True
			buffer.SetValue(_pool(index))
			buffer.PoolIndex = index
			buffer.AutoResetEvent.Set()
		End Sub
		Private Sub DoResize()
			If _activeBufferCount > 0 Then
				_prepareForResize = True
			Else
				_poolTracker = New Boolean(_bufferCount - 1) {}
				_pool = New Byte((_bufferCount - 1))() {}
				For j As Int32 = 0 To _pool.Length - 1
					_pool(j) = New Byte(_bufferSize - 1) {}
				Next

				Dim i As Int32
				' Queued handles get the new arrays in order, one per slot; extras keep waiting.
				While _waitList.Count > 0 AndAlso i < _bufferCount
					Dim buffer As Buffer = CType(_waitList(0), Buffer)
					_waitList.RemoveAt(0)
					SetBufferData(buffer, i)
					i += 1
				End While

				_prepareForResize = False
			End If
		End Sub

	End Class
End Namespace
