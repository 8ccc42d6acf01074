Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Linq

Namespace Data.RowDataGateway


  ''' ------------------------------------------------------------------------------------------
  ''' <summary>
  '''   Abstract implementation of the SqlClient.SqlBulkCopyDataReader for use with the 
  '''   SqlClient.SqlBulkCopy class.  Implements the following members of the IDataReader 
  '''   interface:
  ''' 
  '''     Read()
  '''     FieldCount
  '''     GetValue()
  '''     Dispose()
  ''' </summary>
  ''' <remarks>
  '''   This class should only be used with the SqlClient.SqlBulkCopy class. 
  ''' </remarks>
  ''' ------------------------------------------------------------------------------------------
  Public MustInherit Class SqlBulkCopyDataReader
    Implements IDataReader


    ''' ------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Contains the collection of column mappings associating the ordinal source column 
    '''   position from the data set to the destination database table column.
    ''' </summary>
    ''' <value>
    '''   A IEnumerable(Of SqlClient.SqlBulkCopyColumnMapping) object which contains the
    '''   mapping information.
    ''' </value>
    ''' <remarks>
    '''   In the source DataSet each column is referred to by an ordinal position.  If the
    '''   specified column mapping for a particular source column does not exist, no data 
    '''   from the source column is transfered.
    ''' </remarks>
    ''' ------------------------------------------------------------------------------------------
    Public Property ColumnMappings() As IEnumerable(Of SqlBulkCopyColumnMapping)
      Get
        Return _ColumnMappings
      End Get
      Set(ByVal Value As IEnumerable(Of SqlBulkCopyColumnMapping))
        ' FieldCount always reflects the current value, so replacing the mappings during a copy
        ' changes the column count seen by the consumer.
        Me._ColumnMappings = Value
      End Set
    End Property

#Region " IDataReader Interface "
    ''' <summary>
    ''' Can be Nothing if Nothing was passed to the constructor or the setter. FieldCount then
    ''' fails.
    ''' </summary>
    Private _ColumnMappings As IEnumerable(Of SqlBulkCopyColumnMapping)
    ''' ------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Reads the next row in the data reader.
    ''' </summary>
    ''' <value>
    '''   None.
    ''' </value>
    ''' <returns>
    '''   True if the read was successfull, false otherwise (End of file)
    ''' </returns>
    ''' <remarks>
    '''   This is an implementation of the IDataReader.Read method.
    ''' </remarks>
    ''' ------------------------------------------------------------------------------------------
    Overloads Public MustOverride Function Read() As Boolean Implements IDataReader.Read

#Region " Implemented Members of IDataReader "

    '************************************************************************************************
    ' Data Reader Methods
    '************************************************************************************************

    ''' ------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Gets the value in the respective column for this row.
    ''' </summary>
    ''' <value>
    '''   None.
    ''' </value>
    ''' <returns>
    '''   An Object.
    ''' </returns>
    ''' <remarks>
    '''   This is an implementation of the IDataReader.GetValue method.
    '''   This is the only method required for the SqlBulkCopy object to work.
    ''' </remarks>
    ''' ------------------------------------------------------------------------------------------
    Overloads Public MustOverride Function GetValue(ByVal columnIndex As Int32) As [Object] Implements IDataReader.GetValue

    ''' ------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Gets the number of columns in the DataReader.
    ''' </summary>
    ''' <value>
    '''   None.
    ''' </value>
    ''' <returns>
    '''   An Integer representing the number of columns.
    ''' </returns>
    ''' <remarks>
    '''   This is an implementation of the IDataReader.FieldCount proceedure.
    '''   This is the only method required for the SqlBulkCopy object to work.
    ''' </remarks>
    ''' ------------------------------------------------------------------------------------------
    Overridable ReadOnly Property FieldCount() As Int32 Implements IDataReader.FieldCount
      Get
        ' This is the LINQ Count extension. A plain lazy sequence is enumerated again on every
        ' call, so pass a materialized list. A Nothing sequence throws ArgumentNullException.
        Return ColumnMappings.Count
      End Get
    End Property

#End Region

#Region " Unimplemented Members of IDataReader "

    ''' <summary>
    ''' This member and those below throw NotImplementedException and are not overridable. A
    ''' consumer must use only Read, FieldCount and GetValue.
    ''' </summary>
    Readonly Property Depth() As Int32 Implements IDataReader.Depth
      Get
        Throw New NotImplementedException("Depth")
      End Get
    End Property

    Public Function GetOrdinal(ByVal name As String) As Int32 Implements IDataReader.GetOrdinal
      Throw New NotImplementedException("GetOrdinal")
    End Function

    Public Function GetFieldType(ByVal i As Int32) As Type Implements IDataReader.GetFieldType
      Throw New NotImplementedException("GetFieldType")
    End Function

    Public Function GetDataTypeName(ByVal i As Int32) As String Implements IDataReader.GetDataTypeName
      Throw New NotImplementedException("GetDataTypeName")
    End Function

    Public Function GetName(ByVal i As Int32) As String Implements IDataReader.GetName
      Throw New NotImplementedException("GetName")
    End Function

    Public Function IsDBNull(ByVal i As Int32) As Boolean Implements IDataReader.IsDBNull
      Throw New NotImplementedException("IsDBNull")
    End Function

    Readonly Property Item(ByVal i As Int32) As Object Implements IDataReader.Item
      Get
        Throw New NotImplementedException("Item")
      End Get
    End Property

    Readonly Property Item(ByVal name As String) As Object Implements IDataReader.Item
      Get
        Throw New NotImplementedException("Item")
      End Get
    End Property

    ''' <summary>
    ''' Does nothing. Closing does not end reading; the subclass's Read must return False to stop.
    ''' </summary>
    Public Sub Close() Implements IDataReader.Close

    End Sub

    Public Function NextResult() As Boolean Implements IDataReader.NextResult
      Throw New NotImplementedException("NextResults")
    End Function

    Readonly Property IsClosed() As Boolean Implements IDataReader.IsClosed
      Get
        Throw New NotImplementedException("IsClosed")
      End Get
    End Property

    Public Function GetSchemaTable() As DataTable Implements IDataReader.GetSchemaTable
      Throw New NotImplementedException("GetSchemaTable")
    End Function

    Readonly Property RecordsAffected() As Int32 Implements IDataReader.RecordsAffected
      Get
        Throw New NotImplementedException("RecordsAffected")
      End Get
    End Property

    Public Function GetInt32(ByVal i As Int32) As Int32 Implements IDataReader.GetInt32
      Throw New NotImplementedException("GetInt32")
    End Function

    Function GetBoolean(ByVal i As Int32) As Boolean Implements IDataReader.GetBoolean
      Throw New NotImplementedException("GetBoolean")
    End Function

    Public Function GetByte(ByVal i As Int32) As Byte Implements IDataReader.GetByte
      Throw New NotImplementedException("GetByte")
    End Function

    Public Function GetBytes(ByVal i As Int32, ByVal fieldOffset As Int64, ByVal buffer As Byte(), ByVal bufferoffset As Int32, ByVal length As Int32) As Int64 Implements IDataReader.GetBytes
      Throw New NotImplementedException("GetBytes")
    End Function

    Public Function GetChar(ByVal i As Int32) As Char Implements IDataReader.GetChar
      Throw New NotImplementedException("GetChar")
    End Function

    Public Function GetChars(ByVal i As Int32, ByVal fieldoffset As Int64, ByVal buffer As Char(), ByVal bufferoffset As Int32, ByVal length As Int32) As Int64 Implements IDataReader.GetChars
      Throw New NotImplementedException("GetChars")
    End Function

    Public Function GetData(ByVal i As Int32) As System.Data.IDataReader Implements System.Data.IDataReader.GetData
      Throw New NotImplementedException("GetData")
    End Function

    Public Function GetDateTime(ByVal i As Int32) As Date Implements IDataReader.GetDateTime
      Throw New NotImplementedException("GetDateTime")
    End Function

    Public Function GetDecimal(ByVal i As Int32) As Decimal Implements IDataReader.GetDecimal
      Throw New NotImplementedException("GetDecimal")
    End Function

    Public Function GetDouble(ByVal i As Int32) As Double Implements IDataReader.GetDouble
      Throw New NotImplementedException("GetDouble")
    End Function

    Public Function GetFloat(ByVal i As Int32) As Single Implements IDataReader.GetFloat
      Throw New NotImplementedException("GetFloat")
    End Function

    Public Function GetGuid(ByVal i As Int32) As System.Guid Implements IDataReader.GetGuid
      Throw New NotImplementedException("GetGuid")
    End Function

    Public Function GetInt16(ByVal i As Int32) As Short Implements IDataReader.GetInt16
      Throw New NotImplementedException("GetInt16")
    End Function

    Public Function GetInt64(ByVal i As Int32) As Long Implements IDataReader.GetInt64
      Throw New NotImplementedException("GetInt64")
    End Function

    Public Function GetString(ByVal i As Int32) As String Implements IDataReader.GetString
      Throw New NotImplementedException("GetString")
    End Function

    Public Function GetValues(ByVal values As Object()) As Integer Implements IDataReader.GetValues
      Throw New NotImplementedException("GetValues")
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Stores the sequence reference as given, without a copy. Later changes to the source
    ''' collection show through FieldCount.
    ''' </summary>
    Protected Sub New(ByVal columnMappings As IEnumerable(Of SqlBulkCopyColumnMapping))
      Me.ColumnMappings = columnMappings
    End Sub

#Region "IDisposable Support"
    ' To detect redundant calls
    Dim disposedValue As Boolean = False
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' No cleanup happens here. A subclass holding resources should override, release them when
      ' disposing is True, and call the base method.
      If Not Me.disposedValue Then
      End If
      ' Set on every call, so repeated Dispose calls are harmless here.
      Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements System.IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
      Dispose(True)
      ' Keeps a finalizer added by a subclass from running after an explicit Dispose.
      GC.SuppressFinalize(Me)
    End Sub
#End Region


  End Class
End Namespace
