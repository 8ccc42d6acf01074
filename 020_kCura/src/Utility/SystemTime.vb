' Returns local or UTC time from one lazily created shared instance, or a fixed override when one
' is set; every shared field is read and written under one lock.
Namespace Utility
	Public Class SystemTime

		Private Shared _instance As SystemTime
		Private Shared _lockObject As New Object()
		Private Shared _overrideTime As System.DateTime?

		Public Shared ReadOnly Property Instance() As SystemTime

			Get
				SyncLock _lockObject
					If _instance Is Nothing Then
						_instance = New SystemTime
					End If
				End SyncLock
				Return _instance
			End Get
		End Property


		Private Sub New()
		End Sub

		Public Function Now() As System.DateTime
			SyncLock _lockObject
				Dim systemTime As System.DateTime = System.DateTime.Now
				If _overrideTime.HasValue Then
					systemTime = _overrideTime.Value
				End If
				Return systemTime
			End SyncLock
		End Function

		Public Function UtcNow() As System.DateTime
			SyncLock _lockObject
				Dim systemTime As System.DateTime = System.DateTime.UtcNow
				If _overrideTime.HasValue Then
					systemTime = _overrideTime.Value
				End If
				Return systemTime
			End SyncLock
		End Function

		''' <summary>
		''' Nothing clears the override. A set value is returned unchanged by both Now and UtcNow,
		''' whatever its Kind.
		''' </summary>
		Public Sub OverrideTime(ByVal setTime As System.DateTime?)
			SyncLock _lockObject
				_overrideTime = setTime
			End SyncLock
		End Sub

	End Class
End Namespace
