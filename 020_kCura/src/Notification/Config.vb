Imports kCura.Config

Namespace Notification
    ''' <summary>
    ''' Supplies notification settings from the kCura.Notification section, which is either loaded
    ''' on first use or passed in directly as a dictionary.
    ''' </summary>
    Public Class Config
        Implements IConfig

        Private Const _SECTION_NAME As String = "kCura.Notification"

        Private _applicationName As String

        ''' <summary>
        ''' Used by the Instance singleton, whose settings then load lazily through ConfigSettings.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' A supplied dictionary takes the place of the configuration section. If it is Nothing,
        ''' ConfigSettings loads the section as usual.
        ''' </summary>
        Public Sub New(ByVal configDictionary As System.Collections.IDictionary)
            _configDictionary = configDictionary
        End Sub

        ''' <summary>
        ''' Lazy(Of T) in its default mode creates the shared instance once, on first access to
        ''' Instance, even with concurrent callers.
        ''' </summary>
        Private Shared ReadOnly _instance As New Lazy(Of Config)(Function() New Config)

        Public Shared ReadOnly Property Instance() As Config
            Get
                Return _instance.Value
            End Get
        End Property

        Private _configDictionary As System.Collections.IDictionary
        Friend Overridable ReadOnly Property ConfigSettings() As System.Collections.IDictionary
            Get
                ' The section is cached after the first successful load. A failed load leaves the
                ' field Nothing, so the next access tries again, and the exception still reaches
                ' the caller.
                If _configDictionary Is Nothing Then
                    Try
                        _configDictionary = Manager.GetConfig(_SECTION_NAME)
                    Catch ex As Exception
                        Throw
                    End Try
                End If
                Return _configDictionary
            End Get
        End Property

        Public Property ApplicationName() As String Implements IConfig.ApplicationName
            Get
                ' Stored in kCura.Config.Config rather than on this object, so setting it through
                ' any instance changes the value for every other reader of that shared property.
                Return kCura.Config.Config.ApplicationName
            End Get
            Set(ByVal value As String)
                kCura.Config.Config.ApplicationName = value
            End Set
        End Property

        Public ReadOnly Property EnvironmentName() As String Implements IConfig.EnvironmentName
            Get
                Return ConfigSettings("EnvironmentName")
            End Get
        End Property

        Public ReadOnly Property EmailFrom() As String Implements IConfig.EmailFrom
            Get
                Return ConfigSettings("EmailFrom")
            End Get
        End Property

        Public ReadOnly Property EmailTo() As String Implements IConfig.EmailTo
            Get
                Return ConfigSettings("EmailTo")
            End Get
        End Property

        Public ReadOnly Property AuthenticationEmailFrom As String Implements IConfig.AuthenticationEmailFrom
            Get
                ' Read through Manager.GetValue, with String.Empty as its last argument, instead
                ' of the dictionary indexer the other settings use.
                Return Manager.GetValue(ConfigSettings, "AuthenticationEmailFrom", String.Empty).ToString()
            End Get
        End Property

        Public ReadOnly Property SMTPServer() As String Implements IConfig.SMTPServer
            Get
                Return ConfigSettings("SMTPServer")
            End Get
        End Property

        Public ReadOnly Property SMTPPort() As Integer Implements IConfig.SMTPPort
            Get
                Dim portNumber As Integer = 25
                Integer.TryParse(ConfigSettings("SMTPPort"), portNumber)
                Return portNumber
            End Get
        End Property

        Public ReadOnly Property SMTPSSLisRequired() As Boolean Implements IConfig.SMTPSSLisRequired
            Get
                Dim sslIsRequired As Boolean = False
                ' Boolean.TryParse accepts true or false in any case. A missing or unparseable
                ' value leaves the result False.
                Boolean.TryParse(ConfigSettings("SMTPSSLisRequired"), sslIsRequired)
                Return sslIsRequired
            End Get
        End Property

        Public ReadOnly Property SMTPUserName() As String Implements IConfig.SMTPUserName
            Get
                Return ConfigSettings("SMTPUserName")
            End Get
        End Property

        Public ReadOnly Property SMTPPassword() As String Implements IConfig.SMTPPassword
            Get
                ' Read from kCura.Config.Bundle under the same section name rather than from
                ' ConfigSettings. Nothing is returned as an empty string.
                Return If(kCura.Config.Bundle.Instance.GetString(_SECTION_NAME, "SMTPPassword"), "")
            End Get
        End Property
    End Class
End Namespace
