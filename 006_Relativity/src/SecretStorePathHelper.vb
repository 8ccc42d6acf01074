''' <summary>
''' Provides the secret path helper.
''' </summary>
Public Class SecretStorePathHelper
	''' <summary>
	''' Represents the template of the OAuth2 client secret path.
	''' </summary>
	''' <remarks>Pass client secret id to the <see cref="String.Format(String, Object())"/> method to get the path.</remarks>
	Public Const OAUTH2_CLIENT_SECRET_PATH As String = "relativity/oauth2clientsecret/{0}"

	''' <summary>
	''' Represents the OAuth2 client secret key.
	''' </summary>
	Public Const OAUTH2_CLIENT_SECRET_KEY As String = "clientSecretData"

	''' <summary>
	''' Gets the OAuth2 client secret (for SecretStore) path based on the client secret id.
	''' </summary>
	''' <param name="clientSecretId">The client secret id.</param>
	''' <returns>The OAuth2 client secret (for SecretStore) path.</returns>
	Public Shared Function GetOAuth2ClientSecretPath(clientSecretId As String) As String
		' The id is inserted as given, without escaping, so a slash in it adds path segments.
		Return String.Format(OAUTH2_CLIENT_SECRET_PATH, clientSecretId)
	End Function

	''' <summary>
	''' Gets the OAuth2 client secret (for SecretStore) path based on the client secret id.
	''' </summary>
	''' <param name="clientSecretId">The client secret id.</param>
	''' <returns>The OAuth2 client secret (for SecretStore) path.</returns>
	Public Shared Function GetOAuth2ClientSecretPath(clientSecretId As System.Guid) As String
		' A Guid formats in its default hyphenated lowercase form, so it matches the string
		' overload only when that string has the same form.
		Return String.Format(OAUTH2_CLIENT_SECRET_PATH, clientSecretId)
	End Function
End Class
