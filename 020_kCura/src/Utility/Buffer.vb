' A Buffer is a handle that borrows one byte array from a BufferPool, blocking in its constructor
' until the pool assigns an array or the timeout passes, and returning it through Release.
Namespace Utility


	Public Class Buffer

#Region " Private Fields "
		Private _value() As Byte
		Private _poolIndex As Int32
		Private _bufferPool As BufferPool
		Private _autoResetEvent As System.Threading.AutoResetEvent
#End Region

#Region " Public Methods "
		Public Sub New(ByVal bufferPool As BufferPool, ByVal timeout As Int32)
			_bufferPool = bufferPool
			' The event must exist before AcquireBuffer, because the pool may signal it during
			' that call.
			_autoResetEvent = New System.Threading.AutoResetEvent(False)
			_bufferPool.AcquireBuffer(Me)
			If Not _autoResetEvent.WaitOne(timeout, True) Then
				' On timeout the handle is still in the pool's wait list; Release removes it
				' before the exception.
				Release()
				Throw New BufferAcquisitionException(timeout)
			End If
		End Sub
		Public Sub Release()
			_bufferPool.ReleaseBuffer(Me)
		End Sub
#End Region

#Region " Public Properties "
		Public ReadOnly Property Value() As Byte()
			Get
				Return _value
			End Get
		End Property
#End Region

#Region " Internal Properties "
		Friend ReadOnly Property AutoResetEvent() As System.Threading.AutoResetEvent
			Get
				Return _autoResetEvent
			End Get
		End Property
		Friend Property PoolIndex() As Int32
			Get
				Return _poolIndex
			End Get
			Set(ByVal value As Int32)
				_poolIndex = value
			End Set
		End Property
#End Region

#Region " Internal Methods "
		Friend Sub SetValue(ByVal value() As Byte)
			_value = value
		End Sub
#End Region

	End Class
End Namespace
