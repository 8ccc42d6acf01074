' Logging contract with one pair of methods for each severity level from Verbose to Fatal. The
' second method of each pair also takes an exception. Messages are a template plus ParamArray
' values, so callers pass values separately instead of formatting them into the text.
Namespace Data.RowDataGateway
Public Interface ILogGateway
	Sub LogVerbose(messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogVerbose(ex As Exception, messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogDebug(messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogDebug(ex As Exception, messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogInformation(messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogInformation(ex As Exception, messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogWarning(messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogWarning(ex As Exception, messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogError(messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogError(ex As Exception, messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogFatal(messageTemplate As String, ParamArray propertyValues As Object())
	Sub LogFatal(ex As Exception, messageTemplate As String, ParamArray propertyValues As Object())
	''' <summary>
	''' Returns an ILogGateway, so a property can be attached and the result used for later log
	''' calls.
	''' </summary>
	Function PushProperty(propertyName As String, value As Object, Optional destructureObjects As Boolean = False) As ILogGateway
	''' <summary>
	''' Records a retry event by type name, apart from the message-based methods.
	''' </summary>
	Sub LogRetryEventMetric(retryEventType As String)
End Interface
End Namespace
