Imports System.Runtime.Caching

Namespace Utility
''' <summary>
''' Process-wide cache reached through Instance. Each stored value is a Lazy(Of
''' LazyMemoryCacheItem), so a key's value is built only by the Lazy that won the insert.
''' </summary>
Public Class LazyMemoryCache
	Private _memoryCache As New MemoryCache("Relativity", Nothing)

	Protected Sub New()
	End Sub

	''' <summary>
	''' The default Lazy mode is thread-safe, so only one LazyMemoryCache is created even when the
	''' first accesses happen at the same time.
	''' </summary>
	Private Shared ReadOnly _instance As Lazy(Of LazyMemoryCache) = New Lazy(Of LazyMemoryCache)(Function() New LazyMemoryCache())

	Public Shared ReadOnly Property Instance() As LazyMemoryCache
		Get
			Return _instance.Value
		End Get
	End Property

	Public Enum ExpirationType
		Absolute
		Sliding
	End Enum

	''' <summary>
	''' This derives from CacheItemValueInitializationException, so its Catch in GetOrAdd must stay
	''' before the base-type Catch, or null results would be retried.
	''' </summary>
	Private Class NullCacheValueException
		Inherits CacheItemValueInitializationException
	End Class

	Public Function GetOrAdd(key As String, factoryData As Object, valueFactory As Func(Of String, Object, Threading.CancellationToken, Object), removeCallback As Action(Of String, Object, Object, CacheEntryRemovedReason), expirationTimeSpan As TimeSpan, expirationType As ExpirationType, maxValueFactoryExecutionTime As TimeSpan, Optional maxValueFactoryRetryAttempts As Integer = 1) As Object
		Return GetOrAdd(key, factoryData, valueFactory, removeCallback, expirationTimeSpan, expirationType, maxValueFactoryExecutionTime, maxValueFactoryRetryAttempts, False)
	End Function

	Public Function GetOrAdd(key As String, factoryData As Object, valueFactory As Func(Of String, Object, Threading.CancellationToken, Object), removeCallback As Action(Of String, Object, Object, CacheEntryRemovedReason), expirationTimeSpan As TimeSpan, expirationType As ExpirationType, maxValueFactoryExecutionTime As TimeSpan, maxValueFactoryRetryAttempts As Integer, waitForCompletionOnTimeout As Boolean) As Object
		Dim options As CachingOptions = New CachingOptions(expirationTimeSpan, expirationType, maxValueFactoryExecutionTime) With
		{
			.MaxValueFactoryRetryAttempts = maxValueFactoryRetryAttempts,
			.WaitForCompletionOnTimeout = waitForCompletionOnTimeout
		}
		Return GetOrAdd(key, factoryData, valueFactory, removeCallback, options)
	End Function

	''' <summary>
	''' Retrieve a value from the cache. If the value does not exist in the cache, then use the ValueFactory to
	''' retrieve the value and add it to the cache. This method guarantees only one call to ValueFactory, even with
	''' concurrent callers. If ValueFactory returns NULL then an exception is thrown. This exception is not cached and
	''' it does not retry.
	''' </summary>
	''' <param name="key"></param>
	''' <param name="factoryData"></param>
	''' <param name="valueFactory"></param>
	''' <param name="removeCallback"></param>
	''' <param name="options"></param>
	''' <returns>The value stored in the cache. Note that if ValueFactory returns null, then this returns null as well.</returns>
	''' <exception cref="T:System.ArgumentNullException">options, key or valueFactory is NULL.</exception>
	''' <exception cref="T:CacheItemValueInitializationException">If ValueFactory throws an exception or times out, then an exception of type CacheItemValueInitializationException is raised.</exception>
	Friend Function GetOrAdd(key As String, factoryData As Object, valueFactory As Func(Of String, Object, Threading.CancellationToken, Object), removeCallback As Action(Of String, Object, Object, CacheEntryRemovedReason), options As CachingOptions) As Object
		If options Is Nothing Then
			Throw New ArgumentNullException("options")
		End If
		If (String.IsNullOrEmpty(key)) Then
			Throw New ArgumentNullException("key")
		End If
		If valueFactory Is Nothing Then
			Throw New ArgumentNullException("valueFactory")
		End If

		Dim retVal As Object = Nothing
		' The ValueFactoryRetryAttempts value represents the number of times ValueFactory is executed and
		' CacheItemValueInitializationException is thrown. Then a final execution and failure results in an exception
		' of type CacheItemValueInitializationException being thrown. So, ValueFactory 
		' could be executed up to ValueFactoryRetryAttempts + 1 times.
		Dim retryAttempts = 0

		' With the default of 1, the factory runs at most twice. A negative
		' MaxValueFactoryRetryAttempts skips the loop and returns Nothing without running the
		' factory.
		While retryAttempts <= options.MaxValueFactoryRetryAttempts
			Try
				Dim myRetVal As Object = Nothing

				' Creating the Lazy runs nothing. If another caller's entry already exists, this
				' one is discarded without being evaluated.
				Dim lazyCacheItem = New Lazy(Of LazyMemoryCacheItem)(Function() GetValueForCacheItem(key, factoryData, valueFactory, removeCallback, options))
				Dim newCacheItem = New CacheItem(key, lazyCacheItem)
				Dim policy As CacheItemPolicy = GetCacheItemPolicy(options.ExpirationTimeSpan, options.ExpirationType, removeCallback)

				' The return value from AddOrGetExisting: If no item existed for the key, the value is null, 
				' otherwise it's the existing cache item.
				Dim existingCacheItem = _memoryCache.AddOrGetExisting(newCacheItem, policy)
				' Callers that lose the insert race read the stored Lazy. Its thread-safe Value
				' makes them wait for the single factory run instead of starting their own.
				If existingCacheItem.Value Is Nothing Then
					myRetVal = lazyCacheItem.Value.Value
				Else
					Dim existingLazyCacheItem As Lazy(Of LazyMemoryCacheItem) = DirectCast(existingCacheItem.Value, Lazy(Of LazyMemoryCacheItem))
					myRetVal = existingLazyCacheItem.Value.Value
				End If

				retVal = myRetVal
				' Pushes the counter past the limit to leave the loop.
				retryAttempts = options.MaxValueFactoryRetryAttempts + 1
			Catch ex As NullCacheValueException
				_memoryCache.Remove(key)
				retVal = Nothing
				retryAttempts = options.MaxValueFactoryRetryAttempts + 1
			Catch ex As CacheItemValueInitializationException
				If retryAttempts < options.MaxValueFactoryRetryAttempts Then
					' A thread-safe Lazy caches the exception its factory threw. Removing the
					' entry lets the next pass insert a fresh Lazy instead of rethrowing the old
					' failure.
					_memoryCache.Remove(key)
					retryAttempts += 1
				Else
					Throw
				End If
			End Try
		End While
		Return retVal
	End Function

	Friend Sub [Set](key As String, value As Object, removeCallback As Action(Of String, Object, Object, CacheEntryRemovedReason), options As CachingOptions)
		If options Is Nothing Then
			Throw New ArgumentNullException("options")
		End If
		If String.IsNullOrEmpty(key) Then
			Throw New ArgumentNullException("key")
		End If

		' Nothing is dropped without error unless CacheNullValues is set.
		If Not options.CacheNullValues AndAlso value Is Nothing Then
			Return
		End If

		Dim lazyCacheItem = New Lazy(Of LazyMemoryCacheItem)(Function() New LazyMemoryCacheItem(value, Nothing, removeCallback))
		Dim newCacheItem = New CacheItem(key, lazyCacheItem)
		Dim policy As CacheItemPolicy = GetCacheItemPolicy(options.ExpirationTimeSpan, options.ExpirationType, removeCallback)

		' Forces the value before storing, because CacheItemRemovedCallback skips Lazy values that
		' were never created.
		Dim validateValue = lazyCacheItem.Value
		_memoryCache.Set(newCacheItem, policy)
	End Sub

	Public Sub Remove(key As String)
		If String.IsNullOrEmpty(key) Then
			Throw New ArgumentNullException("key")
		End If
		_memoryCache.Remove(key)
	End Sub

	Public Sub Clear()
		' The MemoryCache class does not provide a clear method, or a method to enumerate and remove
		' items. This function is akin to other recipes found discussing ways to clear the cache.
		Dim oldCache As MemoryCache = _memoryCache
		' The new instance is swapped in before the old one is disposed, so calls made from now on
		' use the empty cache.
		_memoryCache = New MemoryCache(_memoryCache.Name, Nothing)
		oldCache.Dispose()
	End Sub


	' Retrieves the value for a cache item. This method is thread safe.
	Private Function GetValueForCacheItem(key As String, factoryData As Object, valueFactory As Func(Of String, Object, Threading.CancellationToken, Object), removeCallBack As Action(Of String, Object, Object, CacheEntryRemovedReason), options As CachingOptions) As LazyMemoryCacheItem
		Dim returnValue As Object = Nothing
		Dim exceptionDispatchInfo As CacheItemValueInitializationException = Nothing
		Dim mre = New Threading.ManualResetEvent(False)
		' The factory runs on its own thread so the caller can stop waiting after
		' MaxValueFactoryExecutionTime. The thread is never stopped; it is only signalled through
		' the token.
		Dim t As New Threading.Thread(
			Sub(theadCancellationToken As Object)
				Try
					returnValue = valueFactory(key, factoryData, DirectCast(theadCancellationToken, Threading.CancellationToken))
					' if CacheNullValues is false and a NULL value is returned then raise a NullCacheValueException
					' exception.
					If options.CacheNullValues = False AndAlso returnValue Is Nothing Then
						exceptionDispatchInfo = New NullCacheValueException()
					End If
				Catch ex As Exception
					exceptionDispatchInfo = New CacheItemValueInitializationException(
						$"Failure retrieving new value for key '{key}' in cache: {ex.Message}", ex)
				Finally
					mre.Set()
				End Try
			End Sub)

		Using tokenSource = New Threading.CancellationTokenSource()
			t.Start(tokenSource.Token)
			Dim success As Boolean = mre.WaitOne(options.MaxValueFactoryExecutionTime)
			If success Then
				mre.Dispose()
			End If
			' Checked before the timeout, so a factory failure or null result that finished in
			' time is reported as itself.
			If Not exceptionDispatchInfo Is Nothing Then
				Throw exceptionDispatchInfo
			End If
			If Not success Then
				tokenSource.Cancel()
				' Wait on the thread for it to complete.
				If options.WaitForCompletionOnTimeout Then
					' Join has no time limit. The token was cancelled just before, so Join returns
					' early only if the factory observes the token.
					t.Join()
					mre.Dispose()
				End If
				Throw New CacheValueInitializationTimeoutException(
					$"Failure retrieving new value for key '{key}' in cache before the timeout period of {options.MaxValueFactoryExecutionTime} elapsed")
			End If
		End Using

		' FactoryData is kept with the value so removeCallback receives it when the entry leaves
		' the cache.
		Return New LazyMemoryCacheItem(returnValue, factoryData, removeCallBack)
	End Function

	Private Sub CacheItemRemovedCallback(arguments As CacheEntryRemovedArguments)
		Dim lazyCacheItem As Lazy(Of LazyMemoryCacheItem) = DirectCast(arguments.CacheItem.Value, Lazy(Of LazyMemoryCacheItem))
		' Entries whose factory threw, or has not finished, have no created value, so their
		' removal raises no callback.
		If lazyCacheItem.IsValueCreated Then
			lazyCacheItem.Value.RemoveCallback.Invoke(arguments.CacheItem.Key, lazyCacheItem.Value.Value, lazyCacheItem.Value.FactoryData, arguments.RemovedReason)
		End If
	End Sub

	Private Function GetCacheItemPolicy(expirationTimespan As TimeSpan, expirationType As ExpirationType, removeCallback As Action(Of String, Object, Object, CacheEntryRemovedReason)) As CacheItemPolicy
		GetCacheItemPolicy = New CacheItemPolicy()
		' Zero means the entry never expires, whatever the expiration type.
		If expirationTimespan = TimeSpan.Zero Then
			GetCacheItemPolicy.AbsoluteExpiration = ObjectCache.InfiniteAbsoluteExpiration
		Else
			Select Case expirationType
				Case ExpirationType.Absolute
					' The deadline counts from when the policy is built, before the factory runs.
					' With a 10-minute span and a 30-second factory, the value stays cached for
					' about 9.5 minutes.
					GetCacheItemPolicy.AbsoluteExpiration = System.DateTime.UtcNow.Add(expirationTimespan)
				Case Else
					GetCacheItemPolicy.SlidingExpiration = expirationTimespan
			End Select
		End If

		If Not removeCallback Is Nothing Then
			GetCacheItemPolicy.RemovedCallback = New CacheEntryRemovedCallback(AddressOf CacheItemRemovedCallback)
		End If
	End Function

End Class

Friend Class LazyMemoryCacheItem
	Public Property Value() As Object
		Get
			Return _Value
		End Get
		Set
			_Value = value
		End Set
	End Property

	Public Property FactoryData() As Object
		Get
			Return _FactoryData
		End Get
		Set
			_FactoryData = value
		End Set
	End Property

	Public Property RemoveCallback() As Action(Of String, Object, Object, CacheEntryRemovedReason)
		Get
			Return _RemoveCallback
		End Get
		Set
			_RemoveCallback = value
		End Set
	End Property

	Private _Value As Object
	Private _FactoryData As Object
	Private _RemoveCallback As Action(Of String, Object, Object, CacheEntryRemovedReason)

	Public Sub New()
	End Sub

	Public Sub New(value As Object, factoryData As Object, removeCallBack As Action(Of String, Object, Object, CacheEntryRemovedReason))
		Me.Value = value
		Me.FactoryData = factoryData
		Me.RemoveCallback = removeCallBack
	End Sub
End Class
End Namespace
