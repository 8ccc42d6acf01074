Namespace Crypto
''' <summary>
''' Static constant values used for Crypto code
''' </summary>
Public Module Constants
    ''' <summary>
    ''' Shared by every Obsolete attribute on the crypto types, such as Store.
    ''' </summary>
    Public Const CRYPTO_OBSOLETE_MESSAGE As String = "Contact Security (security@company.example) to discuss alternatives."
End Module
End Namespace
