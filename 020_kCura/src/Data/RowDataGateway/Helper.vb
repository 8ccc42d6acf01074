' Static SQL helpers that work through a caller-supplied BaseContext: deadlock-aware execute and
' fill wrappers, SqlException classifiers, and delete, exists and truncate commands keyed by
' foreign-key columns. They also rewrite a statement so it runs on another server or database. The
' execute and fill wrappers hand their work as delegates to QueryRetryPolicy or
' AsyncQueryRetryPolicy, calling RetryOnDeadlock before RunQuery. The delete, exists and truncate
' methods release the context's connection in a Finally block whenever they run a statement, and
' all but TruncateTable wrap failures in a domain exception. RemoteDatabaseContext carries the
' target server and database, and derives a workspace ID from the database name.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports kCura.Data.RowDataGateway.Async
Imports kCura.Data.RowDataGateway.Logging
Imports kCura.Utility

Namespace Data.RowDataGateway
Public Module Helper

#Region "Constants"
	''' <summary>
	''' Placeholders are {0} prefix, {1} table and {2} column. The prefix is joined to the table
	''' name with no separator, so a non-empty prefix must carry its own trailing dot.
	''' </summary>
	Private Const _DELETE_FK As String = "DELETE FROM {0}" + "{1}" + " WHERE {2} = @ForeignKeyValue"
	''' <summary>
	''' Same placeholders as _DELETE_FK. The prefix also goes in front of sys.objects, and the
	''' delete runs only when a user table (type U) with that name exists, so a missing table is a
	''' silent no-op instead of an error.
	''' </summary>
	Private ReadOnly _DELETE_FK_WITH_CHECK As String = "
IF EXISTS(SELECT 1 FROM {0}sys.objects WHERE object_id = OBJECT_ID(N'[EDDSDBO].{1}') AND type = N'U')
BEGIN
	DELETE FROM {0}{1} WHERE {2} = @ForeignKeyValue
END"

	' Please see the details here for the different error codes:
	' https://docs.microsoft.com/en-us/azure/sql-database/sql-database-develop-error-messages
	Private Const LONG_WAIT_ON_WRITE As Integer = 4221
	Private Const SERVICE_NOT_FOUND As Integer = 40197
	Private Const DATABASE_IS_DOWN_DUE_TO_NETWORK As Integer = 40613
	Private Const RESOURCES_NOT_AVAILABLE As Integer = 49918
#End Region

#Region "Public Methods"
	''' <summary>
	''' Nothing for the Guid value type is Guid.Empty, so DBNull comes back as an all-zero Guid, not
	''' as a null. A null reference, a string or any other type falls through to the exception.
	''' </summary>
	Public Function ToNullOrGuid(ByVal value As Object) As Guid
		If (value Is DBNull.Value) Then
			Return Nothing
		ElseIf TypeOf value Is Guid Then
			Return CType(value, Guid)
		End If
		Throw New InvalidCastException("Value is neither a System.Guid or DBNull.")
	End Function

	''' <summary>
	''' A null reader and an already closed reader are both no-ops, so callers can call this from a
	''' Finally block without checking first.
	''' </summary>
	Public Sub CloseDataReader(ByVal reader As DbDataReader)
		If reader IsNot Nothing Then
			If reader.IsClosed = False Then
				reader.Close()
			End If
		End If
	End Sub

	Public Sub CloseSqlDataReader(ByVal reader As SqlDataReader)
		Call CloseDataReader(reader)
	End Sub

	''' <summary>
	''' The Fill call is wrapped in a lambda so the policy receives the work itself rather than its
	''' result and controls when it runs. The Public overloads pass no logger. The Friend overloads
	''' forward a SqlExecutionLogger.
	''' </summary>
	Public Sub FillDataAdapterWaitForDeadlocks(dataAdapter As SqlDataAdapter, dataTable As System.Data.DataTable)
		Dim query As Func(Of Integer) = Function()
										  Return dataAdapter.Fill(dataTable)
									  End Function

		ExecuteQueryWithRetryOnDeadlock(query, Nothing)
	End Sub

	Friend Sub FillDataAdapterWaitForDeadlocks(dataAdapter As SqlDataAdapter, dataTable As System.Data.DataTable, logger As SqlExecutionLogger)
		Dim query As Func(Of Integer) = Function()
										  Return dataAdapter.Fill(dataTable)
									  End Function

		ExecuteQueryWithRetryOnDeadlock(query, logger)
	End Sub

	Public Sub FillDataAdapterWaitForDeadlocks(dataAdapter As SqlDataAdapter, dataSet As DataSet)
		Dim query As Func(Of Integer) = Function()
										  Return dataAdapter.Fill(dataSet)
									  End Function

		ExecuteQueryWithRetryOnDeadlock(query, Nothing)
	End Sub

	Friend Sub FillDataAdapterWaitForDeadlocks(dataAdapter As SqlDataAdapter, dataSet As DataSet, logger As SqlExecutionLogger)
		Dim query As Func(Of Integer) = Function()
										  Return dataAdapter.Fill(dataSet)
									  End Function

		ExecuteQueryWithRetryOnDeadlock(query, logger)
	End Sub

	Public Function ExecuteNonQueryWaitForDeadlocks(command As SqlCommand) As Integer
		Dim query As Func(Of Integer) = Function()
											Return command.ExecuteNonQuery()
										End Function

		Return ExecuteQueryWithRetryOnDeadlock(query, Nothing)
	End Function

	Friend Function ExecuteNonQueryWaitForDeadlocks(command As SqlCommand, logger As SqlExecutionLogger) As Integer
		Dim query As Func(Of Integer) = Function()
											Return command.ExecuteNonQuery()
										End Function

		Return ExecuteQueryWithRetryOnDeadlock(query, logger)
	End Function

	''' <summary>
	''' func must create a new task on each call, because the policy is handed the factory, not a
	''' running task. The task from RunQuery is returned without being awaited here, and no logger
	''' is passed.
	''' </summary>
	Public Function ExecuteNonSqlQueryRetryOnDeadlockAsync(func As Func(Of Task(Of Integer)),
	                                                       cancelToken As Threading.CancellationToken) As Task(Of Integer)
		Dim asyncExecutor As AsyncQueryRetryPolicy(Of Integer) = New AsyncQueryRetryPolicy(Of Integer)(func, cancelToken, Nothing)
		asyncExecutor.RetryOnDeadlock()
		Return asyncExecutor.RunQuery()
	End Function

	''' <summary>
	''' Shared by every synchronous wrapper above: RetryOnDeadlock configures the policy before
	''' RunQuery executes the delegate, and RunQuery's value is returned unchanged, for example the
	''' row count from Fill or ExecuteNonQuery.
	''' </summary>
	Private Function ExecuteQueryWithRetryOnDeadlock(Of T)(executeQuery As Func(Of T), logger As SqlExecutionLogger) As T
		Dim executor As New QueryRetryPolicy(Of T)(executeQuery, logger)
		executor.RetryOnDeadlock()

		Return executor.RunQuery()
	End Function

	''' <summary>
	''' Context's and AsyncContext's ExecuteQueryAsObjectAsync and ExecuteQueryAsListAsync: up to
	''' maxRows rows of the context's reader through the converter, then the connection released.
	''' </summary>
	Friend Async Function ReadQueryAsListAsync(Of T)(query As QueryInformation, readerAsync As Func(Of QueryInformation, Task(Of SqlDataReader)), releaseConnection As Action, converter As Func(Of IDataReader, Threading.CancellationToken, Task(Of T)), maxRows As Integer) As Task(Of List(Of T))
		Dim result As New List(Of T)
		Try
			Using reader As SqlDataReader = Await readerAsync(query)
				' The count is tested before ReadAsync, so no row beyond maxRows is read. A
				' maxRows of zero or less returns an empty list without reading, and a Nothing
				' reader also gives an empty list.
				Do While reader IsNot Nothing AndAlso result.Count < maxRows AndAlso Await reader.ReadAsync(query.CancellationToken)
					result.Add(Await converter(reader, query.CancellationToken))
				Loop
			End Using
		Catch ex As Exception
			' Any failure, including cancellation through the token, is rethrown with the
			' statement text attached. The Using block has already disposed the reader before
			' Finally releases the connection.
			Throw New ExecuteSQLStatementFailedException("SQL Statement Failed:" & Environment.NewLine & query.Statement, ex)
		Finally
			releaseConnection()
		End Try
		Return result
	End Function

	''' <summary>
	''' Only a SqlException whose Number is in the listed set counts. Any other exception type, and
	''' Nothing, returns False.
	''' </summary>
	Public Function IsDeadLock(ByVal ex As Exception) As Boolean
		Const defaultValue As Boolean = False


		Dim sqlE = TryCast(ex, SqlException)
		If sqlE IsNot Nothing Then
			Select Case sqlE.Number
				Case 1205, 2755, 3635, 3928, 5231, 5252, 17888, 21870, 22840
					Return True

				Case Else
					Return defaultValue
			End Select
		Else
			Return defaultValue
		End If
	End Function

	''' <summary>
	''' Matches only the four named error numbers, and only on a SqlException.
	''' </summary>
	Public Function IsAzureSqlTransientError(ex As Exception) As Boolean
		Const defaultValue As Boolean = False

		Dim sqlE As SqlException = TryCast(ex, SqlException)
		If sqlE IsNot Nothing Then
			Select Case sqlE.Number
				Case LONG_WAIT_ON_WRITE, SERVICE_NOT_FOUND, DATABASE_IS_DOWN_DUE_TO_NETWORK, RESOURCES_NOT_AVAILABLE
					Return True

				Case Else
					Return defaultValue
			End Select
		Else
			Return defaultValue
		End If
	End Function

	''' <summary>
	''' Checks every SqlError in the collection, not just the first. One exact message match is
	''' enough.
	''' </summary>
	Public Function IsCancelledEvent(ByVal ex As Exception) As Boolean
		Dim sqlE = TryCast(ex, SqlException)
		If sqlE IsNot Nothing Then
			For Each o As SqlError In sqlE.Errors()
				If (o.Message = "Operation cancelled by user.") Then
					Return True
				End If
			Next
		End If
		Return False
	End Function

	Public Function IsQueryHintError(ByVal ex As Exception) As Boolean
		' The whole message must match exactly, with no prefix or partial matching, and the
		' exception must also be a SqlException.
		Return ex.Message = "Query processor could not produce a query plan because of the hints defined in this query. Resubmit the query without specifying any hints and without using SET FORCEPLAN." AndAlso TypeOf ex Is SqlException
	End Function

	''' <summary>
	''' TypeOf is tested first, so the CType casts that follow never run on a non-SqlException.
	''' </summary>
	Public Function IsTimeout(ByVal ex As Exception) As Boolean
		Return TypeOf ex Is SqlException AndAlso _
		 (CType(ex, SqlException).Number = -2 OrElse CType(ex, SqlException).Number = 258 OrElse CType(ex, SqlException).Number = 121)
	End Function

	Public Function IsExecutionTimeout(ByVal ex As Exception) As Boolean
		Return IsTimeout(ex) AndAlso ex.Message.StartsWith("Execution Timeout Expired.")
	End Function

	''' <summary>
	''' Any timeout number whose message doesn't begin with the execution-timeout text is classed as
	''' a connection timeout. The two predicates therefore split IsTimeout with no overlap.
	''' </summary>
	Public Function IsConnectionTimeout(ByVal ex As Exception) As Boolean
		Return IsTimeout(ex) AndAlso Not IsExecutionTimeout(ex)
	End Function

	''' <summary>
	''' Null or empty otherExceptions returns finalException itself. Otherwise a new exception is
	''' built that carries only text, with no inner exception. For two others the text lists the
	''' final exception, then "Exception 2", then "Exception 1", newest index first.
	''' </summary>
	Public Function CombineExceptions(finalException As Exception, otherExceptions As IEnumerable(Of Exception)) As Exception
		If otherExceptions Is Nothing OrElse otherExceptions.Count = 0 Then
			Return finalException
		End If

		Dim builder As New System.Text.StringBuilder()
		builder.AppendLine("Final exception:")
		builder.AppendLine(finalException.ToString())
		For i = otherExceptions.Count - 1 To 0 Step -1
			builder.AppendLine("----------------")
			builder.AppendLine($"Exception {i + 1}:")
			builder.AppendLine(otherExceptions(i).ToString())
		Next

		Return New ExecuteSQLStatementFailedException(builder.ToString())
	End Function

#End Region

#Region "Delete"

	''' <summary>
	''' The first three overloads fill in defaults: no existence check and an empty prefix.
	''' </summary>
	Public Sub DeleteFromTableByForeignKeyID(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal foreignKeyID As Int32)
		DeleteFromTableByForeignKeyID(context, tableName, foreignKeyIDName, foreignKeyID, False, String.Empty)
	End Sub

	Public Sub DeleteFromTableByForeignKeyID(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal foreignKeyID As Int32, ByVal prefix As String)
		DeleteFromTableByForeignKeyID(context, tableName, foreignKeyIDName, foreignKeyID, False, prefix)
	End Sub

	Public Sub DeleteFromTableByForeignKeyID(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal foreignKeyID As Int32, ByVal checkTableExistence As Boolean)
		DeleteFromTableByForeignKeyID(context, tableName, foreignKeyIDName, foreignKeyID, checkTableExistence, String.Empty)
	End Sub

	Public Sub DeleteFromTableByForeignKeyID(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal foreignKeyID As Int32, ByVal checkTableExistence As Boolean, ByVal prefix As String)
		' Formatted as prefix, table, column, with both names passed through
		' SqlNameHelper.GetSqlObjectName. The ID is always sent as an Int parameter, never spliced
		' into the text.
		Dim sqlStatement As String = _DELETE_FK

		If (checkTableExistence) Then
			sqlStatement = _DELETE_FK_WITH_CHECK
		End If

		Try
			Dim pList As New ParameterList
			pList.Add("@ForeignKeyValue", SqlDbType.Int, foreignKeyID)
			context.ExecuteNonQuerySQLStatement(String.Format(sqlStatement, prefix, SqlNameHelper.GetSqlObjectName(tableName), SqlNameHelper.GetSqlObjectName(foreignKeyIDName)), pList, Config.LongRunningQueryTimeout)
		Catch ex As Exception
			Throw New DeleteFailedException("DeleteFromTableByForeignKeyID Helper", ex)
		Finally
			context.ReleaseConnection()
		End Try
	End Sub

	' This function is used to delete from tables that cannot be contained in the workspaces.
	Public Sub RemoveFromTableByForeignKeyID(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal foreignKeyID As Int32, Optional prefix As String = "")
		Try
			Dim objectPrefix As String = If(String.IsNullOrEmpty(prefix), String.Empty, prefix & ".")
			Dim sqlStatement As String = $"
IF EXISTS(SELECT 1 FROM {objectPrefix}sys.objects WHERE object_id = OBJECT_ID(N'{objectPrefix}[EDDSDBO].{SqlNameHelper.GetSqlObjectName(tableName)}') AND type = N'U')
BEGIN
	UPDATE {prefix}.[EDDSDBO].{SqlNameHelper.GetSqlObjectName(tableName)} SET {SqlNameHelper.GetSqlObjectName(foreignKeyIDName)} = NULL WHERE {SqlNameHelper.GetSqlObjectName(foreignKeyIDName)} = @ForeignKeyValue
END"

			Dim pList As New ParameterList
			pList.Add("@ForeignKeyValue", SqlDbType.Int, foreignKeyID)
			context.ExecuteNonQuerySQLStatement(sqlStatement, pList, Config.LongRunningQueryTimeout)
		Catch ex As Exception
			Throw New UpdateFailedException("RemoveFromTableByForeignKeyID Helper", ex)
		Finally
			context.ReleaseConnection()
		End Try
	End Sub

	Public Sub DeleteMultipleFromTableByForeignKeyGuid(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal foreignKeyIDs As List(Of Guid), Optional prefix As String = "")
		' An empty list runs nothing and leaves the connection untouched, because the Try and its
		' Finally sit inside this check.
		If Not foreignKeyIDs.Count = 0 Then
			Try
				Dim pList As New ParameterList()
				pList.AddRange(foreignKeyIDs.Select(Function(id, i) New SqlParameter(String.Format("@IDValue{0}", i), id)))
				Dim idValues As String = String.Join(", ", foreignKeyIDs.Select(Function(id, i) String.Format("@IDValue{0}", i)))
				Dim sqlStatement As String = $"DELETE FROM {prefix}.[EDDSDBO].{SqlNameHelper.GetSqlObjectName(tableName)} WHERE {SqlNameHelper.GetSqlObjectName(foreignKeyIDName)} IN ({idValues});"
				context.ExecuteNonQuerySQLStatement(sqlStatement, pList, Config.LongRunningQueryTimeout)
			Catch ex As Exception
				Throw New DeleteFailedException("DeleteFromTableByForeignKeyGuid Helper", ex)
			Finally
				context.ReleaseConnection()
			End Try
		End If
	End Sub

	Public Sub DeleteMultipleFromTableByForeignKeyID(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal commaSeparatedListOfIDs As String)
		DeleteMultipleFromTableByForeignKeyID(context, tableName, foreignKeyIDName, commaSeparatedListOfIDs, -1)
	End Sub

	Public Sub DeleteMultipleFromTableByForeignKeyID(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal commaSeparatedListOfIDs As String, ByVal timeoutValue As Int32)
		Try
			Dim oSC As SqlCommand = context.GetConnection.CreateCommand
			oSC.Transaction = context.GetTransaction
			' A timeout of zero or less, including the -1 passed by the shorter overload, falls
			' back to Config.ConnectTimeout.
			If timeoutValue > 0 Then
				oSC.CommandTimeout = timeoutValue
			Else
				oSC.CommandTimeout = Config.ConnectTimeout
			End If

			Dim artifactIDRegEx As String = "\d+"
			Dim foreignKeyIDNodeTemplate As String = "<r>{0}</r>"
			Dim nodeJoinString As String = ""
			' Every run of digits is taken as one ID, so any separator works. "12, 34;56" becomes
			' <r><i>12</i><i>34</i><i>56</i></r>. A digit run too large for Int32 makes Parse
			' throw, which surfaces as DeleteFailedException, and input with no digits gives
			' <r></r>, which deletes nothing.
			Dim foreignKeyIDString As String = String.Format(
				foreignKeyIDNodeTemplate,
				String.Join(
					nodeJoinString,
					Regex.Matches(commaSeparatedListOfIDs, artifactIDRegEx).Cast(Of Match)().Select(Function (idMatch) "<i>" + Int32.Parse(idMatch.Value).ToString + "</i>")))
			oSC.Parameters.Add("@ArtifactIds", SqlDbType.Xml).Value = foreignKeyIDString
			' Names are bracket-quoted with ] doubled, so tableName must be a bare name. A dotted
			' name such as a.b becomes the single identifier [a.b].
			oSC.CommandText = $"Delete From [{tableName.Replace("]", "]]")}] Where [{foreignKeyIDName.Replace("]", "]]")}] IN(SELECT Id.value('.', 'INT') FROM @ArtifactIds.nodes('//i') t(Id))"

			oSC.ExecuteNonQuery()
		Catch ex As Exception
			Throw New DeleteFailedException("DeleteFromTableByForeignKeyID Helper", ex)
		Finally
			context.ReleaseConnection()
		End Try
	End Sub

	''' <summary>
	''' Both foreign keys must match for a row to be deleted. The names are bracket-quoted the same
	''' way as above, and both values are Int parameters.
	''' </summary>
	Public Sub DeleteFromTableByForeignKeyIDs(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyID1Name As String, ByVal foreignKeyID1 As Int32, ByVal foreignKeyID2Name As String, ByVal foreignKeyID2 As Int32)
		Try
			Dim oSC As SqlCommand = context.GetConnection.CreateCommand
			oSC.Transaction = context.GetTransaction
			oSC.CommandText = $"Delete From [{tableName.Replace("]", "]]")}] Where [{foreignKeyID1Name.Replace("]", "]]")}] = @ForeignKeyValue1 And [{foreignKeyID2Name.Replace("]", "]]")}] = @ForeignKeyValue2"
			oSC.Parameters.Add("@ForeignKeyValue1", SqlDbType.Int).Value = foreignKeyID1
			oSC.Parameters.Add("@ForeignKeyValue2", SqlDbType.Int).Value = foreignKeyID2
			oSC.ExecuteNonQuery()
		Catch ex As Exception
			Throw New DeleteFailedException("DeleteFromTableByForeignKeyIDs Helper", ex)
		Finally
			context.ReleaseConnection()
		End Try
	End Sub

	Public Sub DeleteFromTableByForeignKeyValue(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyValueName As String, ByVal foreignKeyValue As String)
		Try
			Dim oSC As SqlCommand = context.GetConnection.CreateCommand
			oSC.Transaction = context.GetTransaction
			oSC.CommandText = $"Delete From [{tableName.Replace("]", "]]")}] Where [{foreignKeyValueName.Replace("]", "]]")}] = @ForeignKeyValue"
			' No size is given, so SqlClient sizes the parameter from the value.
			oSC.Parameters.Add("@ForeignKeyValue", SqlDbType.VarChar).Value = foreignKeyValue
			oSC.ExecuteNonQuery()
		Catch ex As Exception
			Throw New DeleteFailedException("DeleteFromTableByForeignKeyID Helper", ex)
		Finally
			context.ReleaseConnection()
		End Try
	End Sub

#End Region

#Region "Exists"

	Public Function ExistsByForeignKey(ByVal context As BaseContext, ByVal tableName As String, ByVal foreignKeyIDName As String, ByVal foreignKeyID As Int32) As Boolean
		Try
			Dim oSC As SqlCommand = context.GetConnection.CreateCommand
			oSC.Transaction = context.GetTransaction
			oSC.CommandText = $"select Count(*) from [{tableName.Replace("]", "]]")}] where [{foreignKeyIDName.Replace("]", "]]")}] = @ForeignKeyValue"
			oSC.Parameters.Add("@ForeignKeyValue", SqlDbType.Int).Value = foreignKeyID
			' COUNT(*) returns an int, so DirectCast succeeds. Any count of one or more gives
			' True.
			Return DirectCast(oSC.ExecuteScalar(), Integer) > 0
		Catch ex As Exception
			Throw New ExistsFailedException("ExistsByForeignKey Failed", ex)
		Finally
			context.ReleaseConnection()
		End Try
	End Function

#End Region

#Region "Truncate"

	''' <summary>
	''' tableName is inserted as is, with no quoting, so the caller supplies any brackets or
	''' qualifiers. There is no Catch, so failures propagate unwrapped, unlike the other commands
	''' here.
	''' </summary>
	Public Sub TruncateTable(ByVal context As BaseContext, ByVal tableName As String)
		Try
			Dim command As SqlCommand = context.GetConnection.CreateCommand
			command.Transaction = context.GetTransaction
			command.CommandText = $"Truncate Table {tableName}"
			command.ExecuteNonQuery()
		Finally
			context.ReleaseConnection()
		End Try
	End Sub

#End Region

#Region "Remote Server"
	''' <summary>
	''' A Nothing context means the local database and yields an empty prefix. Otherwise the text
	''' comes from Config, based on the server and database names.
	''' </summary>
	Public Function GetRemoteDatabasePrepend(ByVal remoteDbContext As RemoteDatabaseContext) As String
		If remoteDbContext Is Nothing Then Return ""
		Return Config.RemoteDatabasePrependString(remoteDbContext.ServerName, remoteDbContext.DatabaseName)
	End Function

	Public Function GetRemoteDatabasePrependForDbo(ByVal remoteDbContext As RemoteDatabaseContext) As String
		If remoteDbContext Is Nothing Then Return ""
		Return Config.RemoteDatabasePrependStringForDboUser(remoteDbContext.ServerName, remoteDbContext.DatabaseName)
	End Function

	Public Function GetRemoteDatabasePrepend(ByVal serverName As String, ByVal remoteDbContext As RemoteDatabaseContext) As String
		If remoteDbContext Is Nothing Then Return ""
		' The server comparison ignores case. A remote server "S2" with database "Db" gives
		' [S2].[Db].[user]. on another server and [Db].[user]. on the same one, where user is
		' Config.MasterDatabaseUserName.
		If remoteDbContext.ServerName.ToLower <> serverName.ToLower Then
			Return $"[{remoteDbContext.ServerName.Replace("]", "]]")}].[{remoteDbContext.DatabaseName.Replace("]", "]]")}].[{Config.MasterDatabaseUserName.Replace("]", "]]")}]."
		Else
			Return $"[{remoteDbContext.DatabaseName.Replace("]", "]]")}].[{Config.MasterDatabaseUserName.Replace("]", "]]")}]."
		End If
	End Function

	Public Function GetSchemaLessRemoteDatabasePrepend(ByVal serverName As String, ByVal remoteDbContext As RemoteDatabaseContext) As String
		If remoteDbContext Is Nothing Then Return ""
		' Same server test as above, but it ends in ".." so the object resolves through the
		' default schema. An example is [Db].. on the same server.
		If remoteDbContext.ServerName.ToLower <> serverName.ToLower Then
			Return $"[{remoteDbContext.ServerName.Replace("]", "]]")}].[{remoteDbContext.DatabaseName.Replace("]", "]]")}].."
		Else
			Return $"[{remoteDbContext.DatabaseName.Replace("]", "]]")}].."
		End If
	End Function

	Public Function ExecuteNonQuerySQLStatementRemotely(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), context As BaseContext, remoteDbContext As RemoteDatabaseContext) As Int32
		Return ExecuteNonQuerySQLStatementRemotely(sqlStatement, parameters, -1, context, remoteDbContext)
	End Function

	Public Function ExecuteNonQuerySQLStatementRemotely(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), timeoutValue As Integer, context As BaseContext, remoteDbContext As RemoteDatabaseContext) As Int32
		' The parameters are materialized once, so the same list builds the sp_executesql
		' definitions and is also sent with the command.
		Dim pList = parameters.ToList()
		sqlStatement = GetRemoteExecutionSqlStatement(sqlStatement, pList, remoteDbContext, context)
		Return context.ExecuteNonQuerySQLStatement(sqlStatement, pList, timeoutValue)
	End Function

	Private Function GetRemoteExecutionSqlStatement(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), remoteDbContext As RemoteDatabaseContext, rdgContext As BaseContext) As String
		If remoteDbContext Is Nothing Then Return sqlStatement

		Dim returnSqlStatement = sqlStatement
		' A server change implies a database change, because the local database name can't be
		' reused on another server.
		Dim wasServerChanged As Boolean = Not String.Equals(rdgContext.ServerName, remoteDbContext.ServerName, StringComparison.InvariantCultureIgnoreCase)
		Dim wasDatabaseChanged As Boolean = wasServerChanged OrElse Not String.Equals(rdgContext.Database, remoteDbContext.DatabaseName, StringComparison.InvariantCultureIgnoreCase)

		If wasServerChanged OrElse wasDatabaseChanged Then

			Dim serverNameSection As String = If(wasServerChanged, String.Format("[{0}].", remoteDbContext.ServerName.Replace("]", "]]")), String.Empty)
			Dim databaseNameSection As String = If(wasDatabaseChanged, String.Format("[{0}].", remoteDbContext.DatabaseName.Replace("]", "]]")), String.Empty)
			' From server S1 and database D1 to server S1 and database D2 this yields "EXECUTE
			' [D2]..sp_executesql", because the empty server section leaves the format's dot after
			' the database bracket. With a different server it yields "[S2].[D2]..sp_executesql".
			Dim executionStatement As String = String.Format("EXECUTE {0}{1}.sp_executesql ", serverNameSection, databaseNameSection)

			' Single quotes are doubled so the original statement stays valid inside the N''
			' literal. When neither server nor database changed, the statement is returned
			' untouched.
			returnSqlStatement = String.Format("{0} N'{1}'", executionStatement, returnSqlStatement.Replace("'", "''"))

			' Definitions are added only when the collection holds at least one parameter, because
			' removing the trailing comma needs a character to remove.
			If parameters IsNot Nothing AndAlso parameters.Any() Then
				Dim paramDefinitionsList As New System.Text.StringBuilder
				Dim paramConstructionList As New System.Text.StringBuilder
				For Each param As SqlParameter In parameters
					paramDefinitionsList.Append(String.Format(" {0} {1},", param.ParameterName, GetSqlDBTypeString(param)))
					paramConstructionList.Append(String.Format(" {0} = {0},", param.ParameterName))
				Next

				' For one Int parameter @Id the pieces become " @Id Int" and " @Id = @Id". The
				' trailing commas are dropped before both are appended to the statement.
				paramConstructionList.Remove(paramConstructionList.Length - 1, 1)
				paramDefinitionsList.Remove(paramDefinitionsList.Length - 1, 1)
				returnSqlStatement = String.Format("{0}, N'{1}', {2}", returnSqlStatement, paramDefinitionsList.ToString(), paramConstructionList.ToString())
			End If

		End If

		Return returnSqlStatement
	End Function

	Private Function GetSqlDBTypeString(ByVal param As SqlParameter) As String
		' Maps a parameter to the type text used in the sp_executesql definitions. Unlisted types
		' fall back to the enum name, for example Int or DateTime.
		Select Case param.SqlDbType
			Case SqlDbType.VarBinary
				Return String.Format("VARBINARY({0})", param.Size)
			Case SqlDbType.Decimal
				If param.Precision > 0 Then Return String.Format("numeric({0}, {1})", param.Precision, param.Scale)
				Return "numeric"
			Case SqlDbType.NVarChar
				' The size is multiplied by four before the check. Size 500 gives NVARCHAR(2000),
				' while size 1000 reaches 4000 and becomes NVARCHAR(MAX).
				If (param.Size * 4) < 4000 Then
					Return String.Format("NVARCHAR({0})", param.Size * 4)
				Else
					Return "NVARCHAR(MAX)"
				End If
			Case SqlDbType.Timestamp
				Return "rowversion"
			Case SqlDbType.Variant
				Return "sql_variant"
			Case SqlDbType.VarChar
				Return String.Format("VARCHAR({0})", param.Size)
			Case SqlDbType.Binary
				Return "image"
			Case Else
				Return param.SqlDbType.ToString()
		End Select
	End Function


#End Region
End Module
''' <summary>
''' Immutable pair of server and database names used by the remote helpers above. A Nothing instance
''' means stay local.
''' </summary>
Public Class RemoteDatabaseContext
	Private _serverName As String
	Private _databaseName As String

	Public Sub New(serverName As String, databaseName As String)
		_serverName = serverName
		_databaseName = databaseName
	End Sub

	Public ReadOnly Property ServerName As String
		Get
			Return _serverName
		End Get
	End Property

	Public ReadOnly Property DatabaseName As String
		Get
			Return _databaseName
		End Get
	End Property

	''' <summary>
	''' True only for a database named EDDS, ignoring case. A null or empty name gives False.
	''' </summary>
	Public ReadOnly Property IsMasterDatabase As Boolean
		Get
			Dim returnValue As Boolean = False
			If Not String.IsNullOrEmpty(_databaseName) Then
				returnValue = String.Equals(_databaseName, "EDDS", StringComparison.InvariantCultureIgnoreCase)
			End If
			Return returnValue
		End Get
	End Property

	Public ReadOnly Property WorkspaceArtifactID As Int32?
		Get
			If Me.IsMasterDatabase Then
				Return Nothing
			Else
				' Every case-insensitive EDDS is removed, and the rest must convert with CInt, so
				' EDDS1234567 gives 1234567. A remainder that isn't numeric makes CInt throw.
				Dim workspaceID = Regex.Replace(_databaseName, "EDDS", "", RegexOptions.IgnoreCase)
				Return CInt(workspaceID)
			End If
		End Get
	End Property
End Class
End Namespace
