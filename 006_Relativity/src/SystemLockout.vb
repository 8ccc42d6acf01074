Imports System.ComponentModel

#If EnumsOnly = "" Then
#End If

''' <summary>
''' Used for specifying a system lock out.
''' </summary>
Public Enum SystemLockout
       '*** NOTE, when you add a code here, you must update the description and code in AccessLogger.LogEvent.
	''' <summary>
	''' Used to display log events. Does not actually result in a lock out.
	''' </summary>
	GrantAccess = -1
	<Description("Relativity encountered an issue. Contact your system administrator.")>
	Other = 0
	''' <summary>
	''' Members without a Description attribute have no message text defined here.
	''' </summary>
	GroupMembership = 1
	<Description("Your Relativity account has been disabled. Contact your system administrator.")>
	RelativityAccess = 2
	''' <summary>
	''' Same text as MetricsTransmissionBased; the two codes stay separate values.
	''' </summary>
	<Description("Relativity is temporarily unavailable. Contact your system administrator.")>
	CaseStatisticsBased = 3
	<Description("Your account isn’t configured to use Relativity. Contact your system administrator.")>
	InvalidLicense = 4
	''' <summary>
	''' Codes run from -1 to 12 with no gaps.
	''' </summary>
	InvalidAssembly = 5
	InvalidAssemblyAdmin = 6
	MissingLicense = 7
	WindowsCredentialsFailed = 8
	PIVCredentialsFailed = 9
	<Description("Relativity is temporarily unavailable. Contact your system administrator.")>
	MetricsTransmissionBased = 10
	<Description("Relativity encountered an issue with your OIDC provider.  Contact your system administator.")>
	OIDCBadCodeExchange = 11
	<Description("Environment is in maintenance mode. Contact your system administator.")>
	MaintenanceMode = 12
End Enum
#If EnumsOnly = "" Then

#End If
