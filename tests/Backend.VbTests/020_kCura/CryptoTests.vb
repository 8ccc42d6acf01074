Imports kCura.Crypto

Namespace Part020
	Public Class CryptoTests

		' K1: a text encrypted with a key comes back with the same key.
		<Theory>
		<InlineData("plain text", "key one")>
		<InlineData("", "k")>
		Public Sub TripleDESRoundTrip(text As String, key As String)
			Dim cipher As String = TripleDESEncryptor.Encrypt(text, key)
			Assert.NotEqual(text, cipher)
			Assert.Equal(text, TripleDESEncryptor.Decrypt(cipher, key))
		End Sub

	End Class
End Namespace
