' Supplies process-wide settings that are read once from the "kCura.Utility" configuration
' section, with a default filled in for each of six keys the section leaves out. Each typed
' property converts its entry on first use and caches the result in a shared nullable field, so
' later reads skip the dictionary. LogAllEvents is the one exception and converts on every call. A
' number that is missing, unconvertible or below one falls back to a fixed default.
' setDictionaryForNUnit swaps the shared dictionary, so it must run before the properties it
' should affect are read.
Imports kCura.Utility
Imports System.Configuration
Imports System.Collections.Specialized

Namespace Utility
Public Class Config

  ''' <summary>
  ''' Shared by all callers. It stays Nothing until ConfigSettings first loads it or
  ''' setDictionaryForNUnit replaces it.
  ''' </summary>
  Private Shared _configDictionary As IDictionary
  ''' <summary>
  ''' For each cached value, Nothing means not read yet. Once set, a value stays until
  ''' setDictionaryForNUnit clears it.
  ''' </summary>
  Private Shared _tapiBridgeExportTransferWaitingTimeInSeconds As Int32?
  Private Shared _maximumFilesForTapiBridge As Int32?
  Private Shared Property _createErrorForInvalidDate As Boolean?
  Private Shared Property _IOErrorNumberOfRetries As Int32?
  Private Shared Property _IOErrorWaitTimeInSeconds As Int32?
  Private Shared Property _ExportErrorNumberOfRetries As Int32?
  Private Shared Property _ExportErrorWaitTimeInSeconds As Int32?
  Private Shared Property _MaxNumberOfFileExportTasks As Int32?
  ''' <summary>
  ''' Guards only the first load of _configDictionary, not the per-property caches.
  ''' </summary>
  Private Shared _LoadLock As New Object

  ''' <summary>
  ''' Replaces the shared dictionary for every instance and clears the four retry and wait caches,
  ''' so their next reads convert from dictionaryIn. The other cached values keep whatever they
  ''' already hold.
  ''' </summary>
  Protected Sub setDictionaryForNUnit(ByVal dictionaryIn As Hashtable)
    _configDictionary = dictionaryIn
    _IOErrorNumberOfRetries = Nothing
    _IOErrorWaitTimeInSeconds = Nothing
    _ExportErrorNumberOfRetries = Nothing
    _ExportErrorWaitTimeInSeconds = Nothing
  End Sub

  Protected Function getDictionaryForNUnit() As IDictionary
    Return _configDictionary
  End Function

  Public Shared ReadOnly Property ConfigSettings() As IDictionary
    Get
      If _configDictionary Is Nothing Then
        ' Checks again inside the lock so that when two threads both see Nothing, the section is
        ' loaded only once.
        SyncLock _LoadLock 'to avoid race condition
          If _configDictionary Is Nothing Then
            Try
              ' When no section dictionary is returned, an empty Hashtable takes its place so the
              ' defaults below still apply.
              Dim settings As IDictionary = CType(ConfigurationManager.GetSection("kCura.Utility"), IDictionary)
              If settings Is Nothing Then
                settings = New Hashtable
              End If
              ' Defaults are stored as strings, the same form as values read from the section, and
              ' the typed properties convert them.
              If Not settings.Contains("LogAllEvents") Then
                settings.Add("LogAllEvents", "False")
              End If
              If Not settings.Contains("CreateErrorForInvalidDate") Then
                settings.Add("CreateErrorForInvalidDate", "True")
              End If
              If Not settings.Contains("IOErrorNumberOfRetries") Then
                settings.Add("IOErrorNumberOfRetries", "20")
              End If
              If Not settings.Contains("IOErrorWaitTimeInSeconds") Then
                settings.Add("IOErrorWaitTimeInSeconds", "30")
              End If
              If Not settings.Contains("ExportErrorNumberOfRetries") Then
                settings.Add("ExportErrorNumberOfRetries", "20")
              End If
              If Not settings.Contains("ExportErrorWaitTimeInSeconds") Then
                settings.Add("ExportErrorWaitTimeInSeconds", "30")
              End If
              ' Published only after every default is added, so threads passing the outer check
              ' never see a half-filled dictionary.
              _configDictionary = settings
            Catch ex As Exception
              'Config load can get wacky and execute incredibly early in life-cycle.
              'Provide a meaningful workaround rather than just blowing chunks.
              Try
                ' These fallback values are typed rather than strings. The empty Catch keeps the
                ' getter from throwing, leaving whatever had been added by that point.
                _configDictionary = New HybridDictionary()
                _configDictionary.Add("LogAllEvents", False)
                _configDictionary.Add("CreateErrorForInvalidDate", True)
                _configDictionary.Add("IOErrorNumberOfRetries", 20)
                _configDictionary.Add("IOErrorWaitTimeInSeconds", 30)
                _configDictionary.Add("ExportErrorNumberOfRetries", 20)
                _configDictionary.Add("ExportErrorWaitTimeInSeconds", 30)
              Catch
              End Try
            End Try
          End If
        End SyncLock
      End If
      Return _configDictionary
    End Get
  End Property

  Public Shared ReadOnly Property LogAllEvents() As Boolean
    Get
      Try
        ' An entry that cannot convert to Boolean gives False.
        Return CType(Config.ConfigSettings("LogAllEvents"), Boolean)
      Catch ex As Exception
        Return False
      End Try
    End Get
  End Property


  Public Shared ReadOnly Property CreateErrorForInvalidDate() As Boolean
    Get
      If (_createErrorForInvalidDate Is Nothing) Then
        Try
          ' Text such as "false" converts through VB conversion rules. Unconvertible text throws,
          ' and the catch then caches True.
          _createErrorForInvalidDate = CType(Config.ConfigSettings("CreateErrorForInvalidDate"), Boolean)
        Catch ex As Exception
          _createErrorForInvalidDate = True
        End Try
      End If
      Return _createErrorForInvalidDate.Value
    End Get
  End Property


  Public Shared ReadOnly Property IOErrorNumberOfRetries() As Integer
    Get
      If (_IOErrorNumberOfRetries Is Nothing) Then
        Try
          ' A missing key gives Nothing, which converts to 0 and takes the default. For example,
          ' "0" or "-5" both end up as 20.
          _IOErrorNumberOfRetries = CType(Config.ConfigSettings("IOErrorNumberOfRetries"), Int32)
          If _IOErrorNumberOfRetries < 1 Then
            _IOErrorNumberOfRetries = 20
          End If
        Catch ex As Exception
          _IOErrorNumberOfRetries = 20
        End Try
      End If
      Return _IOErrorNumberOfRetries.Value
    End Get
  End Property


  Public Shared ReadOnly Property IOErrorWaitTimeInSeconds() As Integer
    Get
      If (_IOErrorWaitTimeInSeconds Is Nothing) Then
        Try
          ' Same rule as the retries: a missing, unconvertible or zero value becomes 30 seconds.
          _IOErrorWaitTimeInSeconds = CType(Config.ConfigSettings("IOErrorWaitTimeInSeconds"), Int32)
          If _IOErrorWaitTimeInSeconds < 1 Then
            _IOErrorWaitTimeInSeconds = 30
          End If
        Catch ex As Exception
          _IOErrorWaitTimeInSeconds = 30
        End Try
      End If
      Return _IOErrorWaitTimeInSeconds.Value
    End Get
  End Property


  Public Shared ReadOnly Property ExportErrorNumberOfRetries() As Integer
    Get
      If (_ExportErrorNumberOfRetries Is Nothing) Then
        Try
          ' Same shape as IOErrorNumberOfRetries, but it is kept separate so export retries can be
          ' tuned on their own.
          _ExportErrorNumberOfRetries = CType(Config.ConfigSettings("ExportErrorNumberOfRetries"), Int32)
          If _ExportErrorNumberOfRetries < 1 Then
            _ExportErrorNumberOfRetries = 20
          End If
        Catch ex As Exception
          _ExportErrorNumberOfRetries = 20
        End Try
      End If
      Return _ExportErrorNumberOfRetries.Value
    End Get
  End Property


  Public Shared ReadOnly Property ExportErrorWaitTimeInSeconds() As Integer
    Get
      If (_ExportErrorWaitTimeInSeconds Is Nothing) Then
        Try
          _ExportErrorWaitTimeInSeconds = CType(Config.ConfigSettings("ExportErrorWaitTimeInSeconds"), Int32)
          If _ExportErrorWaitTimeInSeconds < 1 Then
            _ExportErrorWaitTimeInSeconds = 30
          End If
        Catch ex As Exception
          _ExportErrorWaitTimeInSeconds = 30
        End Try
      End If
      Return _ExportErrorWaitTimeInSeconds.Value
    End Get
  End Property

  Public Shared ReadOnly Property MaxNumberOfFileExportTasks() As Integer
    Get
      If (_MaxNumberOfFileExportTasks Is Nothing) Then
        Try
          ' ConfigSettings adds no default for this key. When the section omits it, the lookup
          ' gives Nothing, which converts to 0 and is replaced by 2.
          _MaxNumberOfFileExportTasks = CType(Config.ConfigSettings("MaxNumberOfFileExportTasks"), Int32)
          If _MaxNumberOfFileExportTasks.Value < 1 Then
            _MaxNumberOfFileExportTasks = 2
          End If
        Catch ex As Exception
          _MaxNumberOfFileExportTasks = 2
        End Try
      End If
      Return _MaxNumberOfFileExportTasks.Value
    End Get
  End Property

  Public Shared ReadOnly Property TapiBridgeExportTransferWaitingTimeInSeconds() As Integer
    Get
      If (_tapiBridgeExportTransferWaitingTimeInSeconds Is Nothing) Then
        Try
          ' This key has no ConfigSettings default either, so an absent entry converts to 0 and
          ' becomes 600.
          _tapiBridgeExportTransferWaitingTimeInSeconds = CType(Config.ConfigSettings("TapiBridgeExportTransferWaitingTimeInSeconds"), Int32)
          If _tapiBridgeExportTransferWaitingTimeInSeconds < 1 Then
            _tapiBridgeExportTransferWaitingTimeInSeconds = 600
          End If
        Catch
          _tapiBridgeExportTransferWaitingTimeInSeconds = 600
        End Try
      End If
      Return _tapiBridgeExportTransferWaitingTimeInSeconds.Value
    End Get
  End Property

  Public Shared ReadOnly Property MaximumFilesForTapiBridge() As Integer
    Get
      If (_maximumFilesForTapiBridge Is Nothing) Then
        Try
          ' An absent or non-positive entry becomes 10000, following the same path as the other
          ' numbers.
          _maximumFilesForTapiBridge = CType(Config.ConfigSettings("MaximumFilesForTapiBridge"), Int32)
          If _maximumFilesForTapiBridge < 1 Then
            _maximumFilesForTapiBridge = 10000
          End If
        Catch
          _maximumFilesForTapiBridge = 10000
        End Try
      End If
      Return _maximumFilesForTapiBridge.Value
    End Get
  End Property

End Class
End Namespace
