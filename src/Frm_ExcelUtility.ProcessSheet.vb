' Checks and normalises the data rows of one worksheet, picked by name from the spreadsheet
' control, marking bad cells red and recording them through AddErrorListItem. ProcessSheet first
' counts the filled rows from row index 3. It then either marks a problem at row index 4 and
' returns, or walks every row from index 3 down to the sheet's bottom row, handing columns 0 to 25
' to per-column checks. Results flow through AppStartup fields (ReportSheet, TaxRate, IsUploading,
' IsCancelled) and the form's RunningTotal and RowCount, which are zeroed on each call. A failing
' value in column 0 ends the pass at once, before the wait message is closed or the closing log is
' written.
Imports System.Drawing
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports MySql.Data
Imports System.Web
Imports WatiN.Core
Imports WatiN.Core.DialogHandlers

Imports System.Data.OleDb
Imports DevExpress
Imports Microsoft.VisualBasic.ApplicationServices
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Imports RegistrationCommn
Imports TracesCore.TracesClass
Imports TracesCore.clsDownload
Imports TracesCore.TracesWebsite

Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ProcessSheet()
        ' rowNo is shared by both row loops, and the early-return branch reads the value the
        ' counting loop left in it.
        Dim rowNo As Double = 2.0
        Dim colNo As Double = 1
        RunningTotal = 0
        RowCount = 0
        ' Every read and write in this method goes through AppStartup.ReportSheet, so it must
        ' point at the named sheet before any row is touched.
        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29510))
        Dim objRange As Range
        ' GetDataRange gives the used block; its zero-based BottomRowIndex bounds both row loops.
        objRange = AppStartup.ReportSheet.GetDataRange()
        Dim RowCnt As Integer = 0
        Dim p As Integer
        Dim limit As Double
        ' Counts rows until the first one whose columns 0, 2 and 3 are all blank. For example,
        ' filled rows 3 to 7 and a blank row 8 give RowCnt = 5 and leave rowNo = 8. With no blank
        ' row, rowNo ends one past the bottom row.
        For rowNo = 3.0 To objRange.BottomRowIndex.ToString()
            If Trim(AppStartup.ReportSheet.Cells(rowNo, 0).DisplayText.ToString()) = "" And Trim(AppStartup.ReportSheet.Cells(rowNo, 2).DisplayText.ToString()) = "" And Trim(AppStartup.ReportSheet.Cells(rowNo, 3).DisplayText.ToString()) = "" Then
                Exit For
            Else
                ' RowCnt becomes the largest number accepted in column 0.
                RowCnt = RowCnt + 1
            End If
        Next
        limit = objRange.BottomRowIndex
        ' Matches row index 4 (sheet row 5) having an empty column 0 while the row below has one
        ' filled.
        If Trim(AppStartup.ReportSheet.Cells(4, 0).DisplayText.ToString()) = "" And Trim(AppStartup.ReportSheet.Cells(5, 0).DisplayText.ToString()) <> "" Then
            AppStartup.ReportSheet.Cells(4, 1).Value = StringDecoder.ReadString(51928)
            ' rowNo still holds where the counting loop stopped: the first blank row, or one past the
            ' bottom row. For example, a first blank row at index 8 gives 8 - 4 = 4.
            AppStartup.TaxRate = rowNo - 4
            ' Paints columns 1 to 5 of that row red.
            For p = 1 To 5
                AppStartup.ReportSheet.Cells(4, p).FillColor = Color.Red
            Next
            ' Returns before CloseWaitMessage and the closing WriteLog.
            Exit Sub
        Else
            AppStartup.WriteLog(StringDecoder.ReadString(51959), StringDecoder.ReadString(52022), StringDecoder.ReadString(51864))
            ' The upper bound is the value saved before the branch, so both loops see the same
            ' bottom row.
            For rowNo = 3.0 To limit
                ' A row blank in columns 0 and 1 ends the pass without changing TaxRate, so
                ' TaxRate keeps the previous row's value. For example, processed rows 3 to 7 and a
                ' blank row 8 leave TaxRate = 4.
                If Trim(AppStartup.ReportSheet.Cells(rowNo, 0).DisplayText.ToString()) = "" And Trim(AppStartup.ReportSheet.Cells(rowNo, 1).DisplayText.ToString()) = "" Then
                    Exit For
                End If
                ' TaxRate holds how many rows came before this one: row 3 gives 0 and row 7 gives
                ' 4.
                AppStartup.TaxRate = rowNo - 3
                ' Unlike the test above, this exit does update TaxRate first, so a row 8 blank in
                ' columns 0 and 2 leaves TaxRate = 5.
                If Trim(AppStartup.ReportSheet.Cells(rowNo, 0).DisplayText.ToString()) = "" And Trim(AppStartup.ReportSheet.Cells(rowNo, 2).DisplayText.ToString()) = "" Then
                    AppStartup.TaxRate = rowNo - 3
                    Exit For
                End If

                ' The flag is read from column 29 or column 30, depending on
                ' AppStartup.DownloadUrl.
                Dim flagText As String
                If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                    flagText = AppStartup.ReportSheet.Cells(rowNo, 29).DisplayText.ToString()
                Else
                    flagText = AppStartup.ReportSheet.Cells(rowNo, 30).DisplayText.ToString()
                End If
                ' IsUploading and IsCancelled are only ever set here, never cleared. Once one row
                ' matches, the flag stays True for the remaining rows.
                If AppStartup.IsUploading = False Then
                    If UCase(Trim(flagText)) = UCase(StringDecoder.ReadString(28448)) Then
                        AppStartup.IsUploading = True
                    End If
                End If
                If AppStartup.IsCancelled = False Then
                    If UCase(Trim(flagText)) = UCase(StringDecoder.ReadString(28087)) Then
                        AppStartup.IsCancelled = True
                    End If
                End If

                ' Each checked cell is reset to white first, so red left from an earlier pass is
                ' cleared unless a check below paints it again.
                For colNo = 0 To 25
                    AppStartup.ReportSheet.Cells(rowNo, colNo).FillColor = Color.White
                    Select Case colNo
                        Case 0
                            _cellText = AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString()
                            ' Val reads only a leading number, and text with no digits gives 0.
                            ' With RowCnt = 5, "7" fails and "abc" passes.
                            If Val(_cellText) > RowCnt Then
                                AppStartup.ReportSheet.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(29510), rowNo + 1, AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString(), StringDecoder.ReadString(51622), AppStartup.ReportSheet.Cells(rowNo, colNo).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                                ' Leaving here skips the RowCount increment, CloseWaitMessage and
                                ' the closing log.
                                Exit Sub
                            ElseIf _cellText = "" Then
                                AppStartup.ReportSheet.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(29510), rowNo + 1, AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString(), StringDecoder.ReadString(51622), AppStartup.ReportSheet.Cells(rowNo, colNo).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                                Exit Sub
                            End If
                        Case 1
                            If AppStartup.VersionText <= StringDecoder.ReadString(34436) Then
                                ValidateCellCode(rowNo, colNo)
                                ' After ValidateCellCode, the column 1 text is written back
                                ' trimmed and upper-cased.
                                AppStartup.ReportSheet.Cells(rowNo, colNo).SetValue(Trim(AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString()).ToUpper)
                            End If
                        ' Columns 2 to 7 each go to CheckAmountroundoff with their own index.
                        Case 2, 3, 4, 5, 6, 7
                            If colNo = 2 Then
                                CheckAmountroundoff(rowNo, colNo)
                            ElseIf colNo = 3 Then
                                CheckAmountroundoff(rowNo, colNo)
                            ElseIf colNo = 4 Then
                                CheckAmountroundoff(rowNo, colNo)
                            ElseIf colNo = 5 Then
                                CheckAmountroundoff(rowNo, colNo)
                            ElseIf colNo = 6 Then
                                CheckAmountroundoff(rowNo, colNo)
                            ElseIf colNo = 7 Then
                                CheckAmountroundoff(rowNo, colNo)
                            End If
                        Case 8
                            CheckAmountChallan(rowNo, colNo)
                            WriteRowTotal(rowNo, colNo)

                            ' This runs after CheckAmountChallan and WriteRowTotal, so whatever
                            ' text the cell holds after them is added. Group separators are
                            ' removed before Val reads it, so "1,500" adds 1500.
                            RunningTotal = RunningTotal + Val(Replace(AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString(), System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator, ""))

                        ' Columns 9, 15 and 18 to 20 get only the white reset.
                        Case 9
                        Case 10
                            ' Whether column 10 may be empty depends on the text in column 12 of
                            ' the same row.
                            If Trim(AppStartup.ReportSheet.Cells(rowNo, 12).DisplayText.ToString()) = StringDecoder.ReadString(958) Then
                                If Trim(AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString()) = "" Then
                                    If AppStartup.VersionText >= StringDecoder.ReadString(51673) Then
                                        ' This report sets no red fill, so the cell keeps the
                                        ' white it was given at the top of the column loop.
                                        AddErrorListItem(StringDecoder.ReadString(29510), rowNo + 1, AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString(), StringDecoder.ReadString(51692), AppStartup.ReportSheet.Cells(rowNo, colNo).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                                    End If
                                Else
                                    HighlightCellIfLong(rowNo, colNo)
                                End If
                            Else
                                HighlightCellIfLong(rowNo, colNo)
                            End If
                        Case 11
                            MarkFutureDate(rowNo, colNo)
                            CheckDate(rowNo, colNo)
                        Case 12
                            ValidateCell(rowNo, colNo)
                        ' For column 14, when column 12 holds that text and VersionText is at
                        ' least 2011, an empty cell is painted red and reported. Column 13 goes
                        ' straight to ValidateRow.
                        Case 13, 14
                            If colNo <> 13 Then
                                If colNo = 14 Then
                                    If Trim(AppStartup.ReportSheet.Cells(rowNo, 12).DisplayText.ToString()) = StringDecoder.ReadString(958) Then
                                        If Trim(AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString()) = "" Then
                                            If AppStartup.VersionText >= 2011 Then
                                                AppStartup.ReportSheet.Cells(rowNo, 14).FillColor = Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29510), rowNo + 1, AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString(), StringDecoder.ReadString(51725), AppStartup.ReportSheet.Cells(rowNo, 14).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                                            End If
                                        End If
                                    End If
                                Else
                                    If Trim(AppStartup.ReportSheet.Cells(rowNo, 12).DisplayText.ToString()) <> StringDecoder.ReadString(958) Then
                                        If Trim(AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString()) <> "" Then
                                            If AppStartup.VersionText >= 2011 Then
                                                AppStartup.ReportSheet.Cells(rowNo, 14).FillColor = Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29510), rowNo + 1, AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString(), StringDecoder.ReadString(51725), AppStartup.ReportSheet.Cells(rowNo, 14).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' ValidateRow runs for both columns 13 and 14, whether or not an error
                            ' was reported above.
                            ValidateRow(rowNo, colNo)

                        Case 15
                        Case 16
                            ' A default text is written into column 16 when it is empty.
                            If TextHelper.ToText(AppStartup.ReportSheet.Cells(rowNo, 16).Value) = "" Then
                                AppStartup.ReportSheet.Cells(rowNo, 16).Value = StringDecoder.ReadString(42596)
                            End If
                        Case 17
                            If AppStartup.VersionText > 2012 And Val(rowNo - 3) = objRange.BottomRowIndex - 3 Then
                            End If
                        Case 18, 19, 20
                        Case 21
                            ' Column 21 is overwritten with the text of column 5.
                            AppStartup.ReportSheet.Cells(rowNo, colNo).Value = AppStartup.ReportSheet.Cells(rowNo, 5).Value.ToString
                        Case 22
                            ' Column 22 is recomputed on every pass. With VersionText strictly
                            ' between 2011 and 2013, it is the sum of columns 6 and 7 (100 and 50
                            ' give 150). Otherwise it is column 6 alone (100).
                            If AppStartup.VersionText > 2011 And AppStartup.VersionText < 2013 Then
                                AppStartup.ReportSheet.Cells(rowNo, colNo).Value = Val(AppStartup.ReportSheet.Cells(rowNo, 6).Value.ToString) + Val(AppStartup.ReportSheet.Cells(rowNo, 7).Value.ToString)
                            Else
                                AppStartup.ReportSheet.Cells(rowNo, colNo).Value = Val(AppStartup.ReportSheet.Cells(rowNo, 6).Value.ToString)
                            End If
                        Case 23
                            ' Columns 23 and 24 go through the same HighlightOverflowCell check.
                            HighlightOverflowCell(rowNo, colNo)
                        Case 24
                            HighlightOverflowCell(rowNo, colNo)
                        Case 25
                            ' Column 25 must be filled only when DownloadUrl matches and
                            ' VersionText is below 2013. An empty cell is reported but, unlike
                            ' column 0, does not stop the pass.
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                                If AppStartup.VersionText < 2013 Then
                                    If Trim(AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString()) = "" Then
                                        AppStartup.ReportSheet.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(29510), rowNo + 1, AppStartup.ReportSheet.Cells(rowNo, colNo).DisplayText.ToString(), StringDecoder.ReadString(52041), AppStartup.ReportSheet.Cells(rowNo, colNo).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                                    Else
                                        FlagInvalidCell(rowNo, colNo)

                                    End If
                                End If
                            End If
                    End Select
                Next
                ' Counts rows that ran through all 26 columns without an early return.
                RowCount = RowCount + 1
            Next
        End If

        ' Reached only when the row loop ends at its bound or at one of the blank-row tests.
        AppStartup.CloseWaitMessage()
        AppStartup.WriteLog(StringDecoder.ReadString(51786), StringDecoder.ReadString(52074), StringDecoder.ReadString(51864))
    End Sub
End Class
