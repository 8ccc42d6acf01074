' Contract over an X509 certificate store. Open must be called with OpenFlags before the store is
' used, and Close afterwards. Certificates are looked up by hash.
Imports System.Security.Cryptography.X509Certificates
Namespace Utility.CertificateGenerator.Interfaces

	Public Interface IX509Store

		Sub Add(cert As IX509Certificate2)
		Sub Close()
		Sub Open(flags As OpenFlags)

		Function Contains(certHash As Byte()) As Boolean
		Function GetList() As List(Of IX509Certificate2)

		ReadOnly Property Certificates As IX509Certificate2Collection
		ReadOnly Property Count As Integer
		ReadOnly Property Name As StoreName
	End Interface
End Namespace
