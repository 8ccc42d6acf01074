Imports kCura.Crypto.DataProtection

Namespace Crypto
	''' <summary>
	''' Protects text with a DataProtector bound to the machine store and returns the result as
	''' Base64.
	''' </summary>
	<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
	Public Class InstallationWrapper

		Public Sub New()
		End Sub

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Function Encrypt(stringToEncrypt As String) As String
			Try
				Dim store As Store = Store.MachineStore
                Dim protector As New DataProtector(store)
                Dim stringToEncryptAsBytes = System.Text.Encoding.UTF8.GetBytes(stringToEncrypt)
                Return Convert.ToBase64String(protector.Encrypt(stringToEncryptAsBytes))
            Catch ex As System.Exception
                ' Any failure, including a null input, returns the literal text ERROR instead of
                ' throwing, so callers must check for it.
                Return "ERROR"
            End Try

        End Function

    End Class


End Namespace
