' Resolves the SQL connection string for the row data gateway. It uses the string passed to the
' constructor if there is one. Otherwise, on the first build, it reads configuration: first the
' kCura.Config settings, then the "kCura.Data.RowDataGateway" application config section, checking
' each for a plain value before an encrypted one. Encrypted values are Base64-decoded and
' decrypted through the machine data-protection store. A shared Instance is created on demand, and
' replacing it clears the cached connection info in SqlConnectionInfoFactory. Also declares the
' exception type for an invalid connection string.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Configuration
Imports kCura.Crypto.DataProtection

Namespace Data.RowDataGateway
	Public Class ConnectionString
        Implements IConnectionString

		Private Const _CONNECTION_STRING_KEY As String = "connectionString"
		Private Const _ENCRYPTED_CONNECTION_STRING_KEY As String = "encryptedConnectionString"

        ''' <summary>
        ''' Shared default instance. It stays Nothing until the first Get of Instance creates a
        ''' parameterless ConnectionString.
        ''' </summary>
        Private Shared _instance As IConnectionString
        ''' <summary>
        ''' Per instance, so each instance keeps the connection string it was constructed with.
        ''' </summary>
        Private _connectionString As String

		Public Shared Property Instance() As IConnectionString
			Get
				If _instance Is Nothing Then _instance = New ConnectionString()
				Return _instance
			End Get
			Set
				_instance = value
				' Cached SqlConnectionInfo entries were built from the previous string, so the
				' cache is cleared when the instance is swapped.
				SqlConnectionInfoFactory.Instance.OnConnectionStringUpdated()
			End Set
        End Property

        Public Sub New()
            ' An empty string makes BuildConnectionString fall back to configuration on its first
            ' call.
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal connectionString As String)
            _connectionString = connectionString
        End Sub

		Public Function BuildConnectionString() As String Implements IConnectionString.BuildConnectionString

            ' Configuration is read only while the field is empty; once a value resolves it stays
            ' in the field, so later configuration changes are not seen by this instance. If none
            ' of the four lookups finds a value, the field keeps its empty value.
            If String.IsNullOrEmpty(_connectionString) Then

                Dim configSettings = kCura.Config.Config.ConfigSettings
                Dim storedSettings As IDictionary = CType(ConfigurationManager.GetSection("kCura.Data.RowDataGateway"), IDictionary)
                If (String.IsNullOrEmpty(_connectionString)) Then
                    ' Precedence, checked in order: plain config setting, encrypted config
                    ' setting, plain section value, encrypted section value. If both a plain and
                    ' an encrypted key exist in one source, the plain one wins.
                    If (GetFromConfig(configSettings, _CONNECTION_STRING_KEY) IsNot Nothing) Then
                        _connectionString = GetFromConfig(configSettings, _CONNECTION_STRING_KEY)
                    ElseIf (GetFromConfig(configSettings, _ENCRYPTED_CONNECTION_STRING_KEY) IsNot Nothing) Then
                        _connectionString = DecryptEncryptedConnectionString(GetFromConfig(configSettings, _ENCRYPTED_CONNECTION_STRING_KEY))
                    ElseIf (GetFromConfig(storedSettings, _CONNECTION_STRING_KEY) IsNot Nothing) Then
                        _connectionString = GetFromConfig(storedSettings, _CONNECTION_STRING_KEY)
                    ElseIf (GetFromConfig(storedSettings, _ENCRYPTED_CONNECTION_STRING_KEY) IsNot Nothing) Then
                        _connectionString = DecryptEncryptedConnectionString(GetFromConfig(storedSettings, _ENCRYPTED_CONNECTION_STRING_KEY))
                    End If
                End If
            End If

            ' Runs on every call, including when the string came from the constructor, and the
            ' result is written back to the field.
            _connectionString = kCura.Config.Config.EnsureAppNameInConnectionString(_connectionString)
            Return _connectionString
        End Function

#Region "Encryption"

        ''' <summary>
        ''' Returns Nothing both when the dictionary itself is missing (for example, no such config
        ''' section) and when the key is absent, so callers treat the two cases alike.
        ''' </summary>
        Private Function GetFromConfig(ByVal configSettings As IDictionary, ByVal key As String) As String
            If configSettings Is Nothing OrElse configSettings(key) Is Nothing Then Return Nothing
            Return CType(configSettings(key), String)
        End Function

        Private Function DecryptEncryptedConnectionString(ByVal encryptedConnectionString As String) As String
            Dim myEncryptedByteArr As Byte()

            ' Convert.FromBase64String throws a FormatException if the stored value is not valid
            ' Base64.
            myEncryptedByteArr = Convert.FromBase64String(encryptedConnectionString)

            Dim KEProtection As DataProtector = New DataProtector(kCura.Crypto.DataProtection.Store.MachineStore)

            ' Decryption uses the machine store, and the decrypted bytes are read back as UTF-8
            ' text.
            Dim myDecryptedByteArr As Byte() = KEProtection.Decrypt(myEncryptedByteArr)

            ' return As String
            Return System.Text.Encoding.UTF8.GetString(myDecryptedByteArr)
        End Function

#End Region
    End Class

	''' <summary>
	''' The protected serialization constructor pairs with the Serializable attribute so the
	''' exception can be serialized and rebuilt.
	''' </summary>
	<Serializable()>
	Public Class ConnectionStringInvalidException
		Inherits ApplicationException

		Public Sub New()
		End Sub

		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As Exception)
			MyBase.New(message, innerException)
		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub
	End Class
End Namespace
