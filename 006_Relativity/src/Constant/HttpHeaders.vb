Namespace Constant
''' <summary>
''' Header names must match on both sides, or the header is not recognised.
''' </summary>
Public Class HttpHeaders
    ''' <summary>
    ''' Name of LOGIN token used across applications.
    ''' </summary>
    Public Const UPGRADE_HEADER_NAME As String = "UpgradeLogin"
End Class
End Namespace
