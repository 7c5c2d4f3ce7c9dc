' Returns TotalCalTaxAmt from the first data-table row matching a CSV number, after setting the
' shared report sheet to the source workbook's first worksheet.
Partial Public Class Frm_ExcelUtility

    Inherits System.Windows.Forms.Form

    Private Function LookupValueByKey(ByVal csvNo As Double) As Double
        Activation.AppStartup.ReportSheet = Activation.AppStartup.SourceWorkbook.Worksheets(1)
        Activation.AppStartup.ReportSheet.GetDataRange()
        Dim n15CAAmount As Double = 0
        Dim dr1() As DataRow
        dr1 = _dataTable.Select("CSVNo=" & CStr(csvNo))
        For Each row1 As DataRow In dr1
            ' Val gives 0 for blank text, and 0 is also returned when no row matches.
            n15CAAmount = Val("" & row1("TotalCalTaxAmt"))
            Exit For
        Next
        Return n15CAAmount
    End Function

End Class
