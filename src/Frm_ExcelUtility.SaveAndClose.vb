' Fills and saves figures on a worksheet in the form's spreadsheet control, picked by a configured
' sheet name. Each worksheet routine reassigns the shared AppStartup.ReportSheet to that sheet. It
' then scans rows downward until column A is blank or column B equals a configured total marker,
' writing amounts into fixed columns. Saving records its outcome in _lastSaveSucceeded, and the
' close handler reads that flag to decide whether the process ends.
Imports DevExpress.Office.History
Imports DevExpress.Office.Services
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cleared at the start of each save and set only after SaveDocument returns without an
    ''' exception; btn_close_Click reads it right after calling btn_Save_Click.
    ''' </summary>
    Private _lastSaveSucceeded As Boolean

    Private Sub ResetTotalsRow()
        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(ReadConfigValue("IncStatement"))
        RowCount = 0
        RunningTotal = 0
        RowCount = 0
        ' The zero-based bottom index is used as a one-based A1 row number. With a bottom index of
        ' 50, Total is 47, so "A47" (zero-based row 46) is zeroed, four rows above the last used
        ' row.
        Dim Total = AppStartup.ReportSheet.GetDataRange.BottomRowIndex - 3

        AppStartup.ReportSheet.Range("A" & Total.ToString).Value = 0
    End Sub
    ''' <summary>
    ''' Writes the eight amounts into columns 17 to 24 of the first row whose trimmed, uppercased
    ''' column A text equals SoicalCode. SoicalCode itself is not trimmed or uppercased, so a
    ''' lowercase or padded code matches nothing. Later duplicate rows are left untouched.
    ''' </summary>
    Private Sub WriteMatchedRow(ByVal SoicalCode As String, ByVal RacketVisa As Double, ByVal RacketMasterCard As Double, ByVal CashVisa As Double, ByVal CashMasterCard As Double,
                                 ByVal Total As Double, ByVal BycrcardVisa As Double, ByVal BycrcardMasterCard As Double, ByVal BycrcardTotal As Double)
        Try

        Dim workbook As IWorkbook = SpreadsheetControl1.Document
        AppStartup.ReportSheet = workbook.Worksheets(ReadConfigValue("IncStatement"))

        Dim dataRange As Range = AppStartup.ReportSheet.GetDataRange()
        ' The scan starts at zero-based row 4. If the sheet has fewer rows, lastRow falls below 4
        ' and the loop body never runs.
        Dim lastRow As Integer = dataRange.BottomRowIndex - 2


        For i As Double = 4 To lastRow
            Dim iEmpId As String = UCase(Trim(AppStartup.ReportSheet.Cells(i, 0).DisplayText.ToString))
            Dim iType As String = UCase(Trim(AppStartup.ReportSheet.Cells(i, 1).DisplayText.ToString))
            ' VB's Or evaluates both sides. The scan stops at the first blank id or total-marker
            ' row, so matching rows below it are never reached.
            If iEmpId = "" Or iType = ReadConfigValue("GrossRecptTotal") Then
                Exit For
            Else
                If UCase(Trim(AppStartup.ReportSheet.Cells(i, 0).DisplayText.ToString)) = SoicalCode Then
                    AppStartup.ReportSheet.Cells(i, 17).Value = Val(RacketVisa)
                    AppStartup.ReportSheet.Cells(i, 18).Value = Val(RacketMasterCard)
                    AppStartup.ReportSheet.Cells(i, 19).Value = Val(CashVisa)
                    AppStartup.ReportSheet.Cells(i, 20).Value = Val(CashMasterCard)
                    AppStartup.ReportSheet.Cells(i, 21).Value = Val(Total)
                    AppStartup.ReportSheet.Cells(i, 22).Value = Val(BycrcardVisa)
                    AppStartup.ReportSheet.Cells(i, 23).Value = Val(BycrcardMasterCard)
                    AppStartup.ReportSheet.Cells(i, 24).Value = Val(BycrcardTotal)
                    Exit For
                End If
            End If
        Next
        Catch ex As Exception
            ' Errors are logged and swallowed, so the caller cannot tell whether a row was
            ' written.
            AppStartup.WriteLog(ex, Me.Name, "Error in Write Matched Row")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a filter per row by wrapping column A's text in two configured fragments, then
    ''' queries _deducteeTable with it. Unlike WriteMatchedRow, it scans from zero-based row 3 up to
    ''' the bottom row index.
    ''' </summary>
    Private Sub RecalculateRows()


        Try
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(ReadConfigValue("IncStatement"))
            For i As Double = 3 To AppStartup.ReportSheet.GetDataRange.BottomRowIndex
                Dim iEmpId As String = TextHelper.ToText(AppStartup.ReportSheet.Cells(i, 0).DisplayText)
                Dim iType As String = TextHelper.ToText(AppStartup.ReportSheet.Cells(i, 1).DisplayText)
                If iEmpId = "" Or iType = ReadConfigValue("GrossRecptTotal") Then
                    Exit For
                Else
                    _cellText = TextHelper.ToText(AppStartup.ReportSheet.Cells(i, 0).DisplayText)
                    Select Case True
                        Case AppStartup.DownloadUrl = ReadConfigValue("3FinYear")
                            ' DataTable.Select returns the matching rows, so Length is the match
                            ' count, 0 when none match.
                            AppStartup.ReportSheet.Cells(i, 16).Value = _deducteeTable.Select(ReadConfigValue("YrEnddate") + _cellText + ReadConfigValue("yerdtend")).Length
                            ' DataTable.Compute evaluates the configured aggregate over the same
                            ' filtered rows and returns DBNull when no rows match.
                            AppStartup.ReportSheet.Cells(i, 17).Value = TextHelper.ParseAmount(_deducteeTable.Compute(ReadConfigValue("VisaReceived"), ReadConfigValue("YrEnddate") + _cellText + ReadConfigValue("yerdtend")))
                            AppStartup.ReportSheet.Cells(i, 18).Value = TextHelper.ParseAmount(_deducteeTable.Compute(ReadConfigValue("MterCardhcvAmnt"), ReadConfigValue("YrEnddate") + _cellText + ReadConfigValue("yerdtend")))
                            AppStartup.ReportSheet.Cells(i, 19).Value = TextHelper.ParseAmount(_deducteeTable.Compute(ReadConfigValue("CashchargGsbsAmnt"), ReadConfigValue("YrEnddate") + _cellText + ReadConfigValue("yerdtend")))
                            AppStartup.ReportSheet.Cells(i, 22).Value = TextHelper.ParseAmount(_deducteeTable.Compute(ReadConfigValue("VisachargGsbsAmnt"), ReadConfigValue("YrEnddate") + _cellText + ReadConfigValue("yerdtend")))
                            AppStartup.ReportSheet.Cells(i, 23).Value = TextHelper.ParseAmount(_deducteeTable.Compute(ReadConfigValue("agriBalePaymtAmnt"), ReadConfigValue("YrEnddate") + _cellText + ReadConfigValue("yerdtend")))
                        Case Else
                            ' In this branch only the count is written, and it goes into column 17
                            ' rather than 16.
                            AppStartup.ReportSheet.Cells(i, 17).Value = _deducteeTable.Select(ReadConfigValue("YrEnddate") + _cellText + ReadConfigValue("yerdtend")).Length

                    End Select

                End If
            Next


        Catch ex As Exception

            AppStartup.WriteLog(ex, Me.Name, "Error in Create SpreadSheet")
        End Try
    End Sub

    Public Sub btn_close_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click, btn_close.Click
        Try
            ' Environment.Exit ends the process at once, without the form's closing events.
            If MsgBox("Save before exiting?", vbYesNo + vbInformation) = vbYes Then
                btn_Save_Click(sender, e)
                ' btn_Save_Click catches its own errors, so the process exits only when the save
                ' completed; answering No exits without saving.
                If _lastSaveSucceeded Then Environment.Exit(0)
            Else
                Environment.Exit(0)
            End If
        Catch ex As Exception
            ' Any exception is only shown, and the application keeps running.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Accepts only two four-character, nonzero halves joined by one hyphen, with the second
    ''' exactly one more than the first. "1234-1235" passes, while "1234-1236" and "1234" fail. Val
    ''' reads leading digits, so "12a4" counts as 12.
    ''' </summary>
    Private Function IsValidYearRange(ByVal strDate As String) As Boolean
        Dim arrDate() As String = strDate.Split("-")
        If arrDate.Length = 2 Then
            If arrDate(0).Length <> 4 Or arrDate(1).Length <> 4 Or Val(arrDate(0)) = 0 Or Val(arrDate(1)) = 0 Then
                Return False
            ElseIf Val(arrDate(0)) + 1 <> Val(arrDate(1)) Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same checks as IsValidYearRange.
    ''' </summary>
    Private Function IsValidYearRangeText(ByVal strDate As String) As Boolean
        Dim arrDate() As String = strDate.Split("-")
        If arrDate.Length = 2 Then
            If arrDate(0).Length <> 4 Or arrDate(1).Length <> 4 Or Val(arrDate(0)) = 0 Or Val(arrDate(1)) = 0 Then
                Return False
            ElseIf Val(arrDate(0)) + 1 <> Val(arrDate(1)) Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function
    Public Sub btn_Save_Click(sender As Object, e As EventArgs) Handles SaveExcelToolStripMenuItem.Click, btn_Save.Click
        ' Reset first, so a No answer or any exception leaves the flag False.
        _lastSaveSucceeded = False
        Try


            Dim resultD As String = MsgBox("Do you want to save?", vbYesNo + vbInformation)
            Application.DoEvents()
            If resultD <> vbNo Then


                AppStartup.ShowWaitMessage("C:\Temp_NAK")

                ' The Finally closes the wait message even when SaveDocument throws. The exception
                ' then reaches the outer Catch, so the flag stays False.
                Try
                    ' Xlsm is the macro-enabled workbook format.
                    SpreadsheetControl1.Document.SaveDocument(AppStartup.ActiveFilePath, DocumentFormat.Xlsm)
                Finally
                    AppStartup.CloseWaitMessage()
                End Try
                _lastSaveSucceeded = True
                MsgBox("Data Save succesfully...")
            End If

        Catch ex As Exception

            MsgBox(ex.Message.ToString)
        End Try
    End Sub

End Class
