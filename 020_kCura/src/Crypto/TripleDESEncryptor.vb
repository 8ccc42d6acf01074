Imports System.Security.Cryptography
Imports System.IO.Stream
Imports System.Text

Namespace Crypto
	' Summary:
	'     A Triple DES compatible with encryption algorithm.
	<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
	Public Class TripleDESEncryptor
		Private Shared DES As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
		Private Shared SHA As SHA1CryptoServiceProvider = New SHA1CryptoServiceProvider()
		Private Shared _HashLockObject As New Object

        ' memory varible: singleton instances (object instances shared by different tasks)
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function SHAHash(ByVal value As String) As Byte()
			SyncLock _HashLockObject
				Return SHA.ComputeHash(System.Text.Encoding.ASCII.GetBytes(value))
			End SyncLock
		End Function
		Private Shared Function PadHash(ByVal hash As Byte()) As Byte()
			Dim l As Integer = hash.Length
			Dim p As Integer = 0
			If l < 16 Then 'make sure that we have at least 128 bits, otherwise we may have a key that is too short
				l = 16
			End If
			Dim d As Integer = l Mod 8
			If d <> 0 Then
				p = 8 - d
			End If
			If Not p = 0 Then
				ReDim Preserve hash(UBound(hash) + p)
			End If
			Return hash
		End Function
		' Summary:
		'     Encrypts the input string and returns a base64 encoded string. 
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal key As String) As String
			DES.Key = PadHash(SHAHash(key))
			DES.Mode = CipherMode.ECB 'The default CipherMode is CipherMode.CBC and corresponds to encryption mechanisms done by .NET 2.0 and below.
			Return Convert.ToBase64String(DES.CreateEncryptor().TransformFinalBlock(System.Text.Encoding.ASCII.GetBytes(stringToEncrypt), 0, System.Text.Encoding.ASCII.GetBytes(stringToEncrypt).Length))
		End Function
		' Summary:
		'     Takes in a Triple DES compatible encrypted input as a base64 strings and outputs
		'     the decrypted string.
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function Decrypt(ByVal encryptedString As String, ByVal key As String) As String
			DES.Key = PadHash(SHAHash(key))
			DES.Mode = CipherMode.ECB 'The default CipherMode is CipherMode.CBC and corresponds to encryption mechanisms done by .NET 2.0 and below.
			Dim buffer As Byte() = Convert.FromBase64String(encryptedString)
			Return System.Text.Encoding.ASCII.GetString(DES.CreateDecryptor().TransformFinalBlock(buffer, 0, buffer.Length))
		End Function

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function EncryptWithEncoding(stringToEncrypt As String, key As String, encoding As Encoding) As String
			DES.Key = PadHash(SHAHash(key))
			DES.Mode = CipherMode.ECB 'The default CipherMode is CipherMode.CBC and corresponds to encryption mechanisms done by .NET 2.0 and below.
			Dim data As Byte() = encoding.GetBytes(stringToEncrypt)
			Return Convert.ToBase64String(DES.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
		End Function

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function DecryptWithEncoding(encryptedString As String, key As String, encoding As Encoding) As String
			DES.Key = PadHash(SHAHash(key))
			DES.Mode = CipherMode.ECB 'The default CipherMode is CipherMode.CBC and corresponds to encryption mechanisms done by .NET 2.0 and below.
			Dim buffer As Byte() = Convert.FromBase64String(encryptedString)
			Return encoding.GetString(DES.CreateDecryptor().TransformFinalBlock(buffer, 0, buffer.Length))
		End Function

	End Class
End Namespace
