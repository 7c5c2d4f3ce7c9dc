' Copies fields from an in-memory record into one row of the workbook shown in
' SpreadsheetControl1, which becomes the shared AppStartup.SourceWorkbook. The target sheet and
' one column's content depend on AppStartup.DownloadUrl. Most fields are copied as they are.
' Numeric text goes through Val, dates through CDate, and three amounts are summed into two total
' columns. Red font marks duplicate matches and some link codes. _rowCount, _records and the
' AppStartup values must be set before the call.
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Spreadsheet
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Excel"

    ''' <summary>
    ''' Cells(row, column) uses zero-based indexes, so column 0 is the sheet's first column. The row
    ''' index comes from _rowCount.
    ''' </summary>
    Private Sub ExportRecords()

        ' All three variables start at 0. slno is not assigned here, so every read below uses
        ' _records(0).
        Dim rowid, intrw, slno As Double
        intrw = 2
        ' Stored on AppStartup so that other code sees the same workbook and sheet.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        If AppStartup.DownloadUrl = "TYPE_A" Then
            ' Worksheets(name) throws if the workbook has no sheet with that name.
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("Master")
        Else
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("Data")
        End If
        With AppStartup.SummarySheet
            ' rowid starts at 0, so it equals _rowCount. For example, _rowCount = 5 writes to the
            ' sixth row.
            rowid += _rowCount
            .Cells(CInt(rowid), 0).SetValue(_records(CInt(slno)).SerialCode)
            .Cells(CInt(rowid), 4).SetValue(_records(CInt(slno)).PartyId)
            .Cells(CInt(rowid), 28).SetValue(_records(CInt(slno)).Reference1)
            .Cells(CInt(rowid), 29).SetValue(_records(CInt(slno)).Reference2)
            .Cells(CInt(rowid), 31).SetValue(_records(CInt(slno)).Reference3)
            .Cells(CInt(rowid), 32).SetValue(_records(CInt(slno)).Reference4)
            .Cells(CInt(rowid), 33).SetValue(_records(CInt(slno)).Notes)
            ' Column 34 is written again further down with Reference6, and that later value is the
            ' one kept.
            .Cells(CInt(rowid), 34).SetValue(_records(CInt(slno)).Reference5)
            .Cells(CInt(rowid), 53).SetValue(_records(CInt(slno)).Category)
            .Cells(CInt(rowid), 3).SetValue(_records(CInt(slno)).Category)
            .Cells(CInt(rowid), 2).SetValue(_records(CInt(slno)).PartyName)
            .Cells(CInt(rowid), 1).SetValue(_records(CInt(slno)).PartyNumber)
            .Cells(CInt(rowid), 4).SetValue(_records(CInt(slno)).PartyId)
            ' Val reads the leading number in the text and gives 0 when there is none. For
            ' example, "1200.50" gives 1200.5 and "" gives 0.
            .Cells(CInt(rowid), 5).SetValue(Val(_records(CInt(slno)).Amount))
            .Cells(CInt(rowid), 6).SetValue(CDate(_records(CInt(slno)).EntryDate))
            .Cells(CInt(rowid), 7).SetValue(_records(CInt(slno)).Section)
            .Cells(CInt(rowid), 8).SetValue(Val(_records(CInt(slno)).PaidAmount))
            ' When DeductionDate is empty, EntryDate is used instead. CDate then throws if the
            ' chosen text is not a date.
            .Cells(CInt(rowid), 14).SetValue(CDate(IIf(Len(_records(CInt(slno)).DeductionDate) <= 0, _records(CInt(slno)).EntryDate, _records(CInt(slno)).DeductionDate)))
            .Cells(CInt(rowid), 15).SetValue(Val(_records(CInt(slno)).TaxableAmount))
            If AppStartup.DownloadUrl = "TYPE_B" Then
                ' For TYPE_B, a blank or whitespace-only CertificateNo is replaced by
                ' "DEFAULT_TEXT".
                .Cells(CInt(rowid), 9).SetValue(IIf(Len(Trim(_records(CInt(slno)).CertificateNo)) <= 0, "DEFAULT_TEXT", _records(CInt(slno)).CertificateNo))
            Else
                .Cells(CInt(rowid), 9).SetValue(_records(CInt(slno)).ChallanNo)
            End If
            .Cells(CInt(rowid), 16).SetValue(_records(CInt(slno)).Reason)
            .Cells(CInt(rowid), 17).SetValue(_records(CInt(slno)).Remark)
            .Cells(CInt(rowid), 18).SetValue(Val(_records(CInt(slno)).Rate))
            .Cells(CInt(rowid), 19).SetValue(_records(CInt(slno)).BankCode)
            .Cells(CInt(rowid), 12).SetValue(Val(_records(CInt(slno)).TaxAmount))
            .Cells(CInt(rowid), 11).SetValue(Val(_records(CInt(slno)).SurchargeAmount))
            .Cells(CInt(rowid), 10).SetValue(Val(_records(CInt(slno)).CessAmount))
            ' The total is tax plus surcharge plus cess. For example, "100", "10" and "4" give
            ' 114. Column 24 repeats the same sum.
            .Cells(CInt(rowid), 13).SetValue(Val(_records(CInt(slno)).TaxAmount) + Val(_records(CInt(slno)).SurchargeAmount) + Val(_records(CInt(slno)).CessAmount))
            .Cells(CInt(rowid), 20).SetValue(_records(CInt(slno)).DepositRef)
            .Cells(CInt(rowid), 21).SetValue(Val(_records(CInt(slno)).InterestAmount))
            .Cells(CInt(rowid), 22).SetValue(_records(CInt(slno)).Status)
            .Cells(CInt(rowid), 23).SetValue(_records(CInt(slno)).PartyName)
            .Cells(CInt(rowid), 24).SetValue(Val(_records(CInt(slno)).TaxAmount) + Val(_records(CInt(slno)).SurchargeAmount) + Val(_records(CInt(slno)).CessAmount))
            .Cells(CInt(rowid), 25).SetValue(Val(_records(CInt(slno)).TaxableAmount))
            .Cells(CInt(rowid), 54).SetValue(_records(CInt(slno)).ExtraField1)
            .Cells(CInt(rowid), 55).SetValue(_records(CInt(slno)).ExtraField2)
            .Cells(CInt(rowid), 56).SetValue(_records(CInt(slno)).ExtraField3)
            .Cells(CInt(rowid), 57).SetValue(_records(CInt(slno)).ExtraField4)
            .Cells(CInt(rowid), 42).SetValue(_records(CInt(slno)).ExtraField1)
            .Cells(CInt(rowid), 44).SetValue(_records(CInt(slno)).ExtraField3)
            .Cells(CInt(rowid), 34).SetValue(_records(CInt(slno)).Reference6)
            .Cells(CInt(rowid), 35).SetValue(_records(CInt(slno)).Reference7)
            .Cells(CInt(rowid), 30).SetValue(_records(CInt(slno)).Reference8)
            .Cells(CInt(rowid), 36).SetValue(_records(CInt(slno)).Reference9)
            ' These three amounts are written as stored, not passed through Val.
            .Cells(CInt(rowid), 37).SetValue(_records(CInt(slno)).CessAmount)
            .Cells(CInt(rowid), 38).SetValue(_records(CInt(slno)).SurchargeAmount)
            .Cells(CInt(rowid), 39).SetValue(_records(CInt(slno)).TaxAmount)
            .Cells(CInt(rowid), 49).SetValue(_records(CInt(slno)).Status)
            .Cells(CInt(rowid), 50).SetValue(_records(CInt(slno)).MatchCount)
            .Cells(CInt(rowid), 27).SetValue("")
            ' A MatchCount above 1 writes the warning in red in column 40. Otherwise the cell is
            ' cleared, which removes text left from an earlier export.
            If Val(_records(CInt(slno)).MatchCount) > 1 Then
                .Cells(CInt(rowid), 40).SetValue("WARNING_TEXT")
                .Cells(CInt(rowid), 40).Font.Color = Color.Red
            Else
                .Cells(CInt(rowid), 40).SetValue("")
            End If
            Dim skipCheck As Boolean = False
            ' Newconsolfile is called again on the next line. And evaluates both sides, so it runs
            ' twice when the first call is true.
            If Newconsolfile() Then
                If Newconsolfile() And _records(CInt(slno)).LinkCode = "DEFAULT_TEXT" Then
                    .Cells(CInt(rowid), 2).Font.Color = Color.Red
                Else
                    ' Setting skipCheck means the MATCH_TEXT check below runs only when
                    ' Newconsolfile is false or LinkCode is "DEFAULT_TEXT".
                    skipCheck = True
                End If
            End If
            If Not skipCheck Then
                ' MatchCount is trimmed before this text compare, so surrounding spaces still
                ' match.
                If Trim(_records(CInt(slno)).MatchCount) = "MATCH_TEXT" Then
                    .Cells(CInt(rowid), 2).Font.Color = Color.Red
                End If
            End If
        End With
    End Sub

#End Region

End Class
