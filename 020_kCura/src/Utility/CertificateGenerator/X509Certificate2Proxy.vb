Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports Interfaces = kCura.Utility.CertificateGenerator.Interfaces
Imports kCura.Utility.CertificateGenerator.Interfaces
Imports System.Net.NetworkInformation
Imports System.Security

Namespace Utility.CertificateGenerator
    ''' <summary>
    ''' The proxy object for an X509Certificate2 object within the repository.  Represents an object data-wise, but may have functions that allow the ability to "do" work rather than simply "store" information
    ''' </summary>
    ''' <remarks>If it can't store as much information as the normal cert objects carry, this should be expanded to use the original X509 objects as a backer</remarks>
    Public Class X509Certificate2Proxy
        Implements Interfaces.IX509Certificate2

#Region " Members "
        ''' <summary>
        ''' Local flag to say I'm expired.  This is updated by the IsExpired property each time it's run and the value saved to this member as well
        ''' </summary>
        ''' <remarks></remarks>
        Private _isExpired As Boolean = False
        ''' <summary>
        ''' Local certificate object for building proxy object
        ''' </summary>
        ''' <remarks></remarks>
        Private _originalInstance As X509Certificate2 = Nothing
        ''' <summary>
        ''' The name of the store for this cert.
        ''' </summary>
        ''' <remarks></remarks>
        Private _parentStore As String = Nothing

        ''' <summary>
        ''' Set only by the password constructor; every other constructor leaves it Nothing.
        ''' </summary>
        Private ReadOnly _securePassword As SecureString = Nothing
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Constructor to simply load existing cert object for use in a proxy object
        ''' </summary>
        ''' <param name="certificateObject">The certificate to load into an object</param>
        Public Sub New(ByVal certificateObject As X509Certificate2)
            ' With no store given, the certificate is tagged with the "My" store. The
            ' ParentStoreName setter lower-cases it, so it reads back as "my".
            ImportCertificate(certificateObject, "My")
        End Sub

        ''' <summary>
        ''' Constructor to load an X509Certificate2 object to be included in a proxy instance.  Forces you to specify which store you're importing from and which store the object came from
        ''' </summary>
        ''' <param name="certificateObject">The certificate to map into this object</param>
        ''' <param name="storeName">The string name of the store you want to be associated with the certificate</param>
        Public Sub New(ByVal certificateObject As X509Certificate2, ByVal storeName As String)
            ImportCertificate(certificateObject, storeName)
        End Sub

        Public Sub New(ByVal certificateFile As String, ByVal storeName As String)
            Try
                ' Any failure to load the file is rethrown with the file name in the message. The
                ' original exception is kept as the inner exception.
                ImportCertificate(New X509Certificate2(certificateFile), storeName)
            Catch ex As Exception
                Throw New Exception($"Unable to create X509Certificate2 object from file {certificateFile}", ex)
            End Try
        End Sub

        Public Sub New(ByVal certificateFile As String, ByVal storeName As String, ByVal password As String)
            _securePassword = New SecureString

            ' The password is copied char by char into a SecureString for the X509Certificate2
            ' constructor. A Nothing password throws a NullReferenceException here, before the
            ' Try, so that error is not wrapped.
            For Each passwordChar As Char In password
                _securePassword.AppendChar(passwordChar)
            Next
            Try
                ' Load failures here are wrapped the same way as in the file-only constructor.
                ImportCertificate(New X509Certificate2(certificateFile, _securePassword), storeName)
            Catch ex As Exception
                Throw New Exception($"Unable to create X509Certificate2 object from password-protected file {certificateFile}", ex)
            End Try
        End Sub
#End Region

#Region " Native .NET methods to proxy "

        Public Function GetNameInfo(ByVal nameType As X509NameType, ByVal forIssuer As Boolean) As String Implements Interfaces.IX509Certificate2.GetNameInfo
            Return _originalInstance.GetNameInfo(nameType, forIssuer)
        End Function

#End Region

#Region " Private methods to handle this class specifically "
        ''' <summary>
        ''' Allows the class to import a certificate already created without having to manually create it
        ''' </summary>
        ''' <param name="originalCert">The certificate object to map into this proxy</param>
        ''' <remarks></remarks>
        Protected Sub ImportCertificate(ByVal originalCert As X509Certificate2, ByVal storeName As String)
            ' Every proxied member reads from _originalInstance, and every constructor sets it
            ' here, so it is always set before use.
            _originalInstance = originalCert
            ' This goes through the property so the name is lower-cased. A Nothing name leaves the
            ' previous value in place.
            Me.ParentStoreName = storeName
        End Sub
        ''' <summary>
        ''' A method used to break a domain name string into it's component parts by name
        ''' <example>EXAMPLE: Given @"*.company.com", returns "*", "company", "com" in that order
        ''' <code>Dim goodString As String = "*.company.com"<para/>
        ''' Dim badString() As String = GetSplitDomain(goodString)</code>
        ''' </example>
        ''' </summary>
        ''' <param name="domainString">The string to be split by it's component parts of the domain as defined by the DNS (URI) standard</param>
        ''' <returns>A string array to be used by domain validation methods</returns>
        Protected Function GetSplitDomain(ByVal domainString As String) As String()
            Dim domainBreakdown() As String = Nothing
            Dim splitDomainRegex As New Regex("(?<protocol>http://)?(?<realDomain>[-A-Za-z0-9\.\*]+)(?<trailingData>.*)")
            Dim domainPieces As Match = splitDomainRegex.Match(domainString), realDomainPiece As String = Nothing
            ' The match fails only when the string has no allowed character at all. The Nothing
            ' returned then makes IsLocallyValid return False.
            If domainPieces.Success Then
                realDomainPiece = domainPieces.Groups.Item("realDomain").Value
                domainBreakdown = realDomainPiece.Split("."c)
            End If
            Return domainBreakdown
        End Function
        ''' <summary>
        ''' A method to determine if a certificate in question is valid based on the domain of the machine.
        ''' </summary>
        ''' <param name="givenDomain">The domain for this certificate</param>
        ''' <param name="domain">The domain of the computer</param>
        ''' <returns>Boolean</returns>
        Protected Function IsLocallyValid(ByVal givenDomain As String, ByVal domain As String) As Boolean
            Dim domainArr() As String = GetSplitDomain(givenDomain), computerDomainArr() As String = GetSplitDomain(domain), isValid As Boolean = False
            If domainArr IsNot Nothing AndAlso computerDomainArr IsNot Nothing Then
                Dim certCount As Integer = domainArr.Count(), machineCount As Integer = computerDomainArr.Count(), reverseCount As Integer = If(certCount < machineCount, certCount, machineCount), i As Integer
                isValid = True
                For i = 1 To reverseCount
                    Dim domainPiece As String = domainArr(certCount - i), machinePiece As String = computerDomainArr(machineCount - i)
                    ' A "*" label ends the comparison as a match, so labels to its left are
                    ' ignored. Other labels are compared case-insensitively using an ordinal
                    ' comparison.
                    If domainPiece.Equals("*") Then
                        Exit For
                    ElseIf Not domainPiece.Equals(machinePiece, StringComparison.OrdinalIgnoreCase) Then
                        isValid = False
                        Exit For
                    End If
                Next
            End If
            ' This stays False when either name failed to split.
            Return isValid
        End Function
#End Region

#Region " Interface methods to implement "
        ''' <summary>
        ''' The name of the store that owns this certificate.  Mutable in case it's not populated
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property ParentStoreName() As String Implements Interfaces.IX509Certificate2.ParentStoreName
            Get
                ' The getter never returns Nothing; an unset store reads as an empty string.
                If _parentStore Is Nothing Then
                    _parentStore = ""
                End If
                Return _parentStore
            End Get
            Set(ByVal value As String)
                If value IsNot Nothing Then
                    ' The name is stored lower-cased. Nothing is ignored and keeps the current
                    ' value.
                    _parentStore = value.ToLowerInvariant()
                End If
            End Set
        End Property
        ''' <summary>
        ''' A string name representing the issuer of the certificate, extracted from the GetNameInfo() method
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property DnsIssuerName() As String Implements Interfaces.IX509Certificate2.DnsIssuerName
            Get
                Return _originalInstance.GetNameInfo(X509NameType.DnsName, True)
            End Get
        End Property
        ''' <summary>
        ''' A string name representing what the certificate is issued to, extracted from the GetNameInfo() method
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property DnsIssuedToName() As String Implements Interfaces.IX509Certificate2.DnsIssuedToName
            Get
                Return _originalInstance.GetNameInfo(X509NameType.DnsName, False)
            End Get
        End Property
        ''' <summary>
        ''' A string name representing the friendly name of the certificate.  This value is unique within  the local certificate store.
        ''' </summary>
        ''' <value></value>
        Public Property FriendlyName() As String Implements Interfaces.IX509Certificate2.FriendlyName
            Get
                Return _originalInstance.FriendlyName
            End Get
            Set(ByVal value As String)
                _originalInstance.FriendlyName = value
            End Set
        End Property
        Public ReadOnly Property GetCertHash() As Byte() Implements Interfaces.IX509Certificate2.GetCertHash
            Get
                Return _originalInstance.GetCertHash()
            End Get
        End Property

        Public ReadOnly Property Handle() As IntPtr Implements Interfaces.IX509Certificate2.Handle
            Get
                Return _originalInstance.Handle
            End Get
        End Property

        ''' <summary>
        ''' Returns a boolean flag that indicates if the certificate is expired or not
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property IsExpired() As Boolean Implements Interfaces.IX509Certificate2.IsExpired
            Get
                ' This is recomputed on every read; _isExpired only keeps the last result. Both
                ' bounds are inclusive. A certificate that is not yet valid counts as expired,
                ' just like one past NotAfter. The check uses the local clock, matching the local
                ' times returned by NotBefore and NotAfter.
                Dim expirationDate As System.DateTime = System.DateTime.Now
                If expirationDate >= NotBefore And expirationDate <= NotAfter Then
                    _isExpired = False
                Else
                    _isExpired = True
                End If

                Return _isExpired

            End Get
        End Property

        Public ReadOnly Property IsSystemValid() As Boolean Implements Interfaces.IX509Certificate2.IsSystemValid
            Get
                ' Builds and checks the chain on every read; Verify does the same.
                Return _originalInstance.Verify()
            End Get
        End Property

        Public ReadOnly Property Issuer() As String Implements Interfaces.IX509Certificate2.Issuer
            Get
                Return _originalInstance.Issuer
            End Get
        End Property

        ''' <summary>
        ''' Returns a value flag to say if the certificate is valid for the machine, based on comparing the domain the cert is issued to with the machine domain it's on
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property IsValidInLocalDomain() As Boolean Implements Interfaces.IX509Certificate2.IsValidInLocalDomain
            Get
                ' The machine domain is read on every access. A domain with no splittable labels
                ' makes the result False.
                Return IsLocallyValid(Me.DnsIssuedToName, IPGlobalProperties.GetIPGlobalProperties.DomainName)
            End Get
        End Property

        Public ReadOnly Property NotAfter() As Date Implements Interfaces.IX509Certificate2.NotAfter
            Get
                Return _originalInstance.NotAfter
            End Get
        End Property

        Public ReadOnly Property NotBefore() As Date Implements Interfaces.IX509Certificate2.NotBefore
            Get
                Return _originalInstance.NotBefore
            End Get
        End Property

        ''' <summary>
        ''' The actual .NET X509Certificate2 this object is built on
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property OriginalX509Certificate2() As System.Security.Cryptography.X509Certificates.X509Certificate2 Implements Interfaces.IX509Certificate2.OriginalX509Certificate2
            Get
                Return _originalInstance
            End Get
        End Property

        Public ReadOnly Property RawData() As Byte() Implements Interfaces.IX509Certificate2.RawData
            Get
                Return _originalInstance.RawData
            End Get
        End Property

        ''' <summary>
        ''' Returns the simple form of the issuer.  A string with no other information than the issuer
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property SimpleIssuer() As String Implements Interfaces.IX509Certificate2.SimpleIssuer
            Get
                Return _originalInstance.GetNameInfo(X509NameType.SimpleName, True)
            End Get
        End Property
        ''' <summary>
        ''' The simple form of the subject.  This is a string with no other information than who the cert belongs to.
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property SimpleIssuedTo() As String Implements Interfaces.IX509Certificate2.SimpleIssuedTo
            Get
                Return _originalInstance.GetNameInfo(X509NameType.SimpleName, False)
            End Get
        End Property

        Public ReadOnly Property Subject() As String Implements Interfaces.IX509Certificate2.Subject
            Get
                Return _originalInstance.Subject
            End Get
        End Property

        Public ReadOnly Property Thumbprint() As String Implements Interfaces.IX509Certificate2.Thumbprint
            Get
                Return _originalInstance.Thumbprint
            End Get
        End Property

        Public ReadOnly Property Verify() As Boolean Implements Interfaces.IX509Certificate2.Verify
            Get
                Return _originalInstance.Verify()
            End Get
        End Property
#End Region

    End Class

End Namespace
