Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Management
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Namespace Utility.CertificateGenerator

	''' <summary>
	''' Provides method to find private key associated
	''' with Certificate managed by RSProvider or DSSProvider.
	''' </summary>
	Public NotInheritable Class PrivateKeyFinder
		''' <summary>
		''' These values are passed straight to CryptGetProvParam, so they must keep their native
		''' numbers. Only PP_UNIQUE_CONTAINER is used here.
		''' </summary>
		Friend Enum CryptGetProvParamType
			PP_ENUMALGS = 1
			PP_ENUMCONTAINERS = 2
			PP_IMPTYPE = 3
			PP_NAME = 4
			PP_VERSION = 5
			PP_CONTAINER = 6
			PP_CHANGE_PASSWORD = 7
			PP_KEYSET_SEC_DESCR = 8 'get/set security descriptor of keyset
			PP_CERTCHAIN = 9 'for retrieving certificates from tokens
			PP_KEY_TYPE_SUBTYPE = 10
			PP_PROVTYPE = 16
			PP_KEYSTORAGE = 17
			PP_APPLI_CERT = 18
			PP_SYM_KEYSIZE = 19
			PP_SESSION_KEYSIZE = 20
			PP_UI_PROMPT = 21
			PP_ENUMALGS_EX = 22
			PP_ENUMMANDROOTS = 25
			PP_ENUMELECTROOTS = 26
			PP_KEYSET_TYPE = 27
			PP_ADMIN_PIN = 31
			PP_KEYEXCHANGE_PIN = 32
			PP_SIGNATURE_PIN = 33
			PP_SIG_KEYSIZE_INC = 34
			PP_KEYX_KEYSIZE_INC = 35
			PP_UNIQUE_CONTAINER = 36
			PP_SGC_INFO = 37
			PP_USE_HARDWARE_RNG = 38
			PP_KEYSPEC = 39
			PP_ENUMEX_SIGNING_PROT = 40
			PP_CRYPT_COUNT_KEY_USE = 41
		End Enum
		<DllImport("crypt32", EntryPoint:="CryptAcquireCertificatePrivateKey", SetLastError:=True, CharSet:=CharSet.Unicode)>
		Friend Shared Function CryptAcquireCertificatePrivateKey(ByVal pCert As IntPtr, ByVal dwFlags As UInt32, ByVal pvReserved As IntPtr, ByRef phCryptProv As IntPtr, ByRef pdwKeySpec As Integer, ByRef pfCallerFreeProv As Boolean) As Boolean
		End Function

		<DllImport("advapi32", EntryPoint:="CryptGetProvParam", SetLastError:=True, CharSet:=CharSet.Unicode)>
		Friend Shared Function CryptGetProvParam(ByVal hCryptProv As IntPtr, ByVal dwParam As CryptGetProvParamType, ByVal pvData As IntPtr, ByRef pcbData As Integer, ByVal dwFlags As UInt32) As Boolean
		End Function

		<DllImport("advapi32", EntryPoint:="CryptReleaseContext", SetLastError:=True)>
		Friend Shared Function CryptReleaseContext(ByVal hProv As IntPtr, ByVal dwFlags As UInt32) As Boolean
		End Function

		Public Shared Function FindFullPrivateKeyFileName(certificateSubjectName As String) As String
			Dim result As String = Nothing
			' Any failure in lookup, key access or directory search is swallowed, so callers must
			' treat Nothing as "not found".
			Try
				Dim keyFileName As String = GetKeyFileName(FindCertificate(CObj(certificateSubjectName)))
				Dim keyFilePath As String = GetKeyFileDirectory(keyFileName)
				result = String.Format("{0}\{1}", keyFilePath, keyFileName)
			Catch ex As Exception
			End Try

			Return result
		End Function
		''' <summary>
		''' Finds the first certificate in collection, matching the findValue.
		''' </summary>
		''' <returns>
		''' First certificate in collection, matching the findValue.
		''' NULL if none found.
		''' </returns>
		''' <exception cref="InvalidOperationException">
		''' Throws if more than one match found.
		''' </exception>
		Private Shared Function FindCertificate(findValue As Object) As IX509Certificate2
			' FindBySubjectName matches on substrings. A name that is part of another
			' certificate's subject can give two matches and fail.
			Return FindCertificate(StoreName.My, StoreLocation.LocalMachine, findValue, X509FindType.FindBySubjectName)
		End Function
		''' <summary>
		''' Finds private key directory.
		''' </summary>
		''' <param name="keyFileName">
		''' Name of private key file.  Must be unique.
		''' </param>
		''' <returns>
		''' Full path to directory containing designated private key.
		''' </returns>
		''' <exception cref="InvalidOperationException">
		''' Private key file not found in one of the following locations:
		''' %ALLUSERPROFILE%\Application Data\Microsoft\Crypto\RSA\MachineKeys
		''' %APPDATA%\Microsowft\Crypto\RSA\&lt;userSISId&gt;
		''' </exception>
		''' <remarks>
		''' The directory is searched for first.  If that fails, subdirectories of %APPDATA%\Microsowft\Crypto\RSA\* are searched.
		''' </remarks>
		Private Shared Function GetKeyFileDirectory(keyFileName As String) As String
			Dim allUsersAppDataRoot As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

			Dim privateKeyDirectory As String = String.Format("{0}\Microsoft\Crypto\RSA\MachineKeys", allUsersAppDataRoot)
			Dim allFilesInDirectory As String() = System.IO.Directory.GetFiles(privateKeyDirectory)
			' SingleOrDefault throws if two files share the suffix, and
			' FindFullPrivateKeyFileName then returns Nothing.
			Dim desiredFile As String = allFilesInDirectory.SingleOrDefault(Function(file As String) file.EndsWith(keyFileName))
			If (Not String.IsNullOrWhiteSpace(desiredFile)) Then
				Return privateKeyDirectory
			End If

			' This is the profile of the account running the code, not of the certificate's owner.
			Dim userAppDataRoot As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

			' GetDirectories throws if this per-user folder does not exist.
			Dim allUserDirectories As String() = System.IO.Directory.GetDirectories(String.Format("{0}\Microsoft\Crypto\RSA\", userAppDataRoot))
			If (allUserDirectories.Length > 0) Then
				For Each userDirectory As String In allUserDirectories
					allFilesInDirectory = System.IO.Directory.GetFiles(userDirectory)
					desiredFile = allFilesInDirectory.SingleOrDefault(Function(file As String) file.EndsWith(keyFileName))
					If (Not String.IsNullOrWhiteSpace(desiredFile)) Then
						Return userDirectory
					End If
				Next
			End If

			Throw New InvalidOperationException("Unable to locate private key file directory.")
		End Function

		''' <summary>
		''' Resolves the file name of the private key.
		''' </summary>
		''' <param name="cert">Certificate to locate the private key file name for.</param>
		''' <returns>
		''' Private key file name (case sensitive) for Certificate.
		''' </returns>
		''' <exception cref="InvalidOperationException">Throws if the certificate's private key is not available.</exception>
		Private Shared Function GetKeyFileName(cert As IX509Certificate2) As String

			'#------------------
			'#try to read the key file name for the certificate:

			Dim cryptProv As IntPtr = intptr.Zero
			Dim afCallerFreeProv As Boolean = False
			Dim dwAcquireFlags As UInt32 = 0
			Dim dwKeySpec As Integer = 0
			Dim pszPrivKeyFileName As String = Nothing
			Dim bytes As Byte() = Nothing
			If (CryptAcquireCertificatePrivateKey(cert.Handle, dwAcquireFlags, intptr.Zero, cryptProv, dwKeySpec, afCallerFreeProv)) Then
				Dim data As IntPtr = IntPtr.Zero
				Dim cbData As Integer = 0
				Try
					' With a null buffer, this first call only writes the required size into
					' cbData. The second call fills the buffer.
					If (CryptGetProvParam(cryptProv, CryptGetProvParamType.PP_UNIQUE_CONTAINER, IntPtr.Zero, cbData, 0)) Then
						data = Marshal.AllocHGlobal(cbData)
						If (CryptGetProvParam(cryptProv, CryptGetProvParamType.PP_UNIQUE_CONTAINER, data, cbData, 0)) Then
							'copy found bytes into an array
							bytes = New Byte(cbData - 1) {}
							' cbData counts the name's terminating NUL, which the string leaves out.
							Marshal.Copy(data, bytes, 0, cbData)
							'create a string with them (not unicode since text file contains just ASCII)
							pszPrivKeyFileName = Encoding.ASCII.GetString(bytes, 0, bytes.Length - 1)
						End If
					End If
				Finally
					' The provider handle is released only when the API reports that the caller
					' owns it.
					If (afCallerFreeProv) Then
						CryptReleaseContext(cryptProv, 0)
					End If
					' The buffer is freed even when the second CryptGetProvParam call fails.
					If (data <> IntPtr.Zero) Then
						Marshal.FreeHGlobal(data)
					End If
				End Try
			End If

			' This also covers the case where the private key could not be acquired at all.
			If (pszPrivKeyFileName Is Nothing) Then
				Throw New InvalidOperationException("Unable to obtain private key file name")
			End If
			Return pszPrivKeyFileName
		End Function

		''' <summary>
		''' Finds the first matching X509Certificate2.
		''' </summary>
		''' <param name="storeName">StoreName value perhpas in the form 'X509Store::StoreName'.</param>
		''' <param name="storeLoc">StoreLocation value perhaps in the form of StoreLocation.LocalMachine or StoreLocation.CurrentUser.</param>
		''' <param name="findValue">Value related to specified X509FindType.</param>
		''' <param name="findType">X509FindType indicating type of search.</param>
		''' <returns>First X509Certificate2 matching findValue</returns>
		''' <exception cref="InvalidOperationException">findValue is not found, or more than one match is found.</exception>
		''' <remarks>Forces read-only store access.</remarks>
		Private Shared Function FindCertificate(storeName As System.Security.Cryptography.X509Certificates.StoreName, storeLoc As System.Security.Cryptography.X509Certificates.StoreLocation, findValue As Object, findType As System.Security.Cryptography.X509Certificates.X509FindType) As IX509Certificate2
			Dim result As IX509Certificate2 = Nothing

			Dim store As IX509Store = New X509StoreProxy(storeName, storeLoc)
			store.Open(OpenFlags.ReadOnly)
			Try
				' With validOnly set to True, only certificates that pass chain validation are
				' counted.
				Dim matchingCerts As IX509Certificate2Collection = store.Certificates.Find(findType, findValue, True)

				' Exactly one match is required. Zero or several both throw, so the Item(0) below
				' always exists.
				If (matchingCerts.Count = 0) Then
					Throw New InvalidOperationException(String.Format("No certificates with key '{0}' found in the store.", findValue.ToString()))
				End If

				If (matchingCerts.Count > 1) Then
					Throw New InvalidOperationException(String.Format("More than one certificate with key '{0}' found in the store.", findValue.ToString()))
				End If

				result = matchingCerts.Item(0)
			Finally
				' The store is closed even when a match check throws.
				store.Close()
			End Try

			Return result
		End Function
	End Class

	Public Class X509Certificate2CollectionProxy
		Implements IX509Certificate2Collection

		Private ReadOnly _certListGeneric As List(Of IX509Certificate2) = Nothing 'list of Certificate2 objects appropriate for external communication'
		Private ReadOnly _originalInstance As X509Certificate2Collection = Nothing 'original instance used by default

		Public Sub New(originalCollection As X509Certificate2Collection)
			_originalInstance = originalCollection
			_certListGeneric = New List(Of IX509Certificate2)()
		End Sub

		Public Function Contains(certHash As Byte()) As Boolean Implements IX509Certificate2Collection.Contains

			Dim certExists As Boolean = False

			Dim e As X509Certificate2Enumerator = _originalInstance.GetEnumerator()
			Do While (e.MoveNext())
				Dim crtHash As Byte() = e.Current.GetCertHash()
				' A null certHash makes SequenceEqual throw instead of returning False.
				If (Enumerable.SequenceEqual(certHash, crtHash)) Then
					certExists = True
					Exit Do
				End If
			Loop


			Return certExists
		End Function

		Public Function Find(findType As System.Security.Cryptography.X509Certificates.X509FindType, findValue As Object, validOnly As Boolean) As IX509Certificate2Collection Implements IX509Certificate2Collection.Find
			Dim x509col As X509Certificate2Collection = _originalInstance.Find(findType, findValue, validOnly)
			' The filtered result is wrapped in a new proxy, and this collection is left
			' unchanged.
			Dim result As IX509Certificate2Collection = New X509Certificate2CollectionProxy(x509col)
			Return result
		End Function
		Public Function GetList() As List(Of IX509Certificate2) Implements IX509Certificate2Collection.GetList
			SyncInternalCollections()

			' The same list instance is returned each time and is cleared on the next call, so
			' callers should copy it if they keep it.
			Return _certListGeneric

		End Function
		''' <summary>
		''' The list is rebuilt from the wrapped collection on every call, so it always mirrors it.
		''' </summary>
		Protected Sub SyncInternalCollections()
			_certListGeneric.Clear()
			Dim origEnum As X509Certificate2Enumerator = Me._originalInstance.GetEnumerator()

			While (origEnum.MoveNext())
				Dim currentCert As X509Certificate2 = origEnum.Current
				Dim gen As IX509Certificate2 = New X509Certificate2Proxy(currentCert)
				_certListGeneric.Add(gen)
			End While
		End Sub
		Public ReadOnly Property Count As Integer Implements IX509Certificate2Collection.Count
			Get
				' The count comes from the wrapped collection, not from the generic list, which
				' may be stale or empty.
				Return _originalInstance.Count
			End Get
		End Property
		Public ReadOnly Property Item(index As Integer) As IX509Certificate2 Implements IX509Certificate2Collection.Item
			Get
				Dim x509 As X509Certificate2 = _originalInstance(index)
				' Each access creates a new proxy, so two reads of the same index are not the same
				' reference.
				Return New X509Certificate2Proxy(x509)
			End Get
		End Property
	End Class
End Namespace
