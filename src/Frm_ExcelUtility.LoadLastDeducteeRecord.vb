' Loads one deductee row from a named worksheet of the spreadsheet control into the shared
' AppStartup batch state. A first scan from zero-based row 3 finds where the data block ends and
' takes a serial number from column 0 near that end into AppStartup.ErrorCount. A second scan from
' the same row copies the first row whose column 0 value equals that serial into
' AppStartup.BatchItems, with _recordIndex as the write position. AppStartup.ReportSheet is set
' first and read by both scans.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub LoadLastDeducteeRecord()
        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets.Item(StringDecoder.ReadString(29510))
        ' Both scans are bounded by BottomRowIndex of the used data range, which is zero-based
        ' like the row indexes passed to Cells.Item.
        Dim range As DevExpress.Spreadsheet.Range = AppStartup.ReportSheet.GetDataRange
        Dim rowIndex As Double
        ' Resetting _recordIndex puts the loaded row in slot 0; it only rises after a match.
        _recordIndex = 0
        ' Rows 0 to 2 are skipped in both scans. If BottomRowIndex is below 3 the body never runs
        ' and AppStartup.ErrorCount keeps its earlier value.
        For rowIndex = 3 To range.BottomRowIndex
            ' The block ends at the first row that has a blank column 0 or the decoded marker in
            ' column 1, or at the last used row, whichever comes first.
            If Trim(AppStartup.ReportSheet.Cells.Item(rowIndex, 0).DisplayText) = "" Or Trim(AppStartup.ReportSheet.Cells.Item(rowIndex, 1).DisplayText) = StringDecoder.ReadString(51556) Or rowIndex = range.BottomRowIndex Then
                ' A last used row that is neither blank nor marked belongs to the block, so the
                ' stop is taken as the row below it.
                Dim stopRow As Double = rowIndex
                ' For example, if the last used row is index 20 and it is filled and unmarked,
                ' stopRow becomes 21, so rows 20 and 19 are the ones checked below.
                If rowIndex = range.BottomRowIndex AndAlso Trim(AppStartup.ReportSheet.Cells.Item(rowIndex, 0).DisplayText) <> "" AndAlso Trim(AppStartup.ReportSheet.Cells.Item(rowIndex, 1).DisplayText) <> StringDecoder.ReadString(51556) Then
                    stopRow = rowIndex + 1
                End If
                ' When the row above the stop has the column 31 marker, that row's serial is taken.
                ' Otherwise the serial from two rows up is used.
                If Trim(AppStartup.ReportSheet.Cells.Item(stopRow - 1, 31).DisplayText) = StringDecoder.ReadString(29800) Then
                    ' Val gives 0 for text that does not start with a number, and a 0 here makes
                    ' the second scan be skipped.
                    AppStartup.ErrorCount = Val(AppStartup.ReportSheet.Cells.Item(stopRow - 1, 0).DisplayText)
                Else
                    ' Example: a blank column 0 at row 10, with no marker in row 9, takes the
                    ' serial from row 8.
                    AppStartup.ErrorCount = Val(AppStartup.ReportSheet.Cells.Item(stopRow - 2, 0).DisplayText)
                End If
                Exit For
            End If
        Next
        ' A zero serial loads nothing and leaves BatchItems as it was.
        If AppStartup.ErrorCount <> 0 Then
            For rowIndex = 3 To range.BottomRowIndex
                ' The scan stops at the first row whose column 1 is empty, so a matching row below
                ' such a gap is never reached.
                If AppStartup.ReportSheet.Cells.Item(rowIndex, 1).DisplayText = "" Then  'if Name then Exit
                    Exit For
                End If
                ' The resize runs before the match test. Because _recordIndex stays 0 until a
                ' match, the array keeps one slot, and slot 0 keeps its old contents if no row
                ' matches.
                ReDim Preserve AppStartup.BatchItems(_recordIndex)
                ' Only the first row whose column 0 value equals the serial is copied. The Exit
                ' For below ends the scan after it.
                If Val(AppStartup.ReportSheet.Cells.Item(rowIndex, 0).DisplayText) = AppStartup.ErrorCount Then
                    With AppStartup.BatchItems(_recordIndex)
                        .DetailOfTds = Val(AppStartup.ReportSheet.Cells.Item(rowIndex, 0).DisplayText)
                        .Name = AppStartup.ReportSheet.Cells.Item(rowIndex, 1).DisplayText
                        .TypeOfPayment = AppStartup.ReportSheet.Cells.Item(rowIndex, 2).DisplayText
                        .DeducteePan = AppStartup.ReportSheet.Cells.Item(rowIndex, 3).DisplayText
                        .DateOfDeduction = AppStartup.ReportSheet.Cells.Item(rowIndex, 4).DisplayText
                        .RatDeduction = AppStartup.ReportSheet.Cells.Item(rowIndex, 5).DisplayText
                        .AmtOfPayment = AppStartup.ReportSheet.Cells.Item(rowIndex, 6).DisplayText
                        .AmtOfDeduction = AppStartup.ReportSheet.Cells.Item(rowIndex, 7).DisplayText
                        .NatOfTransaction = AppStartup.ReportSheet.Cells.Item(rowIndex, 8).DisplayText
                        .Remarks = AppStartup.ReportSheet.Cells.Item(rowIndex, 9).DisplayText
                        .DateOfTDS = AppStartup.ReportSheet.Cells.Item(rowIndex, 10).DisplayText
                        .SectionCode = AppStartup.ReportSheet.Cells.Item(rowIndex, 11).DisplayText
                        .DtPayRetCmpl = AppStartup.ReportSheet.Cells.Item(rowIndex, 12).DisplayText
                        .DeducteebookCode = AppStartup.ReportSheet.Cells.Item(rowIndex, 13).DisplayText
                        .DeducteeCountryCode = AppStartup.ReportSheet.Cells.Item(rowIndex, 14).DisplayText
                        .ShortfallDate = AppStartup.ReportSheet.Cells.Item(rowIndex, 15).DisplayText
                        .CertDate = AppStartup.ReportSheet.Cells.Item(rowIndex, 16).DisplayText
                        .CertNo = AppStartup.ReportSheet.Cells.Item(rowIndex, 17).DisplayText
                        .BsrCode = AppStartup.ReportSheet.Cells.Item(rowIndex, 18).DisplayText
                        .BookIdenNo = AppStartup.ReportSheet.Cells.Item(rowIndex, 19).DisplayText
                        .ClidRef = AppStartup.ReportSheet.Cells.Item(rowIndex, 20).DisplayText
                        ' This field and the next one, along with StatementBookType, come from
                        ' fixed decoded strings, not from cells.
                        .DeducterRegNo = StringDecoder.ReadString(1013)
                        .TanApplyCertPanList = StringDecoder.ReadString(1013)
                        ' Columns 29 to 45 and column 48 are not read. Columns 49, 46 and 47, and
                        ' then 21 and 22, are taken out of column order.
                        .L_Higher14ADetail = AppStartup.ReportSheet.Cells.Item(rowIndex, 23).DisplayText
                        .CertNoAsy = AppStartup.ReportSheet.Cells.Item(rowIndex, 24).DisplayText
                        .CertDtAsy = AppStartup.ReportSheet.Cells.Item(rowIndex, 25).DisplayText
                        .TinCardNo = AppStartup.ReportSheet.Cells.Item(rowIndex, 26).DisplayText
                        .TinCardNoFinYear = AppStartup.ReportSheet.Cells.Item(rowIndex, 27).DisplayText
                        .RefNo = AppStartup.ReportSheet.Cells.Item(rowIndex, 28).DisplayText
                        .StatementBookType = StringDecoder.ReadString(82885)
                        .NilDeclFormNum = AppStartup.ReportSheet.Cells.Item(rowIndex, 49).DisplayText
                        ' IndvdlHufEntinto is stored through Val, so blank or non-numeric text
                        ' becomes 0.
                        .IndvdlHufEntinto = Val(AppStartup.ReportSheet.Cells.Item(rowIndex, 46).DisplayText)
                        .DtdBook = AppStartup.ReportSheet.Cells.Item(rowIndex, 47).DisplayText
                        .AmtPayCredit = AppStartup.ReportSheet.Cells.Item(rowIndex, 21).DisplayText
                        .TdsDepositeClBal = AppStartup.ReportSheet.Cells.Item(rowIndex, 22).DisplayText
                    End With
                    ' After this step _recordIndex is 1, the number of rows loaded.
                    _recordIndex = _recordIndex + 1
                    Exit For
                End If
            Next
        End If
    End Sub
End Class
