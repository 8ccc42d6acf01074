Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace Crypto.DataProtection
	<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
	Public Class DataProtector

#Region " Members "
		'access constants
		Private Const CRYPTOPROTECT_UI_FORBIDDEN As Integer = &H1
		Private Const CRYPTPROTECT_LOCAL_MACHINE As Integer = &H4

		Private _store As Store
#End Region

#Region " Constructors "

		''' <summary>
		''' Creates a new instance of the DataProtector class
		''' </summary>
		''' <param name="store">Specifies the user or
		''' machine key store to use for operations
		''' </param>
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Sub New(ByVal store As Store)
			_store = store
		End Sub
#End Region

#Region " Encryption Methods "
		''' <summary>
		''' Encrypts the specified data
		''' </summary>
		''' <param name="plainText">The data to be encrypted.</param>
		''' <returns>A new instance of System.Byte[] containing the encrypted
		''' data.</returns>
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Function Encrypt(ByVal plainText As Byte()) As Byte()
			Dim entropyText(0) As Byte
			Return Encrypt(plainText, entropyText)
		End Function

		''' <summary>
		''' Encrypts the specified data
		''' </summary>
		''' <param name="plainText">The data to be encrypted.</param>
		''' <param name="entropyText">The additional entropy data</param>
		''' <returns>A new instance of System.Byte[] containing the encrypted
		''' data.</returns>
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Function Encrypt(ByVal plainText As Byte(), ByVal entropyText As Byte()) As Byte()
			'encrypted data
			Dim cipherText As Byte()

			Dim plainTextBlob As New DATA_BLOB()
			Dim cipherTextBlob As New DATA_BLOB()
			Dim entropyBlob As New DATA_BLOB()

			'init the prompt structure
			Dim prompt As New CRYPTPROTECT_PROMPTSTRUCT()
			InitProptstruct(prompt)

			Try
				'populate plaintext data blob
				Try
					Dim iPlainTextLen As Integer = plainText.Length
					'allocate memory
					plainTextBlob.pbData = Marshal.AllocHGlobal(iPlainTextLen)
					If plainTextBlob.pbData.Equals(IntPtr.Zero) Then
						Throw New OutOfMemoryException("Unable to allocate memory for buffer.")
					End If
					plainTextBlob.cbData = iPlainTextLen
					'copy data from managed to unmanaged memory
					Marshal.Copy(plainText, 0, plainTextBlob.pbData, iPlainTextLen)
				Catch ex As Exception
					Throw New Exception("Exception marshalling data.", ex)
				End Try

				'define which key store to use
				Dim iFlags As Integer
				If _store = Store.MachineStore Then
					iFlags = CRYPTPROTECT_LOCAL_MACHINE Or CRYPTOPROTECT_UI_FORBIDDEN

					Try
						'populate the entropy
						Dim iEntropyLen As Integer = entropyText.Length
						entropyBlob.pbData = Marshal.AllocHGlobal(iEntropyLen)
						If entropyBlob.pbData.Equals(IntPtr.Zero) Then
							Throw New OutOfMemoryException("Unable to allocate entropy data buffer.")
						End If
						'copy data from managed to unmanaged memory
						Marshal.Copy(entropyText, 0, entropyBlob.pbData, iEntropyLen)
						entropyBlob.cbData = iEntropyLen
					Catch ex As Exception
						Throw New Exception("Exception marshalling data.", ex)
					End Try
				Else
					'user store
					iFlags = CRYPTOPROTECT_UI_FORBIDDEN
				End If

				'Call CryptProtectData to encrypt the plain text data.
				Dim desc As String = Nothing
				If Not CryptProtectData(plainTextBlob, desc, entropyBlob, IntPtr.Zero, prompt, iFlags, cipherTextBlob) Then
					Dim ex As New Win32Exception(Marshal.GetLastWin32Error())
					Dim errmsg As String = "Encryption failed. " & ex.Message
					Throw New DataProtectionException(errmsg, ex)
				End If

				'copy the data from unmanaged memory to a managed array
				cipherText = New Byte(cipherTextBlob.cbData - 1) {}
				Marshal.Copy(cipherTextBlob.pbData, cipherText, 0, cipherTextBlob.cbData)
			Catch ex As Exception
				Throw New Exception("Exception encrypting.", ex)
			Finally
				'free the allocated memory
				If Not cipherTextBlob.pbData.Equals(IntPtr.Zero) Then
					Marshal.FreeHGlobal(cipherTextBlob.pbData)
				End If
				If Not entropyBlob.pbData.Equals(IntPtr.Zero) Then
					Marshal.FreeHGlobal(entropyBlob.pbData)
				End If
				If Not plainTextBlob.pbData.Equals(IntPtr.Zero) Then
					Marshal.FreeHGlobal(plainTextBlob.pbData)
				End If
			End Try
			Return cipherText
		End Function
#End Region

#Region " Decryption Methods "
		''' <summary>
		''' Decrypts the specified data
		''' </summary>
		''' <param name="cipherText">The data to be decrypted.</param>
		''' <returns>A new instance of System.Byte[] containing the decrypted
		''' data.</returns>
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Function Decrypt(ByVal cipherText As Byte()) As Byte()
			Dim entropyText(0) As Byte
			Return Decrypt(cipherText, entropyText)
		End Function

		''' <summary>
		''' Decrypts the specified data
		''' </summary>
		''' <param name="cipherText">The data to be decrypted.</param>
		''' <param name="entropyText">The additional entropy data</param>
		''' <returns>A new instance of System.Byte[] containing the decrypted
		''' data.</returns>
		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Function Decrypt(ByVal cipherText As Byte(), ByVal entropyText As Byte()) As Byte()
			'decrypted data
			Dim plainText As Byte()

			'init
			Dim plainTextBlob As New DATA_BLOB()
			Dim cipherTextBlob As New DATA_BLOB()
			Dim entropyBlob As New DATA_BLOB()

			Dim prompt As New CRYPTPROTECT_PROMPTSTRUCT()
			InitProptstruct(prompt)

			Try
				'place the encrypted data into a CIPHERTEXT data blob
				Try
					'copy the encrypted data into a blob.
					Dim cipherTextSize As Integer = cipherText.Length
					'allocate memory
					cipherTextBlob.pbData = Marshal.AllocHGlobal(cipherTextSize)
					If cipherTextBlob.pbData.Equals(IntPtr.Zero) Then
						Throw New Exception("Unable to allocate cipherText buffer.")
					End If
					cipherTextBlob.cbData = cipherTextSize
					Marshal.Copy(cipherText, 0, cipherTextBlob.pbData, cipherTextBlob.cbData)
				Catch ex As Exception
					Throw New Exception("Exception marshalling data.", ex)
				End Try

				'define which key store to use
				Dim iFlags As Integer
				If _store = Store.MachineStore Then
					iFlags = CRYPTPROTECT_LOCAL_MACHINE Or CRYPTOPROTECT_UI_FORBIDDEN
					Try
						'populate the entropy
						Dim iEntropyLen As Integer = entropyText.Length
						entropyBlob.pbData = Marshal.AllocHGlobal(iEntropyLen)
						If entropyBlob.pbData.Equals(IntPtr.Zero) Then
							Throw New OutOfMemoryException("Unable to allocate entropy buffer.")
						End If
						'Set the size
						entropyBlob.cbData = iEntropyLen
						'copy data from managed to unamanaged heap
						Marshal.Copy(entropyText, 0, entropyBlob.pbData, iEntropyLen)
					Catch ex As Exception
						Throw New Exception("Exception entropy marshalling data.", ex)
					End Try
				Else
					iFlags = CRYPTOPROTECT_UI_FORBIDDEN
				End If

				'Call CryptUnProtectData to decrypt the cipher text
				Dim desc As String = Nothing
				If Not CryptUnprotectData(cipherTextBlob, desc, entropyBlob, IntPtr.Zero, prompt, iFlags, plainTextBlob) Then
					Dim ex As New Win32Exception(Marshal.GetLastWin32Error())
					Dim errmsg As String = "Decryption failed. " & ex.Message
					Throw New DataProtectionException(errmsg, ex)
				End If
				'return the decrypted data
				plainText = New Byte(plainTextBlob.cbData - 1) {}
				Marshal.Copy(plainTextBlob.pbData, plainText, 0, plainTextBlob.cbData)

			Catch ex As Exception
				Throw New Exception("Exception decrypting.", ex)
			Finally
				'free the allocated memory
				If Not cipherTextBlob.pbData.Equals(IntPtr.Zero) Then
					Marshal.FreeHGlobal(cipherTextBlob.pbData)
				End If
				If Not entropyBlob.pbData.Equals(IntPtr.Zero) Then
					Marshal.FreeHGlobal(entropyBlob.pbData)
				End If
				If Not plainTextBlob.pbData.Equals(IntPtr.Zero) Then
					Marshal.FreeHGlobal(plainTextBlob.pbData)
				End If
			End Try
			Return plainText
		End Function
#End Region

#Region " Win32 BLOB structure "
		Friend Structure DATA_BLOB
			Public cbData As Integer
			Public pbData As IntPtr
		End Structure
#End Region

#Region " Win32 Prompt structure "
		Friend Structure CRYPTPROTECT_PROMPTSTRUCT
			Public cbSize As Integer
			Public dwPromptFlags As Integer
			Public hwndApp As IntPtr
			Public szPrompt As String
		End Structure
#End Region

#Region " Cryptography API imports "
		<DllImport("Crypt32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
		Private Shared Function CryptProtectData(ByRef pDataIn As DATA_BLOB, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szDataDescr As String, ByRef pOptionalEntropy As DATA_BLOB, ByVal pvReserved As IntPtr, ByRef pPromptStruct As CRYPTPROTECT_PROMPTSTRUCT, ByVal dwFlags As Integer, ByRef pDataOut As DATA_BLOB) As Boolean
		End Function

		<DllImport("Crypt32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
		Private Shared Function CryptUnprotectData(ByRef pDataIn As DATA_BLOB, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szDataDescr As String, ByRef pOptionalEntropy As DATA_BLOB, ByVal pvReserved As IntPtr, ByRef pPromptStruct As CRYPTPROTECT_PROMPTSTRUCT, ByVal dwFlags As Integer, ByRef pDataOut As DATA_BLOB) As Boolean
		End Function
#End Region

#Region " Helper Classes "

		Private Sub InitProptstruct(ByRef ps As CRYPTPROTECT_PROMPTSTRUCT)
			ps.cbSize = Marshal.SizeOf(GetType(CRYPTPROTECT_PROMPTSTRUCT))
			ps.dwPromptFlags = 0
			ps.hwndApp = IntPtr.Zero
			ps.szPrompt = String.Empty
		End Sub
#End Region
	End Class

	<Serializable()>
	<Obsolete()>
	Public Class DataProtectionException
		Inherits Exception

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Sub New()
		End Sub

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub

		<Obsolete("Contact Security (security@vendor.example) to discuss alternatives.")>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			MyBase.New(message, innerException)
		End Sub

	End Class
End Namespace
