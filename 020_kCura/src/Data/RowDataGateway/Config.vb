' Holds process-wide configuration for the row data gateway, entirely in shared members. Settings
' loads the named configuration section once, and the numeric properties reread keys from it on
' every call, falling back to fixed defaults when a key is absent, unconvertible or out of range.
' The active connection string comes from the shared ConnectionString instance. Several properties
' parse it by splitting on ';' and '=' to derive the master database name, server, user and
' connect timeout, caching the first result in shared fields. Those parts build bracketed prefixes
' for qualifying object names in SQL, and the obsolete format helpers rewrite a connection string
' for another server and database.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Text
Imports kCura.Config

Namespace Data.RowDataGateway
Public NotInheritable Class Config

	''' <summary>
	''' Filled lazily by Settings or by MockConfigurationValue; whichever runs first decides whether
	''' the real configuration section is ever loaded.
	''' </summary>
	Private Shared _config As IDictionary
	Private Shared _defaultTimeout As Integer
	''' <summary>
	''' These caches start empty and are filled on first read by their properties. String.Empty
	''' means not yet computed, so an empty result is never treated as cached.
	''' </summary>
	Private Shared _connectionFormatString As String = String.Empty
	Private Shared _masterDatabaseName As String = String.Empty
	Private Shared _masterDatabaseServer As String = String.Empty
	Private Shared _masterDatabaseUsername As String = String.Empty

	''' <summary>
	''' Fallbacks and floors used below: the parameter log length when it is unset or negative, the
	''' lowest value CommandTimeout returns, and the default command and connect timeout in seconds.
	''' </summary>
	Public Const DEFAULT_PARAMETER_LOGGING_MAX_LENGTH As Integer = 8000
	Public Const MINIMUM_COMMAND_TIMEOUT As Integer = 15
	Public Const DEFAULT_SQL_COMMAND_TIMEOUT As Integer = 30

	Public Shared ReadOnly Property Settings() As IDictionary
		Get
			' Loaded once. A missing section becomes an empty dictionary, so later lookups such as
			' Settings(key) return Nothing instead of failing on a null dictionary.
			If _config Is Nothing Then
				_config = Manager.GetConfig("kCura.Data.RowDataGateway")
				If _config Is Nothing Then _config = New Dictionary(Of String, Object)
			End If

			Return _config
		End Get
	End Property

	Public Shared ReadOnly Property ConnectionString As String
		Get
			' Rebuilt on every access, so SetConnectionString takes effect here at once. Throws
			' when the builder yields Nothing or an empty string.
			Dim connString = kCura.Data.RowDataGateway.ConnectionString.Instance.BuildConnectionString
			If String.IsNullOrEmpty(connString) Then
				Throw New ConfigurationException("Unable to determine connection string.")
			End If

			Return connString
		End Get
	End Property

	''' <summary>
	''' Replaces the shared ConnectionString instance with one built from the output of
	''' EnsureAppNameInConnectionString. Values already cached by MasterDatabaseName,
	''' MasterDatabaseServer, MasterDatabaseUserName, ConnectTimeout and ConnectionFormatString keep
	''' their earlier results.
	''' </summary>
	Public Shared Sub SetConnectionString(connectionString As String)
		kCura.Data.RowDataGateway.ConnectionString.Instance = New ConnectionString(
			kCura.Config.Config.EnsureAppNameInConnectionString(connectionString))
	End Sub

	Public Shared ReadOnly Property MasterDatabaseName() As String
		Get
			If _masterDatabaseName = String.Empty Then
				' Scans every key=value pair, matching the trimmed key case-insensitively; if the
				' key occurs more than once, the last value wins. For 'Data Source=srv1;Initial
				' Catalog=mydb;User ID=usr' this caches 'MYDB', uppercased, and it throws when no
				' initial catalog is present.
				Dim connParts As String() = ConnectionString.Split(";"c)
				For Each str As String In connParts
					Dim strParts As String() = str.Split("="c)
					If strParts(0).ToLower.Trim = "initial catalog" Then
						_masterDatabaseName = strParts(1).ToUpper
					End If
				Next
				If _masterDatabaseName = String.Empty Then
					Throw New ConnectionStringInvalidException("initial catalog not defined")
				End If
			End If
			Return _masterDatabaseName
		End Get
	End Property

	Public Shared ReadOnly Property MasterDatabaseServer() As String
		Get
			If _masterDatabaseServer = String.Empty Then
				Dim connParts As String() = ConnectionString.Split(";"c)
				For Each str As String In connParts
					Dim strParts As String() = str.Split("="c)
					' Same scan as MasterDatabaseName, but the value is not uppercased, so the
					' example above yields 'srv1'.
					If strParts(0).ToLower.Trim = "data source" Then
						_masterDatabaseServer = strParts(1)
					End If
				Next
				If _masterDatabaseServer = String.Empty Then
					Throw New ConnectionStringInvalidException("data source not defined")
				End If
			End If
			Return _masterDatabaseServer
		End Get
	End Property

	Public Shared ReadOnly Property MasterDatabaseUserName() As String
		Get
			If _masterDatabaseUsername = String.Empty Then
				Dim connParts As String() = ConnectionString.Split(";"c)
				For Each str As String In connParts
					Dim strParts As String() = str.Split("="c)
					If strParts(0).ToLower.Trim = "user id" Then
						' Uppercased like the database name, giving 'USR' for the example above.
						' It becomes the schema part of the non-dbo prefixes below.
						_masterDatabaseUsername = strParts(1).ToUpper
					End If
				Next
				If _masterDatabaseUsername = String.Empty Then
					Throw New ConnectionStringInvalidException("user id not defined")
				End If
			End If
			Return _masterDatabaseUsername
		End Get
	End Property

	Public Shared Function SanitizeCommandTimeout(ByVal potentialTimeout As Int32) As Int32
		' Zero or negative means the configured default: SanitizeCommandTimeout(0) returns
		' CommandTimeout, while SanitizeCommandTimeout(120) returns 120 unchanged.
		If potentialTimeout <= 0 Then Return CommandTimeout
		Return potentialTimeout
	End Function

	Public Shared ReadOnly Property CommandTimeout As Int32
		Get
			' Reread from Settings on each call with 30 as the default and a floor of 15, so a
			' configured 5 yields 15 and a configured 60 yields 60.
			Return Math.Max(Manager.GetSafeInt32Value(Settings, "DefaultSqlCommandTimeout", DEFAULT_SQL_COMMAND_TIMEOUT), MINIMUM_COMMAND_TIMEOUT)
		End Get
	End Property

	Private Shared _connectTimeout As Int32
	Public Shared ReadOnly Property ConnectTimeout As Int32
		Get
			' For an Int32, comparing to Nothing means comparing to 0, so 0 doubles as 'not yet
			' parsed'. A connection string that omits connect timeout, or sets it to 0, ends with
			' 30 cached, and a non-numeric value makes the CType conversion throw.
			If _connectTimeout = Nothing Then
				Dim connParts As String() = ConnectionString.Split(";"c)
				For Each str As String In connParts
					Dim strParts As String() = str.Split("="c)
					If strParts(0).ToLower.Trim = "connect timeout" Then
						_connectTimeout = CType(strParts(1).ToUpper, Int32)
					End If
				Next
				If _connectTimeout = Nothing Then
					_connectTimeout = DEFAULT_SQL_COMMAND_TIMEOUT
				End If
			End If
			Return _connectTimeout
		End Get
	End Property

	''' <summary>
	''' Without specifyServer this builds the two-part prefix '[MYDB].[USR].'; with it,
	''' '[srv1].[MYDB].[USR].', using the parsed values from the example above.
	''' </summary>
	Public Shared ReadOnly Property MasterDatabasePrependString(Optional ByVal specifyServer As Boolean = False) As String
		Get
			Dim theString As String
			If Not specifyServer Then
				theString = String.Format("[{0}].[{1}].", New Object() {MasterDatabaseName, MasterDatabaseUserName})
			Else
				theString = String.Format("[{0}].[{1}].[{2}].", New Object() {MasterDatabaseServer, MasterDatabaseName, MasterDatabaseUserName})
			End If
			Return theString
		End Get
	End Property

	''' <summary>
	''' Returns the same string as MasterDatabasePrependString with specifyServer left False.
	''' </summary>
	Public Shared ReadOnly Property GetEncryptionKey() As String
		Get
			Return MasterDatabasePrependString
		End Get
	End Property

	Public Shared ReadOnly Property MasterPrependStringForDatabase(ByVal databaseName As String) As String
		Get
			' Always three-part, even for a database on the master server:
			' MasterPrependStringForDatabase("other") gives '[srv1].[other].[USR].'.
			Dim retval As String = String.Format("[{0}].[{1}].[{2}].", New Object() {MasterDatabaseServer, databaseName, MasterDatabaseUserName})
			Return retval
		End Get
	End Property

	Public Shared ReadOnly Property MasterDatabaseContext As RemoteDatabaseContext
		Get
			' Builds a new RemoteDatabaseContext on every read, so callers never share one
			' instance through this property.
			Return New RemoteDatabaseContext(MasterDatabaseServer, MasterDatabaseName)
		End Get
	End Property

	Public Shared ReadOnly Property RemoteDatabasePrependString(ByVal serverName As String, ByVal databaseName As String) As String
		Get
			Dim theString As String
			' Server names are compared case-insensitively, and a match drops the server part:
			' ('SRV1','ws') gives '[ws].[USR].' while ('srv2','ws') gives '[srv2].[ws].[USR].'.
			' serverName must not be Nothing, because ToUpper is called on it.
			If serverName.ToUpper = Config.MasterDatabaseServer.ToUpper Then
				theString = String.Format("[{0}].[{1}].", New Object() {databaseName, MasterDatabaseUserName})
			Else
				theString = String.Format("[{0}].[{1}].[{2}].", New Object() {serverName, databaseName, MasterDatabaseUserName})
			End If
			Return theString
		End Get
	End Property

	Public Shared ReadOnly Property RemoteDatabasePrependStringForDboUser(ByVal serverName As String, ByVal databaseName As String) As String
		Get
			Dim theString As String
			If serverName.ToUpper = Config.MasterDatabaseServer.ToUpper Then
				' Uses the same server test as RemoteDatabasePrependString, but the schema is
				' fixed to dbo instead of the parsed user.
				theString = String.Format("[{0}].[{1}].", New Object() {databaseName, "dbo"})
			Else
				theString = String.Format("[{0}].[{1}].[{2}].", New Object() {serverName, databaseName, "dbo"})
			End If
			Return theString
		End Get
	End Property

	Public Shared ReadOnly Property NumberOfTriesOnDeadlock() As Integer
		Get
			' Any value below 1 resets to 3, so at least one try is always returned.
			Dim numberOfTimes As Integer = Manager.GetSafeInt32Value(Settings, "NumberOfTriesOnDeadlock", 3)
			If numberOfTimes < 1 Then numberOfTimes = 3
			Return numberOfTimes
		End Get
	End Property

	Public Shared ReadOnly Property DeadlockWaitDurationMilliseconds() As Integer
		Get
			' Wait durations reject zero and negatives: a configured 0 or -50 becomes 100 here,
			' 2000 for the timeout base wait and 50 for the Azure transient wait.
			Dim waitDuration As Integer = Manager.GetSafeInt32Value(Settings, "DeadlockWaitDurationMilliseconds", 100)
			If waitDuration <= 0 Then waitDuration = 100
			Return waitDuration
		End Get
	End Property

	Public Shared ReadOnly Property NumberOfTriesOnTimeout() As Integer
		Get
			Dim numberOfTimes As Integer = Manager.GetSafeInt32Value(Settings, "NumberOfTriesOnTimeout", 5)
			' Unlike the deadlock count, 0 is accepted here and only negatives reset to 5, so zero
			' tries on timeout is a valid setting.
			If numberOfTimes < 0 Then numberOfTimes = 5
			Return numberOfTimes
		End Get
	End Property

	Public Shared ReadOnly Property TimeoutBaseWaitDurationMilliseconds() As Integer
		Get
			Dim waitDuration As Integer = Manager.GetSafeInt32Value(Settings, "TimeoutBaseWaitDurationMilliseconds", 2000)
			If waitDuration <= 0 Then waitDuration = 2000
			Return waitDuration
		End Get
	End Property

	Public Shared ReadOnly Property NumberOfTriesOnAzureSqlTransientError() As Integer
		Get
			Dim numberOfTimes As Integer = Manager.GetSafeInt32Value(Settings, "NumberOfTriesOnAzureSqlTransientError", 3)
			If numberOfTimes < 1 Then numberOfTimes = 3
			Return numberOfTimes
		End Get
	End Property

	Public Shared ReadOnly Property AzureSqlTransientErrorWaitDurationMilliseconds() As Integer
		Get
			Dim waitDuration As Integer = Manager.GetSafeInt32Value(Settings, "AzureSqlTransientErrorWaitDurationMilliseconds", 50)
			If waitDuration <= 0 Then waitDuration = 50
			Return waitDuration
		End Get
	End Property

	Public Shared ReadOnly Property AppLockTimeoutInMilliseconds() As Integer
		Get
			' -1 is both the default and the floor. An unconvertible value, or one below -1 such
			' as -5, yields -1, while 0 and positive values pass through.
			Dim timeoutInMs As Integer = -1
			If Settings("AppLockTimeoutInMilliseconds") IsNot Nothing Then
				Try
					timeoutInMs = CType(Settings("AppLockTimeoutInMilliseconds"), Integer)
				Catch
					timeoutInMs = -1
				End Try
			End If
			If timeoutInMs < -1 Then
				timeoutInMs = -1
			End If
			Return timeoutInMs
		End Get
	End Property

	Public Shared ReadOnly Property ServiceBusLocation() As String
		Get
			Dim location As String = String.Empty
			' Throws when the key is missing or holds an empty string, so callers get either a
			' non-empty value or an exception.
			If Settings("ServiceBusConnectionString") IsNot Nothing Then
				location = CType(Settings("ServiceBusConnectionString"), String)
			End If

			If location = String.Empty Then
				Throw New ConnectionStringInvalidException("Service Bus Connection String not defined")
			End If
			Return location

		End Get
	End Property

	Public Shared ReadOnly Property AnalyticsCategorizationDeadlockWait() As Integer
		Get
			' Defaults to 30000 when the key is absent or unconvertible. No range check is
			' applied, so a configured negative value is returned as is.
			Dim output As Integer = 30000
			If Settings("AnalyticsCategorizationDeadlockWait") IsNot Nothing Then
				Try
					output = CType(Settings("AnalyticsCategorizationDeadlockWait"), Integer)
				Catch ex As System.Exception
					output = 30000
				End Try
			End If
			Return output
		End Get
	End Property

	''' <summary>
	''' The shared field keeps the last successfully converted value between calls, so an
	''' unconvertible setting leaves the previous result in place. Zero or negative becomes 600.
	''' </summary>
	Private Shared _longRunningQueryTimeout As Integer
	Public Shared ReadOnly Property LongRunningQueryTimeout() As Integer
		Get
			If Settings("LongRunningQueryTimeout") IsNot Nothing Then
				Try
					_longRunningQueryTimeout = CType(Settings("LongRunningQueryTimeout"), Integer)
				Catch
				End Try
			End If
			If _longRunningQueryTimeout <= 0 Then _longRunningQueryTimeout = 600
			Return _longRunningQueryTimeout
		End Get
	End Property

	Public Shared ReadOnly Property ParameterLoggingMaxLength() As Integer
		Get
			' A negative or unconvertible setting falls back to 8000; 0 is accepted and returned.
			Dim length = DEFAULT_PARAMETER_LOGGING_MAX_LENGTH
			If Settings("ParameterLoggingMaxLength") IsNot Nothing Then
				Try
					length = CType(Settings("ParameterLoggingMaxLength"), Integer)
					If length < 0 Then
						length = DEFAULT_PARAMETER_LOGGING_MAX_LENGTH
					End If
				Catch
					length = DEFAULT_PARAMETER_LOGGING_MAX_LENGTH
				End Try
			End If
			Return length
		End Get
	End Property

	Public Shared Sub MockConfigurationValue(ByVal configValue As String, ByVal value As Object)
		' Creates the dictionary when none is loaded yet, which also stops Settings from loading
		' the real section later. An existing key is never overwritten, so the first value stored
		' for a key wins.
		If _config Is Nothing Then _config = New Dictionary(Of String, Object)
		If Not _config.Contains(configValue) Then
			_config.Add(configValue, value)
		End If
	End Sub

	<Obsolete("This is being removed.  Please use IContextFactory on ContextFacotry.Instance")>
	Public Shared ReadOnly Property ConnectionFormatString() As String
		Get
			' Cached once from the current connection string, with the user id left as it is.
			If _connectionFormatString = String.Empty Then _connectionFormatString = GetConnectionFormatString(ConnectionString, Nothing)
			Return _connectionFormatString
		End Get
	End Property

	Private Shared Function GetConnectionFormatString(connectionString As String, replaceUserID As String) As String
		Dim retval As StringBuilder = New StringBuilder
		' Each pair is split at its first '=', so a value containing '=' stays whole, unlike in
		' the property parsers above. Key casing is kept and every pair gets a trailing ';': 'Data
		' Source=s;Initial Catalog=d;User ID=u;Connect Timeout=30' becomes 'Data
		' Source={0};Initial Catalog={1};User ID=u;Connect Timeout=30;'.
		Dim parts As String() = connectionString.Split(";"c)
		For Each part As String In parts
			Dim name As String = part.Substring(0, part.IndexOf("="))
			Dim value As String = part.Substring(part.IndexOf("=") + 1)
			Select Case name.ToLower.Trim
				Case "data source"
					retval.Append(name & "={0};")
				Case "initial catalog"
					retval.Append(name & "={1};")
				Case "user id"
					' A blank or whitespace replaceUserID keeps the original user id.
					Dim username As String = If(Not String.IsNullOrWhiteSpace(replaceUserID), replaceUserID, value)
					retval.Append(name & "=" & username & ";")
				Case Else
					retval.Append(name & "=" & value & ";")
			End Select
		Next
		Return retval.ToString
	End Function

	<Obsolete("This is being removed.  Please use IContextFactory on ContextFacotry.Instance")>
	Public Shared Function FormatConnectionString(ByVal connectionString As String, ByVal dataSource As String, ByVal initialCatalog As String) As String
		Return FormatConnectionString(connectionString, dataSource, initialCatalog, Nothing)
	End Function

	<Obsolete("This is being removed.  Please use IContextFactory on ContextFacotry.Instance")>
	Public Shared Function FormatConnectionString(ByVal connectionString As String, ByVal dataSource As String, ByVal initialCatalog As String, ByVal user As String) As String
		' Fills the placeholders made by GetConnectionFormatString. With the example above and
		' ('s2','d2','u2'), the result is 'Data Source=s2;Initial Catalog=d2;User ID=u2;Connect
		' Timeout=30;'.
		Return String.Format(GetConnectionFormatString(connectionString, user), dataSource, initialCatalog)
	End Function

End Class
End Namespace
