Imports System.Data.SqlTypes

Namespace Utility
Public Class DecimalHelper

    ''' <summary>
    ''' Takes a decimal, scale, and precision and determines if the value fits
    ''' </summary>
    ''' <param name="decimalToTest">the decimal value to be tested</param>
    Public Shared Function DecimalFitsScaleAndPrecision(decimalToTest As Decimal, scale As Integer, precision As Integer) As Boolean
        Dim sqlNum As New System.Data.SqlTypes.SqlDecimal(decimalToTest)
        Dim attemptedStoredSqlNum As System.Data.SqlTypes.SqlDecimal
        Try
            ' This call takes precision before scale. Too many integer digits throws
            ' SqlTruncateException. Extra fractional digits are cut or rounded, so the comparison
            ' fails: 12.345 at scale 2 returns False.
            attemptedStoredSqlNum = SqlDecimal.ConvertToPrecScale(sqlNum, precision, scale)

            Return (sqlNum = attemptedStoredSqlNum).Value
        Catch ex As SqlTruncateException
            Return False
        End Try
    End Function
End Class
End Namespace
