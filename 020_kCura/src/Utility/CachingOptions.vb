Namespace Utility
	''' <summary>
	'''   Defines the options used when working with locked and non-locked gets in <see cref = "LazyMemoryCache" />.
	''' </summary>
	Public Class CachingOptions
		''' <summary>
		'''   The cache expiration value must be provided as a thread sage method due to it not being a constant and can be modified by multiple threads.
		'''   If the value can be hardcoded (such as: "30" seconds), then use the overload of the same constructor that accepts hardcoded values.
		''' </summary>
		''' <param name = "expirationTimeSpan">
		'''   A thread safe method for getting the duration a cache value can exist before expiring.
		'''   Must not be negative.
		'''   This value should be able to be snapped into a local variable by calling the <see cref = "Func{T}" /> and evaluated.
		'''   If the snapped value is the same as expected, then pass the same <see cref = "Func{T}" /> instance to the constructor for reuse.
		'''   If the value has changed since the variable was created, then evaluate the <see cref = "Func{T}" /> again if thread safety is expected to  alway be enforced and construct a new <see cref = "CachingOptions" /> with the new value for updated use.
		'''   This is recommended for system values since they can be changed by the user at any time and enforcing consistency throughout any given usage of a variable should be used.
		'''   If eventual consistency is desired, then the originally defined <see cref = "Func{T}" /> instance in the constructor can be used for the remainder of the varibles lifetime.
		'''   This is recommended for rarely changed values, such as file share or web service url, since consistent usage of a variable is not required as a small detal taking longer to be invalid is not a problem.
		'''   In reality, it is recommended that most system values should be wrapped in a <see cref = "Func{T}" /> for evential consistency and inconsistent usage of variables should not be used for system values.
		''' </param>
		''' <param name = "expirationType">The type of expiration for a cache value.</param>
		Public Sub New(expirationTimeSpan As Func(Of TimeSpan), expirationType As LazyMemoryCache.ExpirationType)
			' These defaults are set first so that every constructor chain starts from them. The
			' overloads that delegate here then overwrite them. This includes the ReadOnly
			' _maxValueFactoryExecutionTime, which VB lets any constructor of this class assign.
			_maxValueFactoryExecutionTime = Function() TimeSpan.FromSeconds(30)
			MaxValueFactoryRetryAttempts = 1
			WaitForCompletionOnTimeout = False
			CacheNullValues = True
			DisposeRemovedEntries = True

			If expirationTimeSpan Is Nothing Then Throw New ArgumentNullException("expirationTimeSpan")
			' The Func itself is stored, not its result. Each read of ExpirationTimeSpan calls it
			' again, so a Func whose result changes gives different values over the object's
			' lifetime.
			_expirationTimeSpan = expirationTimeSpan
			Me.ExpirationType = expirationType
		End Sub

		''' <summary>
		'''   This constructor exists post-build.
		'''   Please use the constructors that accept a <see cref = "Func{T}" /> for the <see cref = "expirationTimeSpan" /> value to avoid inconsistencies that can occur while fetching data.
		''' </summary>
		''' <param name = "expirationTimeSpan">
		'''   The duration a cache value can exist before expiring.
		'''   This value will not react to changes during runtime.
		'''   See <see cref = "Func{System.TimeSpan}" /> "expirationTimeSpan" constructors for more information on stale values.
		'''   Must not be negative.
		''' </param>
		''' <param name = "expirationType">The type of expiration for a cache value.</param>
		Public Sub New(expirationTimeSpan As TimeSpan, expirationType As LazyMemoryCache.ExpirationType)
			' The fixed TimeSpan is checked here, at construction. A negative value throws
			' ArgumentException before any object exists, while TimeSpan.Zero is accepted.
			Me.New(ValidateAndWrapExpiration(expirationTimeSpan), expirationType)
		End Sub

		''' <summary>
		'''   This constructor exists post-build.
		'''   Please use the constructors that accept a <see cref = "Func{T}" /> for the <see cref = "expirationTimeSpan" /> value to avoid inconsistencies that can occur while fetching data.
		''' </summary>
		''' <param name = "expirationTimeSpan">
		'''   The duration a cache value can exist before expiring.
		'''   This value will not react to changes during runtime.
		'''   See <see cref = "Func{System.TimeSpan}" /> "expirationTimeSpan" constructors for more information on stale values.
		'''   Must not be negative.
		''' </param>
		''' <param name = "expirationType">The type of expiration for a cache value.</param>
		''' <param name = "maxValueFactoryExecutionTime">
		'''   A thread safe method for getting how long a <see cref = "valueFactory" /> can take to execute.
		'''   If this duration elapses and the value has not been gotten, then the cache will take an action depending on the options provided to the remainder of the constructor.
		'''   Must be greater than 0.
		'''   This value should be able to be snapped into a local variable by calling the <see cref = "Func{T}" /> and evaluated.
		'''   If the snapped value is the same as expected, then pass the same <see cref = "Func{T}" /> instance to the constructor for reuse.
		'''   If the value has changed since the variable was created, then evaluate the <see cref = "Func{T}" /> again if thread safety is expected to  alway be enforced and construct a new <see cref = "CachingOptions" /> with the new value for updated use.
		'''   This is recommended for system values since they can be changed by the user at any time and enforcing consistency throughout any given usage of a variable should be used.
		'''   If eventual consistency is desired, then the originally defined <see cref = "Func{T}" /> instance in the constructor can be used for the remainder of the varibles lifetime.
		'''   This is recommended for rarely changed values, such as file share or web service url, since consistent usage of a variable is not required as a small detal taking longer to be invalid is not a problem.
		'''   In reality, it is recommended that most system values should be wrapped in a <see cref = "Func{T}" /> for evential consistency and inconsistent usage of variables should not be used for system values.
		''' </param>
		Public Sub New(expirationTimeSpan As TimeSpan, expirationType As LazyMemoryCache.ExpirationType, maxValueFactoryExecutionTime As TimeSpan)
			' The expiration is validated before the execution time, so when both are invalid the
			' error names expirationTimeSpan.
			Me.New(ValidateAndWrapExpiration(expirationTimeSpan), expirationType, ValidateAndWrapValueFactoryExecution(maxValueFactoryExecutionTime))
		End Sub

		''' <summary>
		'''   The cache expiration value must be provided as a thread sage method due to it not being a constant and can be modified by multiple threads.
		'''   If the value can be hardcoded (such as: "30" seconds), then use the overload of the same constructor that accepts hardcoded values.
		''' </summary>
		''' <param name = "maxValueFactoryExecutionTime">
		'''   A thread safe method for getting how long a <see cref = "valueFactory" /> can take to execute.
		'''   If this duration elapses and the value has not been gotten, then the cache will take an action depending on the options provided to the remainder of the constructor.
		'''   Must be greater than 0.
		'''   This value should be able to be snapped into a local variable by calling the <see cref = "Func{T}" /> and evaluated.
		'''   If the snapped value is the same as expected, then pass the same <see cref = "Func{T}" /> instance to the constructor for reuse.
		'''   If the value has changed since the variable was created, then evaluate the <see cref = "Func{T}" /> again if thread safety is expected to  alway be enforced and construct a new <see cref = "CachingOptions" /> with the new value for updated use.
		'''   This is recommended for system values since they can be changed by the user at any time and enforcing consistency throughout any given usage of a variable should be used.
		'''   If eventual consistency is desired, then the originally defined <see cref = "Func{T}" /> instance in the constructor can be used for the remainder of the varibles lifetime.
		'''   This is recommended for rarely changed values, such as file share or web service url, since consistent usage of a variable is not required as a small detal taking longer to be invalid is not a problem.
		'''   In reality, it is recommended that most system values should be wrapped in a <see cref = "Func{T}" /> for evential consistency and inconsistent usage of variables should not be used for system values.
		''' </param>
		Public Sub New(expirationTimeSpan As Func(Of TimeSpan), expirationType As LazyMemoryCache.ExpirationType, maxValueFactoryExecutionTime As Func(Of TimeSpan))
			' The chained call checks expirationTimeSpan for null first, so a null expiration is
			' reported even when this argument is also null.
			Me.New(expirationTimeSpan, expirationType)

			If maxValueFactoryExecutionTime Is Nothing Then Throw New ArgumentNullException("maxValueFactoryExecutionTime")
			' This replaces the 30-second default set by the two-argument constructor.
			_maxValueFactoryExecutionTime = maxValueFactoryExecutionTime
		End Sub

		''' <summary>
		'''   The cache expiration value must be provided as a thread sage method due to it not being a constant and can be modified by multiple threads.
		'''   If the value can be hardcoded (such as: "30" seconds), then use the overload of the same constructor that accepts hardcoded values.
		''' </summary>
		''' <param name = "maxValueFactoryExecutionTime">
		'''   A thread safe method for getting how long a <see cref = "valueFactory" /> can take to execute.
		'''   If this duration elapses and the value has not been gotten, then the cache will take an action depending on the options provided to the remainder of the constructor.
		'''   Must be greater than 0.
		'''   This value should be able to be snapped into a local variable by calling the <see cref = "Func{T}" /> and evaluated.
		'''   If the snapped value is the same as expected, then pass the same <see cref = "Func{T}" /> instance to the constructor for reuse.
		'''   If the value has changed since the variable was created, then evaluate the <see cref = "Func{T}" /> again if thread safety is expected to  alway be enforced and construct a new <see cref = "CachingOptions" /> with the new value for updated use.
		'''   This is recommended for system values since they can be changed by the user at any time and enforcing consistency throughout any given usage of a variable should be used.
		'''   If eventual consistency is desired, then the originally defined <see cref = "Func{T}" /> instance in the constructor can be used for the remainder of the varibles lifetime.
		'''   This is recommended for rarely changed values, such as file share or web service url, since consistent usage of a variable is not required as a small detal taking longer to be invalid is not a problem.
		'''   In reality, it is recommended that most system values should be wrapped in a <see cref = "Func{T}" /> for evential consistency and inconsistent usage of variables should not be used for system values.
		''' </param>
		Public Sub New(expirationTimeSpan As Func(Of TimeSpan), expirationType As LazyMemoryCache.ExpirationType, maxValueFactoryExecutionTime As Func(Of TimeSpan), maxValueFactoryRetryAttempts As Int32, waitForCompletionOnTimeout As Boolean, cacheNullValues As Boolean, disposeRemovedEntries As Boolean)
			' These four assignments overwrite the defaults set in the two-argument constructor.
			Me.New(expirationTimeSpan, expirationType, maxValueFactoryExecutionTime)
			Me.MaxValueFactoryRetryAttempts = maxValueFactoryRetryAttempts
			Me.WaitForCompletionOnTimeout = waitForCompletionOnTimeout
			Me.CacheNullValues = cacheNullValues
			Me.DisposeRemovedEntries = disposeRemovedEntries
		End Sub

#Region "Properties"

		''' <summary>
		'''   Thread safe value for getting the duration a cache value can exist before expiring.
		'''   Must not be negative.
		'''   This value will change based on user input and is not a constant.
		''' </summary>
		Public ReadOnly Property ExpirationTimeSpan() As TimeSpan
			Get
				' The Func is called on every read, and the check below runs on every read. A Func
				' that later returns a negative span makes this getter throw at that read, not at
				' construction. Callers that need one consistent value should read it once into a
				' local.
				Dim value = _expirationTimeSpan()
				' The ParamName is the property name, ExpirationTimeSpan.
				If value.Ticks < 0L Then Throw New ArgumentException("Must not be negative", String.Format("{0}", "ExpirationTimeSpan"))
				Return value
			End Get
		End Property

		''' <summary>
		'''   The type of expiration for a cache value.
		'''   This value will change based on user input and is not a constant.
		''' </summary>
		Public Property ExpirationType() As LazyMemoryCache.ExpirationType

		''' <summary>
		'''   Thread safe value for getting how long a <see cref = "valueFactory" /> can take to execute.
		'''   Must be greater than 0.
		'''   If this duration elapses and the value has not been gotten, then the cache will take an action depending on the options provided to the constructor.
		'''   This value can change based on user input and is not a constant.
		'''   <remarks>If a value could be the return and Given Or Throw was expected, then the results of the First Or Add or Update will be discarded if the get was attempted with Or Throw but the value factory did not execute within the alloted time or there was a problem executing the value factory.</remarks>
		''' </summary>
		Public ReadOnly Property MaxValueFactoryExecutionTime() As TimeSpan
			Get
				Dim value = _maxValueFactoryExecutionTime()
				' Ticks < 1 rejects zero as well as negatives. The smallest accepted value is
				' TimeSpan.FromTicks(1).
				If value.Ticks < 1L Then Throw New ArgumentException("Must be greater than 0", String.Format("{0}", "MaxValueFactoryExecutionTime"))
				Return value
			End Get
		End Property

		''' <summary>
		'''   Defines how many times to attempt to get the value.
		'''   This value can change based on user input and is not a constant.
		'''   If not retries, then set the value to 0.
		''' </summary>
		Public Property MaxValueFactoryRetryAttempts() As Int32

		''' <summary>
		'''   Defines if an attepmt to get the value should wait for the thread holding the get lock be released if it fails for the requesting thread that failed to get the lock.
		'''   This value can change based on user input and is not a constant.
		'''   If true, then the value will wait for the thread holding the lcok be release indefinately.
		'''   If false, then the requesting thread  will return immediately.
		''' </summary>
		Public Property WaitForCompletionOnTimeout() As Boolean

		''' <summary>
		'''   Defines whether or not the cache is allowed to store values which are the default for the given type (typically null for reference types).
		'''   This value can change based on user input and is not a constant.
		'''   If true, then null values are permitted to be entered into the cache.
		'''   If false, then null values are not allowed to be entered into the cache.
		''' </summary>
		Public Property CacheNullValues() As Boolean

		''' <summary>
		'''   Defines whether or not items are disposed (if they are <see cref = "IDisposable" />), when they are removed from the cache.
		'''   This value can change based on user input and is not a constant.
		'''   If true, then items will be disposed when removed.
		'''   If false, then items will not be disposed when removed.
		''' </summary>
		Public Property DisposeRemovedEntries() As Boolean

#End Region

		''' <summary>
		'''   Creates a deep copy of the <see cref = "CachingOptions" />.
		''' </summary>
		Public Function Clone() As CachingOptions
			' The clone gets the same Func instances, so it reads the same live values as this
			' instance. ExpirationType and the four settings are copied as they stand now. The
			' null checks run again through the constructor chain.
			Return New CachingOptions(_expirationTimeSpan, ExpirationType, _maxValueFactoryExecutionTime, MaxValueFactoryRetryAttempts, WaitForCompletionOnTimeout, CacheNullValues, DisposeRemovedEntries)
		End Function

		''' <summary>
		'''   This is not a validation property, as the only "time" it is validated is the first and only time it is added to the cache.
		'''   If it has a negative <c>ticks</c>, then it is invalid as the value will expire quicker than when it is added.
		''' </summary>
		Private Shared Function ValidateAndWrapExpiration(expirationTimeSpan As TimeSpan) As Func(Of TimeSpan)
			' The closure captures the value that was just checked. The returned Func always
			' yields that value, so the later check in ExpirationTimeSpan cannot fail for it.
			If expirationTimeSpan.Ticks < 0L Then Throw New ArgumentException("Must not be negative", String.Format("{0}", "expirationTimeSpan"))
			Return Function() expirationTimeSpan
		End Function

		''' <summary>
		'''   This is not a validation property, as it does not exist after the contstructor.
		'''   If it has negative or 0 <c>ticks</c>, then it is invalid as the value factory will never execute.
		''' </summary>
		Private Shared Function ValidateAndWrapValueFactoryExecution(maxValueFactoryExecutionTime As TimeSpan) As Func(Of TimeSpan)
			' As above, the captured value already passed the same Ticks < 1 test that
			' MaxValueFactoryExecutionTime applies.
			If maxValueFactoryExecutionTime.Ticks < 1L Then Throw New ArgumentException("Must be greater than 0", String.Format("{0}", "maxValueFactoryExecutionTime"))
			Return Function() maxValueFactoryExecutionTime
		End Function

#Region "Members"

		''' <summary>
		'''   Backing <see cref = "Func{T}" /> of <see cref = "ExpirationTimeSpan" />.
		''' </summary>
		Private ReadOnly _expirationTimeSpan As Func(Of TimeSpan)

		''' <summary>
		'''   Backing <see cref = "Func{T}" /> of <see cref = "MaxValueFactoryExecutionTime" />.
		'''   Default is 30 seconds.
		''' </summary>
		Private ReadOnly _maxValueFactoryExecutionTime As Func(Of TimeSpan)

#End Region
	End Class
End Namespace
