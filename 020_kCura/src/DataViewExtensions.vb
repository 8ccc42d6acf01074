' Gives the same first-table row sequence for a DataView by converting it to a DataSet.
Imports System.Runtime.CompilerServices


Public Module DataViewExtensions
	<Extension()> _
	Public Function AllRowsFromFirstTable(dataView As kCura.Data.DataView) As EnumerableRowCollection(Of System.Data.DataRow)
		Return dataView.ToDataSet().Tables(0).AsEnumerable()
	End Function
End Module
