Imports System.Security.Cryptography
Imports System.Text

Namespace Crypto
	<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
	Public Class RngGuid

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function NewGuid() As Guid

			Using random As New RNGCryptoServiceProvider()
				Dim randomBytes(15) As Byte ' 16*8 = 128 bits
				random.GetBytes(randomBytes)
				' All 16 bytes come from the cryptographic random generator, so the version and
				' variant bits are random rather than fixed.
				Return New Guid(randomBytes)
			End Using

		End Function

	End Class
End Namespace
