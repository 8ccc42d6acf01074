Imports System.Security.Cryptography
Imports System.Security
Imports System.Text

Namespace Crypto
	''' <summary>
	''' Static RSA helpers that take the key as an XML string on each call, build a fresh provider,
	''' and exchange data as UTF-8 text and Base64.
	''' </summary>
	<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
	Public Class RSAWrapper
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal key As String) As String
			Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider
				rsa.FromXmlString(key)
				Dim stringToEncryptAsBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(stringToEncrypt)
				' True selects OAEP padding, so Decrypt must also pass True; RSA can only encrypt
				' inputs shorter than the key's modulus minus the padding overhead.
				Return Convert.ToBase64String(rsa.Encrypt(stringToEncryptAsBytes, True))
			End Using
		End Function
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function Decrypt(ByVal stringToDecrypt As String, ByVal key As String) As String
			Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider
				' Decrypting needs the private key parameters in the XML; a key with only public
				' parameters makes Decrypt throw.
				rsa.FromXmlString(key)
				Dim byteStringToDecrypt() As Byte = Convert.FromBase64String(stringToDecrypt)
				Dim decryptedByteArray() As Byte = rsa.Decrypt(byteStringToDecrypt, True)
				Return System.Text.Encoding.UTF8.GetString(decryptedByteArray)
			End Using
		End Function

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function Sign(ByVal dataToSign As String, ByVal key As String) As String
			Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider()
				rsa.FromXmlString(key)
				Dim byteToSign() As Byte = System.Text.Encoding.UTF8.GetBytes(dataToSign)
				' Signs the SHA-1 hash of the UTF-8 bytes with the private key and returns the
				' signature as Base64.
				Return Convert.ToBase64String(rsa.SignData(byteToSign, New System.Security.Cryptography.SHA1CryptoServiceProvider))
			End Using
		End Function

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function Verify(ByVal dataToVerify As String, ByVal digest As String, ByVal key As String) As Boolean
			Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider()
				rsa.FromXmlString(key)
				Dim byteToVerify() As Byte = System.Text.Encoding.UTF8.GetBytes(dataToVerify)
				Dim byteToCompare() As Byte = Convert.FromBase64String(digest)
				' A signature mismatch returns False; a digest that is not valid Base64 throws
				' instead.
				Return rsa.VerifyData(byteToVerify, New System.Security.Cryptography.SHA1CryptoServiceProvider, byteToCompare)
			End Using
		End Function
	End Class
End Namespace
