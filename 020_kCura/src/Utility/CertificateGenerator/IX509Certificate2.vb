' Contract wrapping an X509Certificate2 with its validity dates, names, hash and raw bytes. Code
' can read certificates through this interface and reach the framework object through
' OriginalX509Certificate2 when needed. ParentStoreName and FriendlyName are the only settable
' properties. GetNameInfo takes an X509NameType and a flag that selects the issuer name instead of
' the subject name.
Imports System.Security.Cryptography.X509Certificates

Namespace Utility.CertificateGenerator.Interfaces

    Public Interface IX509Certificate2

        Property ParentStoreName As String

        ''' <summary>
        ''' A property returning the certificate hash bytes, in the form that IX509Store.Contains
        ''' accepts.
        ''' </summary>
        ReadOnly Property GetCertHash As Byte()
        ReadOnly Property DnsIssuerName As String
        ReadOnly Property DnsIssuedToName As String
        Function GetNameInfo(ByVal nameType As X509NameType, ByVal forIssuer As Boolean) As String

        Property FriendlyName() As String
        ReadOnly Property Handle() As IntPtr
        ReadOnly Property IsExpired() As Boolean
        ReadOnly Property Issuer() As String
        ReadOnly Property IsSystemValid() As Boolean
        ReadOnly Property IsValidInLocalDomain() As Boolean
        ReadOnly Property NotAfter() As Date
        ReadOnly Property NotBefore() As Date
        ReadOnly Property OriginalX509Certificate2() As X509Certificate2
        ReadOnly Property RawData() As Byte()
        ReadOnly Property SimpleIssuer() As String
        ReadOnly Property SimpleIssuedTo() As String
        ReadOnly Property Subject() As String
        ReadOnly Property Thumbprint() As String
        ReadOnly Property Verify() As Boolean
    End Interface
End Namespace
