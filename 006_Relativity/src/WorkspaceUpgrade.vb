Imports System.ComponentModel

Public Class WorkspaceUpgrade
	Public Const EDDS_ARTIFACT_ID As Integer = -1
	Public Const WORKSPACE_ENABLED As String = "Enabled"
	Public Const WORKSPACE_DISABLED As String = "Disabled"
	Public Const WORKSPACE_PENDING As String = "Pending"
	Public Const CANCEL_UPGRADE_VALUE As String = "CancelUpgrade"
	Public Const CANCEL_UPGRADE_TEXT As String = "Cancel Upgrade"
	Public Const RETRY_UPGRADE_VALUE As String = "RetryUpgrade"
	Public Const RETRY_UPGRADE_TEXT As String = "Retry Upgrade"
	Public Const DISABLE_WORKSPACE_VALUE As String = "DisableAccess"
	Public Const DISABLE_WORKSPACE_TEXT As String = "Disable Access"
	Public Const WORKSPACE_ACCESSIBILITY_FIELD_NAME As String = "WorkspaceAccessibility"
	Public Const WORKSPACE_ACCESSIBILITY_DISPLAY_NAME As String = "Workspace Accessibility"

	''' <summary>
	''' When the upgradestatus changes we need to be able to update the workspace accessbility.
	''' This function will map the correct workspace accessibility for each value of upgrade status.
	''' </summary>
	''' <param name="upgradeStatus"></param>
	''' <returns></returns>
	Public Shared Function ConvertUpgradeStatusToAccessibility(upgradeStatus As WorkspaceUpgradeStatus) As String
		' Only Completed and FailedApplicationUpgrade leave the workspace enabled. Every other
		' status, including Failed and Canceled, maps to Pending.
		Select Case upgradeStatus
			Case WorkspaceUpgradeStatus.Completed, WorkspaceUpgradeStatus.FailedApplicationUpgrade
				Return WORKSPACE_ENABLED
			Case WorkspaceUpgradeStatus.Disabled
				Return WORKSPACE_DISABLED
			Case Else
				Return WORKSPACE_PENDING
		End Select
	End Function


	''' <summary>
	''' Takes the raw integer. Undefined values fall back to Completed and so return Online, and
	''' only Disabled (9) returns Archived.
	''' </summary>
	Public Shared Function ConvertUpgradeStatusToArchiveStatus(upgradeStatus As Integer) As ArchiveStatus
		Dim archivedStatus As ArchiveStatus = ArchiveStatus.Online
		Dim status As WorkspaceUpgradeStatus = ConvertIntToUpgradeStatus(upgradeStatus)
		If status = WorkspaceUpgradeStatus.Disabled Then archivedStatus = ArchiveStatus.Archived
		Return archivedStatus
	End Function

	''' <summary>
	''' Implicit values: Online is 0, Archived is 1. Description holds the display text.
	''' </summary>
	Public Enum ArchiveStatus
		<Description("Online")>
		Online
		<Description("Archived")>
		Archived
	End Enum

	Public Enum DisableWorkspacePermission
		<Description("Can Disable")>
		CanDisable
		<Description("Workspace Not Upgraded")>
		NotUpgraded
		<Description("Insufficient Permissions")>
		InsufficientPermissions
		<Description("Cannot Disable - Other Reason")>
		Other
	End Enum

	Public Enum RestoreType
		<Description("None")>
		None
		<Description("Case Disabled")>
		CaseDisabled
	End Enum

	''' <summary>
	''' Each member shares its name and number with WorkspaceUpgradeStatus (1, 2, 5, 6, 8), so
	''' renumbering either breaks that correspondence.
	''' </summary>
	Public Enum StoreUpgradeStatus
		<Description("Pending")>
		Pending = 1
		<Description("Upgrading Scripts")>
		UpgradingScripts = 2
		<Description("Completed")>
		Completed = 5
		<Description("Failed Script Upgrade")>
		FailedScriptUpgrade = 6
		<Description("Canceled")>
		Canceled = 8
	End Enum

	Public Enum WorkspaceUpgradePriority
		<Description("High")>
		High = 50
		<Description("Medium")>
		Medium = 100
		<Description("Low")>
		Low = 150
	End Enum

	''' <summary>
	''' Stored values arrive as integers through ConvertIntToUpgradeStatus, so existing numbers must
	''' not change.
	''' </summary>
	Public Enum WorkspaceUpgradeStatus
		<Description("Pending")>
		Pending = 1
		<Description("Upgrading Scripts")>
		UpgradingScripts = 2
		<Description("Pending Application Upgrade")>
		PendingApplicationUpgrade = 3
		<Description("Upgrading Applications")>
		UpgradingApplications = 4
		<Description("Completed")>
		Completed = 5
		<Description("Failed Script Upgrade")>
		FailedScriptUpgrade = 6
		<Description("Failed Application Upgrade")>
		FailedApplicationUpgrade = 7
		<Description("Canceled")>
		Canceled = 8
		<Description("Disabled")>
		Disabled = 9
		<Description("Failed Upgrade")>
		Failed = 10
	End Enum

	''' <summary>
	''' Given the integer value of the WorkspaceUpgradeStatus this method
	''' will convert to WorkspaceUpgradeStatus enum.
	''' </summary>
	''' <param name="upgradeStatus">Value of Upgrade status</param>
	''' <param name="defaultStatus">The default status that should be used when upgradeStatus is no defined</param>
	''' <returns>The WorkspaceUpgradeState parsed from the int value</returns>
	''' <remarks>
	''' We need this method because some of the states have been removed and we need to handle the old values
	''' until the client code is deploy throughout all Relativity products.
	''' </remarks>
	Public Shared Function ConvertIntToUpgradeStatus(ByVal upgradeStatus As Integer, Optional defaultStatus As WorkspaceUpgradeStatus = WorkspaceUpgradeStatus.Completed) As WorkspaceUpgradeStatus
		' Any integer not defined in the enum, e.g. 0 or 11, returns defaultStatus, which is
		' Completed unless the caller supplies another.
		Dim returnStatus As WorkspaceUpgradeStatus = defaultStatus
		If [Enum].IsDefined(GetType(WorkspaceUpgradeStatus), upgradeStatus) Then returnStatus = CType(upgradeStatus, WorkspaceUpgradeStatus)
		Return returnStatus
	End Function
End Class
