Namespace Utility
''' <summary>
''' Generic class used for caching table-derived data. Data is stored as a IList objects. Intended for use in
''' business logic layers to improve performance when database hits need to be made as output values of
''' function calls. This class can be used to cache anything that is a table and can be represented as an in-memory array.
''' </summary>
''' <typeparam name="TListValue"></typeparam>
''' <typeparam name="TFactoryData">The type for the cacheItemFactoryData argument of the GetOrAdd method. This does
''' not need to be IDisposable if it uses either the 'using ()' statement or the 'Using' block.</typeparam>
Public MustInherit Class LazyTableCacheAsList(Of TListValue, TFactoryData)

	' This is used to add an identifier to the prefix of the cache key to support the situation where cache collissions
	' occur. Instantiating two derived classes with the same name in different projects/libraries and attempting to cache
	' the same value to the global LazyMemoryCache instance would result in a cache collision if the unique identifier
	' is not present.
	Private _uniqueIdentifier As String

	''' <summary>
	''' Each instance gets its own identifier, so two instances of the same derived class never
	''' share entries. Reuse one instance to share cached data.
	''' </summary>
	Protected Sub New()
		_uniqueIdentifier = Guid.NewGuid().ToString()
	End Sub

	''' <summary>
	''' The cache item factory settings to use
	''' </summary>
	''' <param name="workspaceArtifactID">The WorkspaceID, to be used as the cache key.</param>
	''' <returns>List containing the cached values</returns>
	Protected MustOverride Function CacheItemFactory(
		workspaceArtifactID As Integer,
		factoryData As TFactoryData,
		cancellationToken As Threading.CancellationToken) _
		As IList(Of TListValue)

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

	Public Overridable Function RetrieveAll(factoryData As TFactoryData, workspaceArtifactID As Integer) As IList(Of TListValue)
		Return GetOrAddInternal(workspaceArtifactID, factoryData)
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
	Private Function CacheItemFactoryInternal(key As String, factoryData As Object, cancellationToken As Threading.CancellationToken) As IList(Of TListValue)
		' Keys have the form "<identifier>:<workspaceID>". A Guid string holds no colon, so
		' parts(1) is the workspace ID. A CacheKey override must keep that layout or CInt fails.
		Dim parts = key.Split(":"c)
		' The token is only cancelled after the caller has already timed out, so the Nothing
		' returned by the filtered Catch is never seen by a caller.
		Try
			' The base RegisterCancellation returns a default registration, which does nothing
			' when disposed.
			Using registration = RegisterCancellation(CInt(parts(1)), CType(factoryData, TFactoryData), cancellationToken)
				Return CacheItemFactory(CInt(parts(1)), CType(factoryData, TFactoryData), cancellationToken)
			End Using

		Catch ex As Exception When cancellationToken.IsCancellationRequested
			' An exception was likely thrown from the underlying transport layer due to the cancellation occuring 
			' simultaneously with code execution.
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Register cancellation, if supported by the derived class.
	''' </summary>
	Protected Overridable Function RegisterCancellation(workspaceArtifactID As Integer, factoryData As TFactoryData, cancellationToken As Threading.CancellationToken) As Threading.CancellationTokenRegistration
	End Function

	' Get the value for this key from the global cache. Set if it doesn't exist.
	Private Function GetOrAddInternal(workspaceArtifactID As Integer, factoryData As TFactoryData) As IList(Of TListValue)
		' No removal callback is registered. A retry count of 1 allows up to two factory runs,
		' each limited to MaxValueFactoryExecutionTime (30 seconds by default).
		Return DirectCast(LazyMemoryCache.Instance.GetOrAdd(CacheKey(workspaceArtifactID), factoryData, AddressOf CacheItemFactoryInternal,
															Nothing, ExpirationTimeSpan, ExpirationType, MaxValueFactoryExecutionTime(), 1, WaitForOperationCompletionOnTimeout), 
														Global.System.Collections.Generic.IList(Of TListValue))
	End Function

	Protected Overridable Function CacheKey(workspaceArtifactID As Integer) As String
		Return _uniqueIdentifier & ":" & workspaceArtifactID.ToString
	End Function

End Class
End Namespace
