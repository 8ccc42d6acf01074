Imports System.Security.Cryptography
Imports System.Text
Imports System.IO

Namespace Crypto

	<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
	Public Class Password

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function Encrypt(ByVal password As String, ByVal salt As Byte()) As Byte()
			' Encrypts the password w/ salt.
			Dim algorithm As SHA1 = SHA1.Create()
			Dim e As New UTF8Encoding

			' Encode the password 
			' to feed it into a stream
			Dim bits As Byte() = e.GetBytes(password)

			' Define the stream on which 
			' the cryptography will operate
			Dim hashStream As CryptoStream = New CryptoStream(Stream.Null, algorithm, CryptoStreamMode.Write)
			hashStream.Write(bits, 0, bits.Length)
			hashStream.Write(salt, 0, salt.Length)
			hashStream.FlushFinalBlock()

			' Get the final crypted hash.
			Dim hash As Byte() = algorithm.Hash
			hashStream.Dispose()
			algorithm.Dispose()
			Return hash

		End Function

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function GenerateSalt() As Byte()
			Dim salt(10) As Byte
			Try
				Using random As New RNGCryptoServiceProvider
					random.GetBytes(salt)
					Return salt
				End Using
			Catch ex As CryptographicException
				Throw
			End Try

		End Function

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function BCryptEncrypt(ByVal password As String, ByVal salt As String) As String
			Try
				Return BCrypt.Net.BCrypt.HashPassword(password, salt)
			Catch ex As Exception
				Throw
			End Try
		End Function

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function BCryptGenerateSalt(ByVal rounds As Integer) As String
			Try
				Return BCrypt.Net.BCrypt.GenerateSalt(rounds)
			Catch ex As Exception
				Throw
			End Try
		End Function

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Shared Function BCryptCheckSalt(ByVal salt As String) As SaltInfo

			Dim info As New SaltInfo()
			info.IsValidBCryptSalt = True

			Try
				If Not String.IsNullOrEmpty(salt) Then

					' The first character should be $
					' 2nd - 3rd one max out the version number for this hash algorithm
					If Not (salt(0).Equals("$"c) And salt(1).Equals("2"c)) Then
						info.IsValidBCryptSalt = False
						info.SaltStatus = SaltInfo.ErrorStatus.InvalidVersion
					Else
						' Version number should be 2
						info.Version = 2
					End If

					Dim i As Integer

					' Check the 3rd character
					' It may be followed b the revision
					If salt(2).Equals("$"c) Then
						i = 3
					Else
						Dim revision As Char = salt(2)
						If Not (revision.Equals("a"c) And salt(3).Equals("$"c)) Then
							info.IsValidBCryptSalt = False
							info.SaltStatus = SaltInfo.ErrorStatus.InvalidRevision
						Else
							info.Revision = revision
						End If
						' Then 2 numbers that are suppose to indicate the # of rounds.
						i = 4
					End If

					' Parse
					If (salt((i + 2)).CompareTo("$"c) > 0) Then ' $ = 36 decimal.
						info.IsValidBCryptSalt = False
						info.SaltStatus = SaltInfo.ErrorStatus.NoSaltRoundsSpecified
					Else
						Dim rounds As Integer = 0
						If Not Integer.TryParse(salt.Substring(i, 2), rounds) Then
							info.IsValidBCryptSalt = False
							info.SaltStatus = SaltInfo.ErrorStatus.NoSaltRoundsSpecified
						End If
						info.Rounds = rounds
					End If

				Else
					info.IsValidBCryptSalt = False
					info.SaltStatus = SaltInfo.ErrorStatus.Empty
				End If

			Catch ex As Exception
				info.IsValidBCryptSalt = False
				info.SaltStatus = SaltInfo.ErrorStatus.Unknown
				Return info
			End Try

			Return info

		End Function

	End Class

End Namespace
