Imports kCura.Crypto

Namespace KCuraTests
	Public Class CryptoTests

		' K1: a text encrypted with a key comes back with the same key.
		<Theory>
		<InlineData("plain text", "key one")>
		<InlineData("", "k")>
		Public Sub TripleDESRoundTrip(text As String, key As String)
			' Even the empty text must encrypt to something other than itself.
			Dim cipher As String = TripleDESEncryptor.Encrypt(text, key)
			Assert.NotEqual(text, cipher)
			Assert.Equal(text, TripleDESEncryptor.Decrypt(cipher, key))
		End Sub

		<Fact>
		Public Sub RsaRoundTripAndSignature()
			Dim key As String
			Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider(1024)
				' ToXmlString(True) includes the private parameters, so this one string serves for
				' encrypt, decrypt, sign and verify.
				key = rsa.ToXmlString(True)
			End Using
			Assert.Equal("text", RSAWrapper.Decrypt(RSAWrapper.Encrypt("text", key), key))
			Dim digest As String = RSAWrapper.Sign("text", key)
			Assert.True(RSAWrapper.Verify("text", digest, key))
			' A signature made for "text" must not verify "other".
			Assert.False(RSAWrapper.Verify("other", digest, key))
		End Sub

		<Fact>
		Public Sub BCryptHashChecksOnlyTheSamePassword()
			' A cost of 4 keeps the hashing quick in the test.
			Dim salt As String = Password.BCryptGenerateSalt(4)
			Assert.True(Password.BCryptCheckSalt(salt).IsValidBCryptSalt)
			Dim hash As String = Password.BCryptEncrypt("secret", salt)
			' Passing the hash back as salt reproduces it, while a change of case in the password
			' gives a different hash.
			Assert.Equal(hash, Password.BCryptEncrypt("secret", hash))
			Assert.NotEqual(hash, Password.BCryptEncrypt("Secret", hash))
			' A "$1$" prefix is not accepted as a bcrypt salt.
			Assert.False(Password.BCryptCheckSalt("$1$04$abc").IsValidBCryptSalt)
		End Sub

		<Fact>
		Public Sub SaltedSha1DependsOnTheSalt()
			Dim salt As Byte() = Password.GenerateSalt()
			Assert.Equal(Password.Encrypt("pw", salt), Password.Encrypt("pw", salt))
			Assert.NotEqual(Password.Encrypt("pw", salt), Password.Encrypt("pw", Password.GenerateSalt()))
			' Non-ASCII passwords that differ only in accented letters still hash differently.
			Assert.NotEqual(Password.Encrypt("pässwörd", salt), Password.Encrypt("pøsswœrd", salt))
		End Sub

	End Class
End Namespace
