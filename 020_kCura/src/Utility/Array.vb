' Static helpers that convert between arrays, delimited strings, XML fragments and DataTable
' columns. The DeleteDuplicates overloads share one approach: a Hashtable records values already
' seen while an ArrayList collects first occurrences, so the output keeps input order.
Imports kCura.Utility.Extensions

Namespace Utility
Public Class Array
#Region "Public Shared Methods"
    ''' <summary>
    ''' Keeps the first occurrence of each value in its original position, e.g. {3,1,3,2,1} gives
    ''' {3,1,2}; the Hashtable is only a seen-set, so its values are Nothing.
    ''' </summary>
    Public Shared Function DeleteDuplicates(ByVal arr() As Integer) As Integer()
        Dim ht As New System.Collections.Hashtable(arr.Length * 2)
        Dim temparray As New System.Collections.ArrayList()
        For Each Item As Integer In arr
            If Not ht.Contains(Item) Then
                temparray.Add(Item)
                ht.Add(Item, Nothing)
            End If
        Next
        Return CType(temparray.ToArray(GetType(Int32)), Int32())
    End Function

    ''' <summary>
    ''' Matching uses string equality, so "A" and "a" are both kept; a Nothing element makes
    ''' Hashtable throw ArgumentNullException.
    ''' </summary>
    Public Shared Function DeleteDuplicates(ByVal arr() As String) As String()
        Dim ht As New System.Collections.Hashtable(arr.Length * 2)
        Dim temparray As New System.Collections.ArrayList()
        For Each Item As String In arr
            If Not ht.Contains(Item) Then
                temparray.Add(Item)
                ht.Add(Item, Nothing)
            End If
        Next
        Return CType(temparray.ToArray(GetType(System.String)), System.String())
    End Function
    Public Shared Function DeleteDuplicates(ByVal arr As System.Array) As System.Array
        ' Only one-dimensional arrays are handled; the result is built with the input's element
        ' type, so a String() in yields a String() out.
        If (arr.Rank <> 1) Then Throw New ArgumentException("Multiple-dimension arrays are not supported")
        Dim h As Hashtable = New Hashtable(arr.Length * 2) ' Initialize hashtable to length of input array * 2.
        Dim temp As ArrayList = New ArrayList() ' Initialize temporary ArrayList.
        For Each o As Object In arr
            If Not h.Contains(o) Then
                temp.Add(o) ' Add unique values to ArrayList.
                h.Add(o, Nothing) ' Add element to Hashtable so it can be checked for uniqueness.
            End If
        Next

        Return temp.ToArray(arr.GetType().GetElementType()) ' Return elements to an array.
    End Function

    Public Shared Function ToCsv(Of T)(ByVal array() As T) As String
        Return CType(array, System.Collections.Generic.IEnumerable(Of T)).ToCsv
    End Function

    Public Shared Function IdsToXml(ByVal ids As Integer()) As String
        ' Each id is wrapped in <i> tags and the set in <r>, e.g. {5,7} gives
        ' "<r><i>5</i><i>7</i></r>"; an empty array gives "<r></r>".
        Dim xmlIds = From i As Integer In ids
                     Select "<i>" & i & "</i>"

        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
        sb.Append("<r>")
        sb.Append(String.Join("", xmlIds))
        sb.Append("</r>")

        Return sb.ToString()
    End Function

    Public Shared Function IdsCommaDelimitedListToXml(ByVal commaSeparatedListOfIDs As String) As String
        Dim template As String = "<r>{0}</r>"
        Dim identifier As String = String.Empty
        ' Only runs of digits are taken, so separators and minus signs are ignored: "1, -2,x03"
        ' yields 1, 2 and 3; Integer.Parse drops leading zeros and throws OverflowException past
        ' Int32.MaxValue.
        Dim ids = System.Text.RegularExpressions.Regex.Matches(commaSeparatedListOfIDs, "\d+").Cast(Of System.Text.RegularExpressions.Match)()
        Return String.Format(template, String.Join(identifier, ids.Select(Function(ByVal a As System.Text.RegularExpressions.Match) "<i>" & Integer.Parse(a.Value).ToString & "</i>")))
    End Function
    Public Shared Function StringArrayToCsvForSql(ByVal stringArray() As String) As String
        ' Each item is wrapped in single quotes with embedded quotes doubled, so {"O'Neil","a"}
        ' becomes 'O''Neil','a'.
        Return stringArray.ToDelimitedString(",", Function(item) String.Concat("'", item.Replace("'", "''"), "'"))
    End Function
    Public Shared Function ExtractArrayFromDataColumn(ByVal dt As System.Data.DataTable, ByVal columnName As String) As Object()
        ' Sizing to Count - 1 gives an empty array for a table with no rows; DBNull cells are
        ' copied as DBNull.Value.
        Dim returnArray(dt.Rows.Count - 1) As Object
        For i As Int32 = 0 To dt.Rows.Count - 1
            returnArray(i) = dt.Rows(i)(columnName)
        Next
        Return returnArray
    End Function
    Public Shared Function ExtractStringArrayFromDataColumn(ByVal dt As System.Data.DataTable, ByVal columnName As String) As String()
        Dim returnArray(dt.Rows.Count - 1) As String
        For i As Int32 = 0 To dt.Rows.Count - 1
            returnArray(i) = dt.Rows(i)(columnName).ToString()
        Next
        Return returnArray
    End Function
    Public Shared Function CsvToIntArray(ByVal csv As String) As Integer()
        ' Split returns at least one item, so an empty string reaches Int32.Parse as "" and throws
        ' FormatException; spaces around numbers, as in "1, 2", are accepted.
        Dim items As String() = csv.Split(","c)
        Dim items2(items.Length - 1) As Integer
        For i As Int32 = 0 To items2.Length - 1
            items2(i) = Int32.Parse(items(i))
        Next
        Return items2
    End Function

    Public Shared Function CsvToLongArray(ByVal csv As String) As Long()
        Dim items As String() = csv.Split(","c)
        Dim items2(items.Length - 1) As Long
        For i As Int32 = 0 To items2.Length - 1
            items2(i) = Int64.Parse(items(i))
        Next
        Return items2
    End Function
#End Region
End Class
End Namespace
