Namespace InstanceSetting
''' <summary>
''' Identifiers for instance setting value types. The GUIDs identify stored records, so they must
''' never be regenerated.
''' </summary>
Public Class Constant
    ''' <summary>
    ''' Represents the id of the single-choice code type for all InstanceSettingDataType records.
    ''' </summary>
    Public Const VALUE_TYPE_CODE_TYPE_ID As Integer = 9

    ''' <summary>
    ''' Represents the GUID of the Text InstanceSettingDataType.
    ''' </summary>
    Public Shared ReadOnly VALUE_TYPE_GUID_TEXT As New Guid("f93af181-e586-41ec-bee4-59ceb3b9065f")
    ''' <summary>
    ''' Represents the GUID of the Integer InstanceSettingDataType.
    ''' </summary>
    Public Shared ReadOnly VALUE_TYPE_GUID_INT32 As New Guid("3b957b1e-f185-4098-89c5-f30536c5d9e6")
    ''' <summary>
    ''' Represents the GUID of the Positive Integer InstanceSettingDataType.
    ''' </summary>
    Public Shared ReadOnly VALUE_TYPE_GUID_POSITIVE_INT32 As New Guid("0ecaa365-48d1-467f-bafa-50427f39b492")
    ''' <summary>
    ''' Represents the GUID of the Non-Negative Integer InstanceSettingDataType.
    ''' </summary>
    Public Shared ReadOnly VALUE_TYPE_GUID_NONNEGATIVE_INT32 As New Guid("f283323e-70be-4cb5-b7f6-799259ccf75e")
    ''' <summary>
    ''' Represents the GUID of the Long Integer InstanceSettingDataType.
    ''' </summary>
    Public Shared ReadOnly VALUE_TYPE_GUID_INT64 As New Guid("aba6e488-1071-4041-bb41-9cbd4c8c7e4b")
    ''' <summary>
    ''' Represents the GUID of the Positive Long Integer InstanceSettingDataType.
    ''' </summary>
    Public Shared ReadOnly VALUE_TYPE_GUID_POSITIVE_INT64 As New Guid("2f001ab8-0e28-43be-9324-bae2a9c50d64")
    ''' <summary>
    ''' Represents the GUID of the Non-Negative Long Integer InstanceSettingDataType.
    ''' </summary>
    Public Shared ReadOnly VALUE_TYPE_GUID_NONNEGATIVE_INT64 As New Guid("844debd4-f9ab-4e99-965f-da099b86f358")
    ''' <summary>
    ''' Represents the GUID of the True/False InstanceSettingDataType.
    ''' </summary>
    Public Shared ReadOnly VALUE_TYPE_GUID_TRUE_FALSE As New Guid("f5e05698-7697-4e1c-a345-cf1b4d7d9bb9")
End Class
End Namespace
