' Exposes the rows of a DataSet's first table as a LINQ-queryable sequence.
Imports System.Runtime.CompilerServices


Public Module DataSetExtensions
	<Extension()> _
	Public Function AllRowsFromFirstTable(dataSet As System.Data.DataSet) As EnumerableRowCollection(Of System.Data.DataRow)
		Return dataSet.Tables(0).AsEnumerable()
	End Function
End Module
