Imports System.Security.Cryptography.X509Certificates

Namespace Utility.CertificateGenerator.Interfaces

    ''' <summary>
    ''' Abstracts a collection of IX509Certificate2 objects, supporting lookup by hash, filtered
    ''' search, listing and indexed access.
    ''' </summary>
    Public Interface IX509Certificate2Collection

        ''' <summary>
        ''' Matches on certificate hash bytes, pairing with IX509Certificate2.GetCertHash.
        ''' </summary>
        Function Contains(ByVal certHash As Byte()) As Boolean
        ''' <summary>
        ''' Returns the same interface type, so a filtered result can be searched again or checked
        ''' with Contains.
        ''' </summary>
        Function Find(ByVal findType As X509FindType, ByVal findValue As Object, ByVal validOnly As Boolean) As IX509Certificate2Collection
        Function GetList() As List(Of IX509Certificate2)
        ReadOnly Property Count() As Integer
        ''' <summary>
        ''' Pairs with Count for indexed iteration.
        ''' </summary>
        ReadOnly Property Item(ByVal index As Integer) As IX509Certificate2

    End Interface
	End Namespace
