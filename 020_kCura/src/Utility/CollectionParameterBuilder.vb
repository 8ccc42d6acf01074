Imports System.Data.SqlClient
Imports kCura.Utility.Extensions

Namespace Utility

    ''' <summary>
    '''     Provides abstraction for creating SqlParameters from a collection. Useful in conjunction with WHERE X IN (...) SQL
    '''     queries.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    Public Class CollectionParameterBuilder(Of T)
        Private _items As IEnumerable(Of T)
        Private _dbType As SqlDbType

        Private _params As List(Of SqlParameter)

        Private _csvString As String

        Public ReadOnly Property Params As List(Of SqlParameter)
            Get
                Return _params
            End Get
        End Property

        '''<summary>A comma-separated list of SQL parameter names to be used in a query, that matches the order of parameter creation</summary>
        Public Property CsvString As String
            Get
                Return _csvString
            End Get
            Set(ByVal value As String)
                ' Setting CsvString does not change Params.
                _csvString = value
            End Set
        End Property

        ''' <summary>
        ''' items must not be Nothing. The parameters are built right away, so later changes to the
        ''' source sequence are not reflected.
        ''' </summary>
        Public Sub New(items As IEnumerable(Of T), dbType As SqlDbType)
            _items = items
            _dbType = dbType

            CreateParameters()
        End Sub

        Private Sub CreateParameters()
            Dim itemNumber As Integer = 0

            ' Count and Select each enumerate the sequence, so it is enumerated twice.
            If _items.Count > 0 Then
                ' ToList runs the selector once per item, in order, so the captured counter names
                ' them @item0, @item1, @item2 for three items. The names follow enumeration order.
                _params = _items.Select(Function(item) As SqlParameter
                                            Dim paramName As String = "@item" & itemNumber.ToString
                                            Dim p As New SqlParameter(paramName, _dbType)
                                            p.Value = item
                                            itemNumber += 1
                                            Return p
                                        End Function).ToList()
            Else
                _params = New List(Of SqlParameter)
            End If

            _csvString = _params.Select(Function(p) p.ParameterName).ToDelimitedString(",")
        End Sub
    End Class
End Namespace
