''' <summary>
''' Ties a field's artifact ID, namespace and name to a destination column name. All four values are
''' set only by the constructor and exposed through read-only properties. The constructor takes the
''' namespace before the name, so swapping those two arguments at a call site would silently
''' mislabel the field.
''' </summary>
Public Class DataGridFieldInfo
    Private _FieldArtifactId As Integer
    Private _FieldName As String
    Private _FieldNamespace As String
    Private _DestinationColumnName As String
    Public Sub New(ByVal fieldArtifactID As Integer, ByVal fieldNamespace As String, ByVal fieldName As String, ByVal destinationColumnName As String)
        _FieldArtifactId = fieldArtifactID
        _DestinationColumnName = destinationColumnName
        _FieldNamespace = fieldNamespace
        _FieldName = fieldName
    End Sub

    Public ReadOnly Property FieldArtifactId As Integer
        Get
            Return _FieldArtifactId
        End Get
    End Property

    Public ReadOnly Property FieldName As String
        Get
            Return _FieldName
        End Get
    End Property

    Public ReadOnly Property FieldNamespace As String
        Get
            Return _FieldNamespace
        End Get
    End Property

    Public ReadOnly Property DestinationColumnName As String
        Get
            Return _DestinationColumnName
        End Get
    End Property


End Class
