Namespace Crypto.DataProtection
''' <summary>
''' Defines what Key Store should be used for Encryption/Decryption
''' </summary>
<Obsolete(Constants.CRYPTO_OBSOLETE_MESSAGE)>
Public Enum Store
    ''' <summary>
    ''' Use the machine level key store
    ''' </summary>
    MachineStore

    ''' <summary>
    ''' Use the user-specific key store
    ''' </summary>
    UserStore
End Enum
End Namespace
