' Wraps a System.Data.DataView as a DataViewBase and adds cached per-column unique values with
' counts, grouping and custom serialization. Setting GroupByField fills _groupedByDataSource with
' the field's distinct values. Setting GroupByExpandedFields then inserts child entries such as
' Acmeþ0þ after each expanded value. The indexer turns a plain entry into a header row; for a
' child entry it briefly adds that value's condition to _rowFilter on the view and returns a data
' row. Once a group field name is set, Count, the indexer and FieldIntegerArray follow the grouped
' list, while Find, IndexByField and enumeration always use the plain view.
Imports System.Runtime.Serialization

Namespace Data
    <Serializable()> _
    Public Class DataView
        Inherits DataViewBase
        Implements ISerializable

        ''' <summary>
        ''' Last condition assigned through RowFilterCondition; the filter string generated from it
        ''' is kept in _rowFilter.
        ''' </summary>
        Protected _rowFilterCondition As kCura.Data.RowFilter.Condition
        Private _executedQuery As String
        ''' <summary>
        ''' SQL parameters that go with ExecutedQuery; Clone shares this list, and serialization
        ''' writes it as an array.
        ''' </summary>
        Private _parametersCollection As IList(Of System.Data.SqlClient.SqlParameter)

        ''' <summary>
        ''' The wrapped view; the indexer changes its RowFilter and then restores it during grouped
        ''' reads.
        ''' </summary>
        Protected _dataview As System.Data.DataView
        ''' <summary>
        ''' Unique-value lists keyed by column name, built on first request and reused until
        ''' ClearUniqueValues.
        ''' </summary>
        Protected _uniqueValuesCollection As System.Collections.Hashtable
        ''' <summary>
        ''' Occurrence counts keyed by column name, an underscore and the value, e.g. Company_Acme;
        ''' ClearUniqueValues leaves this table in place, and a rescan resets each count to 1 the
        ''' first time it sees the value.
        ''' </summary>
        Protected _uniqueValuesCountCol As System.Collections.Hashtable
        ''' <summary>
        ''' The caller's filter, kept apart from the view's live RowFilter so grouped reads can AND
        ''' their own condition onto it and put it back.
        ''' </summary>
        Protected _rowFilter As String
        Private _groupByFieldInfo As New GroupByFieldInfo
        ''' <summary>
        ''' Group values the caller has expanded, parsed from GroupByExpandedFields.
        ''' </summary>
        Private _groupByExpandedFields As System.Collections.ArrayList
        ''' <summary>
        ''' Entries shown while grouped: each distinct value as a header, plus valueþindexþ child
        ''' entries after each expanded value.
        ''' </summary>
        Private _groupedByDataSource As New System.Collections.ArrayList
        ' hash table to keep track of the fields that are Multivalue,
        ' and the multi-value delimiter
        Private _multiValueFieldsCollection As System.Collections.Hashtable

        Public Property ExecutedQuery() As String
            Get
                Return _executedQuery
            End Get
            Set(ByVal value As String)
                _executedQuery = value
            End Set
        End Property

        Public Property Parameters() As IList(Of System.Data.SqlClient.SqlParameter)
            Get
                Return Me._parametersCollection
            End Get
            Set(ByVal value As IList(Of System.Data.SqlClient.SqlParameter))
                Me._parametersCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Use only to add a new dataRowView. Do NOT use the underlying DataView if you need anything other than this.
        ''' </summary>
        Public ReadOnly Property UnderlyingDataView() As System.Data.DataView
            Get
                Return Me._dataview
            End Get
        End Property

        ''' <summary>
        ''' Renames the underlying table to "Table" and adds a copy of it, since ADO.NET refuses
        ''' to add a table that already belongs to a DataSet.
        ''' </summary>
        Public Function ToDataSet() As DataSet
            Dim Result As New DataSet
            ' The rename is made on the view's live table, not only on the copy, and it stays
            ' after this call.
            Me.Table.TableName = "Table"
            Result.Tables.Add(Me.Table.Copy())
            Return Result
        End Function
        Public ReadOnly Property Table() As DataTable
            Get
                Return Me._dataview.Table
            End Get
        End Property

        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' VB compares a Nothing string as equal to "", so an unset name also means
                ' ungrouped.
                If Me._groupByFieldInfo.Name = "" Then
                    Return Me._dataview.Count
                Else
                    ' Grouped: headers plus any expanded child entries, e.g. two groups with three
                    ' children under one of them give 5.
                    Return Me._groupedByDataSource.Count
                End If
            End Get
        End Property

        Public Overrides Function Find(ByVal searchCriteria As String, ByVal field As String) As Integer
            'putting code ala microsoft for efficiency
            searchCriteria = searchCriteria.ToLower()
            Dim bfound As Boolean
            Dim sVal As String
            Dim iCount As Integer
            ' Scans the view in its current filter and sort order. The match is case-insensitive
            ' but must cover the whole value. Null cells compare as "", so an empty search finds
            ' the first null.
            For iCount = 0 To Me._dataview.Count - 1
                If _dataview.Item(iCount).Row.Item(field) IsNot DBNull.Value Then
                    sVal = CStr(_dataview.Item(iCount).Row.Item(field)).ToLower()
                Else
                    sVal = ""
                End If
                If sVal = searchCriteria Then
                    bfound = True
                    Exit For
                End If
            Next
            If bfound Then
                ' After Exit For, iCount still holds the matching position in the plain view, not
                ' a grouped index.
                Return iCount
            Else
                Return -1
            End If
        End Function

        Public Overrides Function GetFieldDataType(ByVal fieldName As String) As String
            ' Type.ToString gives the full type name, e.g. System.String.
            Return Me._dataview.Table.Columns(fieldName).DataType.ToString
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal index As Integer) As DataRowBase
            Get
                ' Multi-value handling depends on the field having been registered by the
                ' delimiter overload of GetUniqueValues, not on GroupByFieldInfo.IsMultiValue.
                Dim isMultiValue As Boolean = False
                If Me._groupByFieldInfo.Name <> "" Then
                    If Not Me._multiValueFieldsCollection Is Nothing Then
                        isMultiValue = Me._multiValueFieldsCollection.ContainsKey(Me._groupByFieldInfo.Name)
                    End If
                End If
                If Me._groupByFieldInfo.Name = "" Then
                    ' Ungrouped: the index addresses the plain view directly.
                    Return New DataRow(Me._dataview.Item(index))
                Else
                    ' Each grouped entry is either a distinct group value or a child entry such as
                    ' Acmeþ2þ written by the GroupByExpandedFields setter.
                    Dim o As String = CType(_groupedByDataSource.Item(index), String)
                    Dim value As String
                    ' A trailing þ marks a child entry; plain group values go to the header
                    ' branches at the end.
                    If o.EndsWith("þ") Then
                        ' Acmeþ2þ splits into Acme, 2 and an empty tail, so part 1 is the row's
                        ' position within its group.
                        Dim valueIndex As Integer = CInt(o.Split(CType("þ", Char))(1))
                        ' The view's live filter is saved so that the Finally below can put it
                        ' back after the temporary narrowing.
                        Dim previousFilter As String = Me._dataview.RowFilter
                        value = o.Split(CType("þ", Char))(0)
                        ' Single quotes are doubled for the filter literal, e.g. O'Neil becomes
                        ' O''Neil.
                        value = value.Replace("'", "''")
                        If isMultiValue Then
                            Dim sign As String = CType(Me._multiValueFieldsCollection(Me._groupByFieldInfo.Name), String)
                            Dim condition As String
                            ' The empty token stands for cells that are null, hold no delimiter at
                            ' all, or contain two delimiters in a row, which matches how the
                            ' delimiter overload of GetUniqueValues counts them.
                            If value = "" Then
                                condition = "([" & Me._groupByFieldInfo.Name & "] IS NULL) OR ([" & Me._groupByFieldInfo.Name & "] NOT LIKE '%" & sign & "%') OR ([" & Me._groupByFieldInfo.Name & "] LIKE '%" & sign & sign & "%')"
                            Else
                                ' Tokens are stored with the delimiter on both sides, so with ; as
                                ' the delimiter Acme matches ;Acme; but not ;Acmeville;.
                                condition = "[" & Me._groupByFieldInfo.Name & "] like '%" & sign & value & sign & "%'"
                            End If
                            ' The base is the user's filter, not the view's current one, so
                            ' temporary conditions from earlier reads never pile up.
                            If Me._rowFilter <> "" Then
                                Me._dataview.RowFilter = Me._rowFilter & " AND (" & condition & ")"
                            Else
                                Me._dataview.RowFilter = condition
                            End If
                        Else
                            ' GetUniqueValues records nulls as "". An empty group value therefore
                            ' means IS NULL on non-string columns. On string columns it means null
                            ' or '', since both were counted under the same entry.
                            If value = "" AndAlso Not Me._dataview.Table.Columns.Item(Me._groupByFieldInfo.Name).DataType Is GetType(System.String) Then
                                If Me._rowFilter <> "" Then
                                    Me._dataview.RowFilter = Me._rowFilter & " AND ([" & Me._groupByFieldInfo.Name & "] IS NULL)"
                                Else
                                    Me._dataview.RowFilter = "[" & Me._groupByFieldInfo.Name & "] IS NULL"
                                End If
                            ElseIf value = "" AndAlso Me._dataview.Table.Columns.Item(Me._groupByFieldInfo.Name).DataType Is GetType(System.String) Then
                                If Me._rowFilter <> "" Then
                                    Me._dataview.RowFilter = Me._rowFilter & " AND (([" & Me._groupByFieldInfo.Name & "] IS NULL) OR ([" & Me._groupByFieldInfo.Name & "] = ''))"
                                Else
                                    Me._dataview.RowFilter = "(([" & Me._groupByFieldInfo.Name & "] IS NULL) OR ([" & Me._groupByFieldInfo.Name & "] = ''))"
                                End If
                            Else
                                If Me._rowFilter <> "" Then
                                    Me._dataview.RowFilter = Me._rowFilter & " AND ([" & Me._groupByFieldInfo.Name & "] = '" & value & "')"
                                Else
                                    Me._dataview.RowFilter = "[" & Me._groupByFieldInfo.Name & "] = '" & value & "'"
                                End If
                            End If
                        End If
                        ' valueIndex is a position inside the narrowed, sorted view; the Finally
                        ' restores the filter even when that index is out of range.
                        Try
                            Return New DataRow(Me._dataview.Item(valueIndex))
                        Finally
                            Me._dataview.RowFilter = previousFilter
                        End Try

                    ElseIf Me._groupByExpandedFields IsNot Nothing AndAlso Me._groupByExpandedFields.Contains(CType(_groupedByDataSource.Item(index), String)) Then
                        ' Header rows carry the group value, its occurrence count and whether the
                        ' value is in the expanded list.
                        Return New DataRow(_groupedByDataSource.Item(index), Me.UniqueValuesCount(Me._groupByFieldInfo.Name, CStr(_groupedByDataSource.Item(index))), True)
                    Else
                        Return New DataRow(_groupedByDataSource.Item(index), Me.UniqueValuesCount(Me._groupByFieldInfo.Name, CStr(_groupedByDataSource.Item(index))), False)
                    End If
                End If
            End Get
        End Property

        Public Overrides Sub ClearUniqueValues()
            ' Only the lists and the delimiter registrations are dropped; the counts stay until
            ' the next scan overwrites them.
            Me._uniqueValuesCollection = Nothing
            Me._multiValueFieldsCollection = Nothing
        End Sub

        ''' <summary>
        ''' Returns the count of unique values for the specified property value.
        ''' </summary>
        ''' <param name="property"></param>
        ''' <param name="propertyValue"></param>
        ''' <remarks></remarks>
        Public Overrides Property UniqueValuesCount(ByVal [property] As String, ByVal propertyValue As String) As Integer
            Get
                If Me._uniqueValuesCountCol Is Nothing Then
                    Me._uniqueValuesCountCol = New System.Collections.Hashtable
                End If
                Dim key As String = [property] & "_" & propertyValue
                If Me._uniqueValuesCountCol.ContainsKey(key) Then
                    Return CInt(Me._uniqueValuesCountCol.Item(key))
                Else
                    ' Missing keys read as 0, so a value that was never scanned reports an empty
                    ' group.
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                If Me._uniqueValuesCountCol Is Nothing Then
                    Me._uniqueValuesCountCol = New System.Collections.Hashtable
                End If
                Dim key As String = [property] & "_" & propertyValue
                Me._uniqueValuesCountCol.Item(key) = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a list of unique values for the specified property
        ''' </summary>
        ''' <param name="property"></param>
        ''' <param name="multiTextDelimiter">if the field is multi-text, then pass the field
        ''' delimiter to this method to make the list of unique values</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetUniqueValues(ByVal [property] As String, ByVal multiTextDelimiter As String) As System.Collections.ArrayList

            ' hash table
            If Me._multiValueFieldsCollection Is Nothing Then
                ' Registers the delimiter only the first time a column is seen; later calls with
                ' another delimiter keep the first one.
                Me._multiValueFieldsCollection = New System.Collections.Hashtable
            End If
            If Not Me._multiValueFieldsCollection.Contains([property]) Then
                Me._multiValueFieldsCollection.Add([property], multiTextDelimiter)
            End If

            ' make sure that the hash table is instantiated
            If Me._uniqueValuesCollection Is Nothing Then Me._uniqueValuesCollection = New System.Collections.Hashtable

            ' single field case
            If Not Me._uniqueValuesCollection.ContainsKey([property]) Then
                ' The list is cached per column, so a delimiter passed on a later call has no
                ' effect on the list returned.
                Dim aValues As New System.Collections.ArrayList
                Dim oSort As String = Me.Sort
                ' Sorting by the column while scanning orders the list by first appearance in
                ' ascending column order; the caller's sort is put back at the end.
                Me.Sort = [property]
                ' loop over all records and insert single values
                ' in the list of unique values (which is case sensitive ascending)

                Dim iCount As Integer
                For iCount = 0 To Me._dataview.Count - 1
                    ' DBNull.Value.ToString is empty, so null cells share the "" entry with cells
                    ' that hold no delimiter.
                    If Me._dataview.Item(iCount).Row.Item([property]) Is DBNull.Value Then
                        If Not aValues.Contains(CType(DBNull.Value.ToString, String)) Then
                            aValues.Add(DBNull.Value.ToString)
                            UniqueValuesCount([property], DBNull.Value.ToString) = 1
                        Else
                            UniqueValuesCount([property], DBNull.Value.ToString) = UniqueValuesCount([property], DBNull.Value.ToString) + 1
                        End If
                    Else
                        Dim s As String
                        ' CChar keeps only the first character of the delimiter. Values are
                        ' expected to start and end with it: ;a;b; splits to "", a, b, "" and
                        ' yields a and b.
                        Dim values() As String = CStr(Me._dataview.Item(iCount).Row.Item([property])).Split(CChar(multiTextDelimiter))

                        ' case where text value is undefined/empty
                        If values.Length = 1 Then
                            ' No delimiter at all: the whole cell counts as the empty token,
                            ' whatever its text.
                            s = ""
                            If Not aValues.Contains(s) Then
                                aValues.Add(s)
                                UniqueValuesCount([property], s) = 1
                            Else
                                UniqueValuesCount([property], s) = UniqueValuesCount([property], s) + 1
                            End If
                            Continue For
                        End If

                        ' loop on all single values
                        For jCount As Integer = 1 To values.Length - 2
                            ' The first and last pieces are the empty edges outside the outer
                            ' delimiters and are skipped; a cell holding only ; has no inner
                            ' tokens and adds nothing.
                            s = values(jCount)
                            If Not aValues.Contains(s) Then
                                aValues.Add(s)
                                ' A value's count is set to 1 on its first sight in this scan, so
                                ' counts left over from before a ClearUniqueValues don't
                                ' accumulate.
                                UniqueValuesCount([property], s) = 1
                            Else
                                UniqueValuesCount([property], s) = UniqueValuesCount([property], s) + 1
                            End If
                        Next
                    End If
                Next

                ' The stored list is handed to callers as is; GroupByField clones it before
                ' inserting child entries.
                Me._uniqueValuesCollection.Add([property], aValues)
                Me.Sort = oSort
            End If
            Return Me._uniqueValuesCollection.Item([property])
        End Function

        Public Overrides Function GetUniqueValues(ByVal [property] As String) As System.Collections.ArrayList

            ' make sure that the hash table is instantiated
            If Me._uniqueValuesCollection Is Nothing Then Me._uniqueValuesCollection = New System.Collections.Hashtable
            ' single field case
            If Not Me._uniqueValuesCollection.ContainsKey([property]) Then
                ' Same caching and sorting as the delimiter overload, but each whole cell counts
                ' as one value.
                Dim aValues As New System.Collections.ArrayList
                Dim oSort As String = Me.Sort
                Dim iCount As Integer
                Me.Sort = [property]
                ' loop over all records and insert single values
                ' in the list of unique values (which is case sensitive ascending)
                For iCount = 0 To Me._dataview.Count - 1
                    If Me._dataview.Item(iCount).Row.Item([property]) Is DBNull.Value Then
                        If Not aValues.Contains(CType(DBNull.Value.ToString, String)) Then
                            aValues.Add(DBNull.Value.ToString)
                            UniqueValuesCount([property], DBNull.Value.ToString) = 1
                        Else
                            UniqueValuesCount([property], DBNull.Value.ToString) = UniqueValuesCount([property], DBNull.Value.ToString) + 1
                        End If
                    Else
                        ' CType converts non-string cells, e.g. 5 becomes "5", so unique values
                        ' and group values are always strings.
                        Dim s As String = CType(Me._dataview.Item(iCount).Row.Item([property]), String)
                        If Not aValues.Contains(s) Then
                            aValues.Add(s)
                            UniqueValuesCount([property], s) = 1
                        Else
                            UniqueValuesCount([property], s) = UniqueValuesCount([property], s) + 1
                        End If
                    End If
                Next

                Me._uniqueValuesCollection.Add([property], aValues)
                Me.Sort = oSort
            End If
            Return CType(Me._uniqueValuesCollection.Item([property]), System.Collections.ArrayList)


        End Function

        Public Overrides Property [Sort]() As String
            Get
                Return Me._dataview.Sort
            End Get
            Set(ByVal Value As String)
                ' This also changes the order of the plain view, which grouped child reads and
                ' Find depend on.
                Me._dataview.Sort = Value
            End Set
        End Property

        Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
            ' Enumerates the DataRowView items of the plain view and ignores grouping.
            Return Me._dataview.GetEnumerator
        End Function

        Public Overrides Function IndexByField(ByVal value As Object, ByVal fieldName As String) As Integer
            Dim _ir As Integer = 0
            Dim _o As IEnumerator = Me._dataview.GetEnumerator()
            Do While _o.MoveNext = True
                ' Values are compared as strings after CType, e.g. 5 matches "5". Null cells never
                ' match, and the result is a position in the plain view.
                If CType(_o.Current, DataRowView).Item(fieldName) IsNot DBNull.Value AndAlso CType(CType(_o.Current, DataRowView).Item(fieldName), String) = CType(value, String) Then
                    Return _ir
                Else
                    _ir += 1
                End If
            Loop
            Return -1
        End Function

        ''' <summary>
        ''' Header rows are skipped and the result is trimmed to the data rows. With none, this
        ''' returns {0}, not an empty array. Reading child entries through Me(_i) changes the
        ''' view's RowFilter for the duration of each read.
        ''' </summary>
        Public Overrides Function FieldIntegerArray(ByVal columnName As String) As Integer()
            ' Sized by Count, which in grouped mode includes headers, so this is an upper bound
            ' that gets trimmed below.
            Dim _narray(Me.Count - 1) As Integer
            Dim _nindex As Integer = 0
            Dim _i As Integer
            For _i = 0 To Me.Count - 1
                If Me(_i).IsGroupHeader = False Then
                    _narray(_nindex) = CInt(Me(_i)(columnName))
                    _nindex += 1
                End If
            Next
            If _nindex = 0 Then
                Dim _xarray(0) As Integer
                Return _xarray
            End If
            ' E.g. Count 5 with two headers leaves _nindex at 3, and the first three filled slots
            ' are copied out.
            Dim _output(_nindex - 1) As Integer
            Array.Copy(_narray, _output, _nindex)
            Return _output
        End Function

        Public Overrides Sub ClearRows()
        End Sub

        ' [Can't have in 4.5.0 [Serializable] while interface extends IDisposable] Public MustDispose
        Public Overrides ReadOnly Property LoadBuffer() As Integer
            Get
                Return -1
            End Get
        End Property

        ' [Can't have in 4.5.0 [Serializable] while interface extends IDisposable] Public MustDispose
        Public Overrides Property TrimLongText() As Boolean
            Get
                ' Reads True whatever is assigned; the setter stores nothing.
                Return True
            End Get
            Set(ByVal Value As Boolean)
                'nothing
            End Set
        End Property

        Private Sub New(ByVal dv As System.Data.DataView)
            ' Builds a fresh view over the same table, so the source view's filter, sort and
            ' row-state settings are not carried over.
            Me._dataview = New System.Data.DataView(dv.Table)
        End Sub
        Public Function Clone() As DataView
            ' Only the query text and the parameter list are copied, and the list object is shared
            ' rather than duplicated; caches, filter and grouping start empty.
            Dim Result As New DataView(Me._dataview)
            Result.ExecutedQuery = Me._executedQuery
            Result._parametersCollection = Me._parametersCollection
            Return Result
        End Function
        Public Sub New(ByVal table As System.Data.DataTable)
            '  Create the Initial Data View
            Me._dataview = New System.Data.DataView(table)

        End Sub

        ' Init From DataSet ... View rows from  First Table
        Public Sub New(ByVal dataSet As System.Data.DataSet)
            ' Only the first table of the DataSet is viewed.
            Me._dataview = New System.Data.DataView(dataSet.Tables(0))
        End Sub

        Public Sub New(ByVal table As DataTable, ByVal RowFilter As String, ByVal Sort As String, ByVal RowState As DataViewRowState)
            Me._dataview = New System.Data.DataView(table, RowFilter, Sort, RowState)
        End Sub
        ''' <summary>
        ''' Creates a data view from an array of primitives
        ''' </summary>
        ''' <param name="columnName">The column name given to the array in the resulting dataview</param>
        ''' <param name="array">An array of primitives. It's up to the user to guarantee that they are all of one type so that the resulting parameter is the same</param>
        Public Shared Function CreateFromArray(ByVal columnName As String, ByVal array As Object()) As DataView
            Dim table As New DataTable
            ' A column added by name alone has String type, so each array element is stored in its
            ' string form.
            table.Columns.Add(columnName)
            Dim value As Object
            For Each value In array
                table.Rows.Add(New Object() {value})
            Next
            Return New DataView(table)
        End Function
        ' Serialization 
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Rebuilds the view from the values GetObjectData wrote under the same keys. The row
            ' filter, grouping and multi-value delimiters are not part of that data, so they start
            ' empty.
            Me._dataview = New System.Data.DataView
            Me._dataview.Table = CType(info.GetValue("Table", GetType(System.Data.DataTable)), DataTable)
            Me._uniqueValuesCollection = CType(info.GetValue("_uniqueValuesCollection", GetType(System.Collections.Hashtable)), System.Collections.Hashtable)
            Me._uniqueValuesCountCol = CType(info.GetValue("_uniqueValuesCountCol", GetType(System.Collections.Hashtable)), System.Collections.Hashtable)
            Me.ExecutedQuery = CType(info.GetValue("ExecutedQuery", GetType(System.String)), String)
            Me._dataview.AllowDelete = CType(info.GetValue("AllowDelete", GetType(System.Boolean)), Boolean)
            Me._dataview.AllowEdit = CType(info.GetValue("AllowEdit", GetType(System.Boolean)), Boolean)
            Me._dataview.AllowNew = CType(info.GetValue("AllowNew", GetType(System.Boolean)), Boolean)
            Me._dataview.ApplyDefaultSort = CType(info.GetValue("ApplyDefaultSort", GetType(System.Boolean)), Boolean)
            Me._dataview.RowStateFilter = CType(info.GetValue("RowStateFilter", GetType(System.Data.DataViewRowState)), DataViewRowState)
            Me._dataview.Site = CType(info.GetValue("Site", GetType(System.ComponentModel.ISite)), System.ComponentModel.ISite)
            Me.Sort = CType(info.GetValue("Sort", GetType(System.String)), String)
            Dim sqlParameters() As System.Data.SqlClient.SqlParameter = CType(info.GetValue("Parameters", GetType(System.Data.SqlClient.SqlParameter())), System.Data.SqlClient.SqlParameter())
            ' A null array, which ParameterArray gives when Parameters is unset, comes back as
            ' Nothing rather than as an empty list.
            If sqlParameters Is Nothing Then
                Me.Parameters = Nothing
            Else
                Me.Parameters = New List(Of System.Data.SqlClient.SqlParameter)
                For Each Param As System.Data.SqlClient.SqlParameter In sqlParameters
                    Me.Parameters.Add(Param)
                Next
            End If

        End Sub

        Private Function ParameterArray() As System.Data.SqlClient.SqlParameter()
            Try
                ' With Parameters unset, reading Count throws and the Catch returns Nothing; an
                ' empty list gives an empty array.
                Dim _output(Me.Parameters.Count - 1) As System.Data.SqlClient.SqlParameter
                Dim _i As Integer
                For _i = 0 To Parameters.Count - 1
                    _output(_i) = Parameters(_i)
                Next
                Return _output
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue("Table", CType(Me.Table, DataTable), GetType(System.Data.DataTable))
            info.AddValue("_uniqueValuesCollection", CType(Me._uniqueValuesCollection, System.Collections.Hashtable), GetType(System.Collections.Hashtable))
            info.AddValue("_uniqueValuesCountCol", CType(Me._uniqueValuesCountCol, System.Collections.Hashtable), GetType(System.Collections.Hashtable))
            info.AddValue("ExecutedQuery", CType(Me.ExecutedQuery, String), GetType(System.String))
            info.AddValue("AllowDelete", CType(Me._dataview.AllowDelete, Boolean), GetType(System.Boolean))
            info.AddValue("AllowEdit", CType(Me._dataview.AllowEdit, Boolean), GetType(System.Boolean))
            info.AddValue("AllowNew", CType(Me._dataview.AllowNew, Boolean), GetType(System.Boolean))
            info.AddValue("ApplyDefaultSort", CType(Me._dataview.ApplyDefaultSort, Boolean), GetType(System.Boolean))
            info.AddValue("RowStateFilter", CType(Me._dataview.RowStateFilter, DataViewRowState), GetType(System.Data.DataViewRowState))
            info.AddValue("Site", CType(Me._dataview.Site, ComponentModel.ISite), GetType(System.ComponentModel.ISite))
            info.AddValue("Sort", CType(Me.Sort, String), GetType(System.String))
            ' Parameters is written as a plain array, which the deserializing constructor copies
            ' back into a List.
            info.AddValue("Parameters", ParameterArray())
        End Sub

        Public Function AddNew() As DataRowView
            ' New rows are added through the plain view, which bypasses grouping.
            Return Me._dataview.AddNew()
        End Function

        Public Property RowFilter() As String
            Get
                Return Me._rowFilter
            End Get
            Set(ByVal Value As String)
                ' Setting this replaces any filter generated through RowFilterCondition, but that
                ' property still returns its old condition.
                Me._rowFilter = Value
                Me.UnderlyingDataView.RowFilter = Value
            End Set
        End Property

        Public Overrides ReadOnly Property SupportsFiltering() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property SupportsSorting() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property SupportsUniqueValues() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Enumerates the plain view, so grouping has no effect on the list.
        ''' </summary>
        Public Function ColumnToList(Of T)(ByVal columnName As String) As List(Of T)
            Dim list As New List(Of T)
            For Each dataRowView As DataRowView In Me
                If dataRowView Is DBNull.Value OrElse dataRowView.Item(columnName) Is DBNull.Value Then
                    list.Add(Nothing)
                Else
                    ' CType converts each non-null cell to T; a null adds Nothing, which is T's
                    ' default, e.g. 0 for Integer.
                    list.Add(CType(dataRowView.Item(columnName), T))
                End If
            Next
            Return list
        End Function

#Region " Group By "

        Public Overrides Property RowFilterCondition() As kCura.Data.RowFilter.Condition
            Get
                Return _rowFilterCondition
            End Get
            Set(ByVal Value As kCura.Data.RowFilter.Condition)
                _rowFilterCondition = Value
                ' The generator comes from an overridable method, so subclasses can supply their
                ' own; the generated string becomes both _rowFilter and the live filter.
                Dim _rowFilterGenerator As kCura.Data.RowFilter.SQLFilterGenerator = Me.GetSqlFilterGenerator()
                Me._rowFilter = _rowFilterGenerator.Generate(Value, False, "")
                Me._dataview.RowFilter = Me._rowFilter
            End Set
        End Property

        Protected Overridable Function GetSqlFilterGenerator() As kCura.Data.RowFilter.SQLFilterGenerator
            Return New kCura.Data.RowFilter.SQLFilterGenerator(True)
        End Function

        Public Overrides Property GroupByField() As GroupByFieldInfo
            Get
                Return Me._groupByFieldInfo
            End Get
            Set(ByVal value As GroupByFieldInfo)
                Me._groupByFieldInfo = value
                ' IsMultiValue decides which overload runs. The list is cloned because expanding
                ' groups inserts into it, and the cached unique-value list must not change.
                If Me._groupByFieldInfo.Name <> "" AndAlso Not Me._groupByFieldInfo.IsMultiValue Then
                    Me._groupedByDataSource = CType(Me.GetUniqueValues(Me._groupByFieldInfo.Name).Clone, System.Collections.ArrayList)
                ElseIf Me._groupByFieldInfo.Name <> "" AndAlso Me._groupByFieldInfo.IsMultiValue Then
                    Me._groupedByDataSource = CType(Me.GetUniqueValues(Me._groupByFieldInfo.Name, CType(Me._groupByFieldInfo.MultiValueDelimiter, String)).Clone, System.Collections.ArrayList)
                Else
                    ' With no name, the grouped list is dropped and Count falls back to the plain
                    ' view.
                    Me._groupedByDataSource = Nothing
                End If
            End Set
        End Property

        Public Overrides Property UnderlyingGroupByDataSource() As System.Collections.ArrayList
            Get
                Return Me._groupedByDataSource
            End Get
            Set(ByVal value As System.Collections.ArrayList)
                Me._groupedByDataSource = value
            End Set
        End Property

        Public Overrides ReadOnly Property SupportsGroupBy() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Property GroupByExpandedFields() As String
            Get
                ' Joins the stored names with þ, with no prefix and no trailing þ, e.g. AcmeþBeta.
                Return Me.ConvertArrayListToString(Me._groupByExpandedFields, "þ")
            End Get
            Set(ByVal value As String)
                ' GroupByField must be set first, since child entries are inserted into the list
                ' it built.
                If value <> "" Then
                    Me._groupByExpandedFields = Me.ConvertStringToArrayList(value, "þ")

                    'the code will run throught the expanded arraylist to expand the fields, as following: 
                    'examples: 
                    ' 1. if after "company a" we insert "company a resp þ1þ", the whole value becomes "company a resp þ1þ"
                    ' 2. if after "company a resp" we insert "company a resp task þ1þ", the whole value becomes "company a resp task þ1þ"
                    Dim aValue As String
                    For Each aValue In Me._groupByExpandedFields
                        ' Expanded names that are missing from the grouped list are skipped.
                        Dim expandedFieldIndex As Integer = Me._groupedByDataSource.IndexOf(aValue)
                        If expandedFieldIndex = -1 Then
                            Me._groupedByDataSource.Remove(aValue)
                            Continue For
                        End If
                        For i As Integer = 0 To Me.UniqueValuesCount(Me._groupByFieldInfo.Name, aValue) - 1
                            ' If Acme's count is 2, Acmeþ0þ and Acmeþ1þ go straight after the Acme
                            ' header, one entry per row in that group.
                            Me._groupedByDataSource.Insert(expandedFieldIndex + i + 1, aValue & "þ" & i.ToString & "þ")
                        Next
                    Next

                Else
                    ' An empty string only resets the expanded list; the grouped list is left as
                    ' it is.
                    Me._groupByExpandedFields = New System.Collections.ArrayList
                End If
            End Set
        End Property

        Private Function ConvertStringToArrayList(ByVal st As String, ByVal delimiter As String) As System.Collections.ArrayList
            ' Input is expected as one leading character, a name and þ for each item: xAcmeþxBetaþ
            ' splits to xAcme, xBeta and an empty tail. The tail is removed and each leading
            ' character is cut, which gives Acme and Beta.
            Dim ar As New System.Collections.ArrayList(st.Split(CChar(delimiter)))
            ar.RemoveAt(ar.Count - 1)
            For i As Integer = 0 To ar.Count - 1
                ar(i) = CType(ar.Item(i), String).Substring(1)
            Next
            Return ar
        End Function

        Private Function ConvertArrayListToString(ByVal ar As System.Collections.ArrayList, ByVal delimiter As String) As String
            Dim sb As New System.Text.StringBuilder
            For Each o As Object In ar
                ' A non-zero Integer converts to True, so the delimiter goes only between items.
                If sb.Length Then
                    sb.Append(delimiter)
                End If
                sb.Append(CType(o, String))
            Next
            Return sb.ToString
        End Function

#End Region

        Public Overrides ReadOnly Property UseSqlDates() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                Return True
            End Get
        End Property

#Region " Port "
        Public Function ColumnToIntegerArray(ByVal columnName As String) As Integer()
            ' count and me resolve to Count and the indexer, since VB names are case-insensitive;
            ' in grouped mode, headers are included as well.
            If count = 0 Then Return New Integer() {}
            Dim returnValue(count - 1) As Integer

            For i As Integer = 0 To count - 1
                Dim o As Object = me(i)(columnName)
                ' Anything that is not an Int32, such as DBNull, a Long or a header's string
                ' value, leaves 0 in that slot.
                If TypeOf o Is Int32 Then returnValue(i) = CInt(o)
            Next
            Return returnValue
        End Function
#End Region

    End Class
End Namespace
