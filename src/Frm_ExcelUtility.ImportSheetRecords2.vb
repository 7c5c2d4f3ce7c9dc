' Reads rows from a named worksheet in SpreadsheetControl1 into the _rows array, keeping only rows
' whose upper-cased column 27 text matches one of three values from StringDecoder.ReadString. Each
' kept row fills one element from fixed column positions. RecordIndex is both the next free slot
' and, after the loop, the count of kept rows. InitiateSalaryType runs before the sheet is read,
' and the wait message is closed on success and on failure.
Imports MySql.Data.MySqlClient
Imports WatiN.Core
Imports System.Web.Services.Protocols
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Commands
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ImportSheetRecords2()
        Try
            ' Resetting to zero and sizing _rows to one element discards any earlier import. If no
            ' row matches, _rows still holds one default element while RecordIndex stays 0, so
            ' callers should go by RecordIndex.
            RecordIndex = 0
            ReDim _rows(RecordIndex)
            InitiateSalaryType()
            AppStartup.ArchiveSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29700))
            Dim i, bottomRow As Integer
            ' BottomRowIndex is zero-based, and LastRow keeps it for use elsewhere on the form.
            bottomRow = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex
            LastRow = bottomRow
            AppStartup.WriteLog(StringDecoder.ReadString(69240), StringDecoder.ReadString(51845), StringDecoder.ReadString(69301))
            ' Index 2 is the third sheet row, so the first two rows are skipped.
            For i = 2 To bottomRow
                ' The first row whose column 3 text is blank or whitespace ends the import, even
                ' if data rows follow.
                If Trim(AppStartup.ArchiveSheet.Cells(i, 3).DisplayText.ToString()) = "" Then Exit For
                AppStartup.ShowWaitMessage(StringDecoder.ReadString(36902) & bottomRow & StringDecoder.ReadString(35228) & RecordIndex)
                If AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToUpper() = StringDecoder.ReadString(28199).ToUpper() Or AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToUpper() = StringDecoder.ReadString(50190) Or AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToUpper() = StringDecoder.ReadString(60194).ToUpper() Then
                    ' Grows the array by one slot per kept row while preserving earlier records.
                    ' The first kept row reuses the slot made at the start.
                    ReDim Preserve _rows(RecordIndex)
                    With _rows(RecordIndex)
                        .SalaryAccountNO = AppStartup.ArchiveSheet.Cells(i, 0).DisplayText.ToString()
                        .InstitutionName = AppStartup.ArchiveSheet.Cells(i, 1).DisplayText.ToString()
                        .DeductorName = AppStartup.ArchiveSheet.Cells(i, 2).DisplayText.ToString()
                        .DeducCode = StripDisallowedChars(AppStartup.ArchiveSheet.Cells(i, 3).DisplayText.ToString())
                        .Period = AppStartup.ArchiveSheet.Cells(i, 4).DisplayText.ToString()
                        .verification = AppStartup.ArchiveSheet.Cells(i, 5).DisplayText.ToString()
                        .totalTP = AppStartup.ArchiveSheet.Cells(i, 6).DisplayText.ToString()
                        .totalTP1 = AppStartup.ArchiveSheet.Cells(i, 7).DisplayText.ToString()
                        .CHQNo = AppStartup.ArchiveSheet.Cells(i, 8).DisplayText.ToString()
                        .PayMode = AppStartup.ArchiveSheet.Cells(i, 9).DisplayText.ToString()

                        ' Val reads the leading number of each text and gives 0 for blank text.
                        ' For example, "100" and "50.5" give 150.5, and "" with "20" gives 20.
                        .TelePayamount = Val(_rows(RecordIndex).CHQNo) + Val(_rows(RecordIndex).PayMode)
                        .Column11 = AppStartup.ArchiveSheet.Cells(i, 11).DisplayText.ToString()
                        .Column12 = AppStartup.ArchiveSheet.Cells(i, 12).DisplayText.ToString()
                        .Column13 = AppStartup.ArchiveSheet.Cells(i, 13).DisplayText.ToString()
                        .Column14 = AppStartup.ArchiveSheet.Cells(i, 14).DisplayText.ToString()
                        .Column15 = AppStartup.ArchiveSheet.Cells(i, 15).DisplayText.ToString()
                        .Column16 = AppStartup.ArchiveSheet.Cells(i, 16).DisplayText.ToString()
                        .Column17 = AppStartup.ArchiveSheet.Cells(i, 17).DisplayText.ToString()
                        .PayCode = AppStartup.ArchiveSheet.Cells(i, 18).DisplayText.ToString()
                        .Interest = AppStartup.ArchiveSheet.Cells(i, 19).DisplayText.ToString()
                        .Interest1 = AppStartup.ArchiveSheet.Cells(i, 20).DisplayText.ToString()
                        .Interest2 = AppStartup.ArchiveSheet.Cells(i, 21).DisplayText.ToString()
                        .Interest3 = AppStartup.ArchiveSheet.Cells(i, 22).DisplayText.ToString()
                        .LateCutee = AppStartup.ArchiveSheet.Cells(i, 23).DisplayText.ToString()
                        .TransactionAmount = AppStartup.ArchiveSheet.Cells(i, 24).DisplayText.ToString()
                        ' Both amounts come from the same cell, column 24.
                        .ConsiderAmount = AppStartup.ArchiveSheet.Cells(i, 24).DisplayText.ToString()
                        .SourceType = AppStartup.ArchiveSheet.Cells(i, 25).DisplayText.ToString()
                        .TelepayNo = AppStartup.ArchiveSheet.Cells(i, 26).DisplayText.ToString()
                        ' Column 27 is tested again to choose the CreditBranch value. If no branch
                        ' matches, CreditBranch keeps its default.
                        If AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToString().ToUpper() = StringDecoder.ReadString(28199).ToUpper() Then
                            .CreditBranch = StringDecoder.ReadString(34671)
                        ElseIf AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToString().ToUpper() = StringDecoder.ReadString(50190) Then
                            .CreditBranch = StringDecoder.ReadString(34644)
                        ElseIf AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToString().ToUpper() = StringDecoder.ReadString(25585).ToUpper() Then
                            _rows(RecordIndex).CreditBranch = StringDecoder.ReadString(67057)

                        End If
                        .Salarynumber = AppStartup.ArchiveSheet.Cells(i, 49).DisplayText.ToString()
                    End With
                    ' Only kept rows advance the index, so skipped rows leave no gaps in _rows.
                    RecordIndex = RecordIndex + 1
                End If
            Next i
            AppStartup.CloseWaitMessage()
        Catch ex As Exception
            ' Records read before the error stay in _rows, counted by RecordIndex. The error is
            ' shown and logged with the form name.
            MsgBox(ex.Message.ToString)
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(69301))
            AppStartup.CloseWaitMessage()
        End Try

    End Sub

End Class
