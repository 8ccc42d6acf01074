Namespace Utility
''' <summary>
''' Generic class used for caching table-derived data. Dictionary objects are used to store data. Intended for use
''' in business logic layers to improve performance when database hits need to be made as output values of
''' function calls. This class can be used to cache anything that is a table and can be represented as an in-memory
''' dictionary.
''' </summary>
''' <typeparam name="TDictionaryKey"></typeparam>
''' <typeparam name="TDictionaryValue"></typeparam>
''' <typeparam name="TFactoryData">The type for the cacheItemFactoryData argument of the GetOrAdd method. This does
''' not need to be IDisposable if it uses either the 'using ()' statement or the 'Using' block.</typeparam>
Public MustInherit Class LazyTableCache(Of TDictionaryKey, TDictionaryValue, TFactoryData)

	' This is used to add an identifier to the prefix of the cache key to support the situation where cache collissions
	' occur. Instantiating two derived classes with the same name in different projects/libraries and attempting to cache
	' the same value to the global LazyMemoryCache instance would result in a cache collision if the unique identifier
	' is not present.
	Private _uniqueIdentifier As String

	''' <summary>
	''' Each instance gets its own identifier, so entries are shared only through the same instance.
	''' </summary>
	Protected Sub New()
		_uniqueIdentifier = Guid.NewGuid().ToString()
	End Sub

	''' <summary>
	''' The cache item factory settings to use
	''' </summary>
	''' <returns>Dictionary containing the cached values</returns>
	Protected MustOverride Function CacheItemFactory(
	workspaceArtifactID As Integer,
	factoryData As TFactoryData,
	cancellationToken As Threading.CancellationToken) _
	As IDictionary(Of TDictionaryKey, TDictionaryValue)

	''' <summary>
	''' The cache expiration time between calls (relative to current time)
	''' </summary>
	Protected MustOverride ReadOnly Property ExpirationTimeSpan() As TimeSpan

	''' <summary>
	''' The type of expiration setting: absolute time span or sliding time span.
	''' </summary>
	Protected MustOverride ReadOnly Property ExpirationType() As LazyMemoryCache.ExpirationType

	''' <summary>
	''' Determines whether or not to wait for the ValueFactory thread to complete on timeout.
	''' </summary>
	Protected Overridable ReadOnly Property WaitForOperationCompletionOnTimeout() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Function RetrieveAll(factoryData As TFactoryData, workspaceArtifactID As Integer) As IDictionary(Of TDictionaryKey, TDictionaryValue)
		Return GetOrAddInternal(workspaceArtifactID, factoryData)
	End Function

	''' <summary>
	''' A key missing from the cached dictionary goes to CacheMissBehavior, which by default reloads
	''' the whole workspace once before failing.
	''' </summary>
	Public Function RetrieveValueByIdentifier(factoryData As TFactoryData, workspaceArtifactID As Integer, cacheIdentifier As TDictionaryKey) As TDictionaryValue
		Dim dictionary As IDictionary(Of TDictionaryKey, TDictionaryValue) = GetOrAddInternal(workspaceArtifactID, factoryData)
		If dictionary.ContainsKey(cacheIdentifier) Then
			Return dictionary(cacheIdentifier)
		End If
		Return CacheMissBehavior(factoryData, workspaceArtifactID, cacheIdentifier)
	End Function

	Protected Overridable Function CacheMissBehavior(factoryData As TFactoryData, workspaceArtifactID As Integer, cacheIdentifier As TDictionaryKey) As TDictionaryValue
		' Dropping the workspace entry forces GetOrAddInternal to run the factory again, so every
		' miss costs a full reload. A key still absent afterwards raises KeyNotFoundException.
		LazyMemoryCache.Instance.Remove(CacheKey(workspaceArtifactID))
		Dim dictionary As IDictionary(Of TDictionaryKey, TDictionaryValue) = GetOrAddInternal(workspaceArtifactID, factoryData)
		If dictionary.ContainsKey(cacheIdentifier) = False Then Throw New KeyNotFoundException($"Identifier '{cacheIdentifier.ToString()}' not found in workspace ID '{workspaceArtifactID.ToString()}'")
		Return dictionary(cacheIdentifier)
	End Function

	Public Sub Remove(workspaceArtifactID As Integer)
		LazyMemoryCache.Instance.Remove(CacheKey(workspaceArtifactID))
	End Sub

	''' <summary>
	''' Override this function to provide a value other than the default to use for the ValueFactory execution time.
	''' </summary>
	Protected Overridable Function MaxValueFactoryExecutionTime() As TimeSpan
		Return New TimeSpan(0, 0, 30)
	End Function

	''' <summary>
	''' Handles the ValueFactory in an application independent way.
	''' </summary>
	''' <param name="key"></param>
	''' <param name="factoryData"></param>
	''' <param name="cancellationToken"></param>
	''' <returns></returns>
	Private Function CacheItemFactoryInternal(key As String, factoryData As Object,
		cancellationToken As Threading.CancellationToken) As IDictionary(Of TDictionaryKey, TDictionaryValue)
		' Keys have the form "<identifier>:<workspaceID>" and a Guid string holds no colon, so
		' parts(1) is the workspace ID. Overrides of CacheKey must keep this layout.
		Dim parts = key.Split(":"c)
		' The token is only cancelled after the caller has already timed out, so the Nothing
		' returned by the filtered Catch does not reach a caller.
		Try
			Using registration = RegisterCancellation(CInt(parts(1)), CType(factoryData, TFactoryData),
				cancellationToken)
				Return CacheItemFactory(CInt(parts(1)), CType(factoryData, TFactoryData), cancellationToken)
			End Using

		Catch ex As Exception When cancellationToken.IsCancellationRequested
			' An exception was likely thrown from the underlying transport layer due to the cancellation occuring 
			' simulataneously with code execution.
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Register cancellation, if supported by the derived class.
	''' </summary>
	Protected Overridable Function RegisterCancellation(workspaceArtifactID As Integer,
		factoryData As TFactoryData,
		cancellationToken As Threading.CancellationToken) _
		As Threading.CancellationTokenRegistration
	End Function

	' Get the value for this key from the global cache. Set if it doesn't exist.
	Private Function GetOrAddInternal(workspaceArtifactID As Integer,
		factoryData As TFactoryData) _
		As IDictionary(Of TDictionaryKey, TDictionaryValue)
		' No removal callback is registered. A retry count of 1 allows up to two factory runs,
		' each limited to MaxValueFactoryExecutionTime.
		Return DirectCast(LazyMemoryCache.Instance.GetOrAdd(CacheKey(workspaceArtifactID), factoryData,
				AddressOf CacheItemFactoryInternal, Nothing,
				ExpirationTimeSpan, ExpirationType, MaxValueFactoryExecutionTime(), 1, WaitForOperationCompletionOnTimeout),
			Global.System.Collections.Generic.IDictionary(
				Of TDictionaryKey,
					TDictionaryValue))
	End Function

	Protected Overridable Function CacheKey(workspaceArtifactID As Integer) As String
		Return _uniqueIdentifier & ":" & workspaceArtifactID.ToString
	End Function
End Class
End Namespace
