' Runs validation over one worksheet of the document shown in SpreadsheetControl1, chosen by a
' decoded sheet name. Each data row is checked column by column, and failing cells are painted red
' or otherwise coloured. Errors are reported through AddErrorListItem and column helpers such as
' CheckAmountroundoff, HighlightCellIfLong and ValidateRow. A first pass counts filled rows,
' giving the upper bound for serial numbers. A guard on column 1 can stop the run before any
' checks. The main pass reads each row's status from column 29 and sets the AppStartup upload and
' cancel flags. It then runs the per-column checks only for rows whose status matches one of two
' decoded values. RunningTotal and RowCount are shared with the rest of the class and are reset
' here.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "TDS Checking "

    Private Sub ProcessChallanSheet()
        Dim Introw As Double = 2
        Dim colNo As Double = 1
        ' Both counters start from zero on every run so a repeated check does not carry totals
        ' over. RunningTotal sums column 8 and RowCount counts the rows walked by the main loop.
        RunningTotal = 0
        RowCount = 0
        ' The sheet comes from the live control document, so the fill colours and values set below
        ' change what the user sees.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
        Dim CellValue As String
        Dim ColIndex As Integer
        ' BottomRowIndex is zero-based and marks the last used row of the sheet, not the last
        ' filled data row.
        Dim DataRange As DevExpress.Spreadsheet.Range = AppStartup.ReportSheet.GetDataRange()
        Dim CountOfTotalRows As Integer = 0
        Dim IntNoOfUsedRow As Integer

        ' Row indexes are zero-based, so data starts at index 3, the fourth worksheet row.
        ' Counting stops at the first row where columns 0, 2 and 3 are all blank. For example,
        ' filled rows 3 to 7 with row 8 blank give CountOfTotalRows = 5.
        For Introw = 3 To DataRange.BottomRowIndex
            If Trim(AppStartup.ReportSheet.Cells(Introw, 0).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(Introw, 2).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(Introw, 3).DisplayText.ToString) = "" Then
                Exit For
            End If
            CountOfTotalRows = CountOfTotalRows + 1
        Next

        ' This bound limits the main loop and is also compared in the column 17 case.
        IntNoOfUsedRow = DataRange.BottomRowIndex

        ' Cell (4,1) blank with (5,1) filled triggers the guard. It writes a decoded message into
        ' (4,1), paints columns 0 to 4 of that row red, and leaves before the main pass and both
        ' log entries.
        If Trim(AppStartup.ReportSheet.Cells(4, 1).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(5, 1).DisplayText.ToString) <> "" Then
            AppStartup.ReportSheet.Cells(4, 1).Value = StringDecoder.ReadString(51928)
            For ColIndex = 0 To 4
                AppStartup.TaxRate = Introw - 4
                AppStartup.ReportSheet.Cells(4, ColIndex).FillColor = Color.Red
            Next
            Exit Sub
        End If

        Try
            ' This log entry opens the main pass. The matching entry after the Try is reached on
            ' normal completion or after the Catch, but not after any Exit Sub.
            AppStartup.WriteLog(StringDecoder.ReadString(51959), StringDecoder.ReadString(52074), StringDecoder.ReadString(51864))
            ' The loop ends at the first row with columns 0 and 1 both blank. The check below also
            ' ends it at the first row with column 0 blank.
            For Introw = 3 To IntNoOfUsedRow
                If Trim(AppStartup.ReportSheet.Cells(Introw, 0).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(Introw, 1).DisplayText.ToString) = "" Then
                    Exit For
                End If
                ' Holds the number of data rows before the current one. For example, row index 7
                ' gives 4.
                AppStartup.TaxRate = Introw - 3
                If Trim(AppStartup.ReportSheet.Cells(Introw, 0).DisplayText.ToString) = "" Then
                    AppStartup.TaxRate = Introw - 3
                    Exit For
                End If

                ' Column 29 holds the row status. It is read once per row and reused by every
                ' column case, and the column 14 and column 29 cases re-read it.
                CellValue = AppStartup.ReportSheet.Cells(Introw, 29).DisplayText.ToString

                ' Both flags only move from False to True here, so a single matching row anywhere
                ' in the sheet is enough to set each one.
                If Not AppStartup.IsUploading Then
                    If UCase(Trim(CellValue)) = UCase(StringDecoder.ReadString(28448)) Then
                        AppStartup.IsUploading = True
                    End If
                End If

                If Not AppStartup.IsCancelled Then
                    If UCase(Trim(CellValue)) = UCase(StringDecoder.ReadString(28087)) Then
                        AppStartup.IsCancelled = True
                    End If
                End If

                ' The status test inside this loop is the same for every column of a row. A row
                ' whose status matches neither value gets no fill reset and no checks, but it
                ' still counts in RowCount.
                For colNo = 0 To 29
                    If UCase(Trim(CellValue)) = StringDecoder.ReadString(50190) Or UCase(Trim(CellValue)) = StringDecoder.ReadString(52093) Then
                        ' Each checked cell is first painted white, clearing an earlier red mark,
                        ' before its column case may repaint it.
                        AppStartup.ReportSheet.Cells(Introw, colNo).FillColor = System.Drawing.Color.White
                        Select Case colNo
                            Case 0
                                _cellText = AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString
                                ' A serial in column 0 may not exceed the filled-row count from
                                ' the first pass. Non-numeric text gives Val = 0 and passes this
                                ' test. For example, with 5 rows counted, serial 6 is marked red
                                ' and the method exits at once, leaving later rows unchecked.
                                If Val(_cellText) > CountOfTotalRows Then
                                    AppStartup.ReportSheet.Cells(Introw, colNo).FillColor = System.Drawing.Color.Red
                                    ' The error entry gets the sheet name, the one-based row
                                    ' number, the cell text, a decoded message, the cell A1
                                    ' reference and a second decoded value.
                                    AddErrorListItem(StringDecoder.ReadString(29510), Introw + 1, (AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString), StringDecoder.ReadString(51622), AppStartup.ReportSheet.Cells(Introw, colNo).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                    Exit Sub
                                ElseIf _cellText = "" Then
                                    AppStartup.ReportSheet.Cells(Introw, colNo).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(29510), Introw + 1, (AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString), StringDecoder.ReadString(51622), AppStartup.ReportSheet.Cells(Introw, colNo).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                    Exit Sub
                                End If
                            Case 1
                                ' Val reads the leading number of VersionText. For example, "2012"
                                ' runs the column 1 check and upper-cases the cell, while "2013"
                                ' skips both.
                                If Val(AppStartup.VersionText) <= 2012 Then
                                    ValidateCellCode(Introw, colNo)
                                    AppStartup.ReportSheet.Cells(Introw, colNo).SetValue(Trim(AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString).ToUpper)
                                End If
                            ' Each of columns 2 to 7 goes through the same CheckAmountroundoff
                            ' call with its own row and column.
                            Case 2, 3, 4, 5, 6, 7
                                If colNo = 2 Then
                                    CheckAmountroundoff(Introw, colNo)
                                ElseIf colNo = 3 Then
                                    CheckAmountroundoff(Introw, colNo)
                                ElseIf colNo = 4 Then
                                    CheckAmountroundoff(Introw, colNo)
                                ElseIf colNo = 5 Then
                                    CheckAmountroundoff(Introw, colNo)
                                ElseIf colNo = 6 Then
                                    CheckAmountroundoff(Introw, colNo)
                                ElseIf colNo = 7 Then
                                    CheckAmountroundoff(Introw, colNo)
                                End If

                            Case 8 'Total Amount paid/credited Challan
                                ' The amount is checked, WriteRowTotal runs, and then the cell
                                ' text is added to RunningTotal. A blank cell adds Val("") = 0.
                                CheckAmountChallan(Introw, colNo)
                                WriteRowTotal(Introw, colNo)
                                RunningTotal = RunningTotal + Val(AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString & "")

                            Case 9
                            Case 10
                                ' Column 10 is strictly checked only when column 12 matches a
                                ' decoded value and the status matches the first status value. In
                                ' that case a blank column 10 beside a filled column 13 is an
                                ' error when the version is above 2009. Every other path gets the
                                ' HighlightCellIfLong check instead.
                                If Trim(AppStartup.ReportSheet.Cells(Introw, 12).DisplayText.ToString) = StringDecoder.ReadString(958) Then
                                    If UCase(Trim(CellValue)) = StringDecoder.ReadString(50190) Then
                                        AppStartup.ReportSheet.Cells(Introw, colNo).FillColor = System.Drawing.Color.White
                                        If Trim(AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(Introw, 13).DisplayText.ToString) <> "" Then
                                            If Val(AppStartup.VersionText) > 2009 Then
                                                AppStartup.ReportSheet.Cells(Introw, colNo).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29510), Introw + 1, (AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString), StringDecoder.ReadString(51692), AppStartup.ReportSheet.Cells(Introw, colNo).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                            End If
                                        Else
                                            HighlightCellIfLong(Introw, colNo)
                                        End If
                                    Else
                                        HighlightCellIfLong(Introw, colNo)
                                    End If
                                Else
                                    HighlightCellIfLong(Introw, colNo)
                                End If

                            Case 11
                                ' MarkFutureDate runs for every checked row. CheckDate runs only
                                ' when column 8 holds a positive amount and the date cell is not
                                ' empty.
                                MarkFutureDate(Introw, colNo)
                                If ((Val(Trim(AppStartup.ReportSheet.Cells(Introw, 8).DisplayText.ToString)) > 0) And (AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString <> "")) Then
                                    Call CheckDate(Introw, colNo)
                                End If
                            Case 12
                                ' ValidateCell is skipped only when columns 2 and 8 both read as 0
                                ' and column 2 is empty. For example, column 2 blank with column 8
                                ' "0" is skipped, while column 2 blank with column 8 "500" is
                                ' checked.
                                If Not ((Val(AppStartup.ReportSheet.Cells(Introw, 2).DisplayText.ToString) = 0 And Val(AppStartup.ReportSheet.Cells(Introw, 8).DisplayText.ToString) = 0) And (AppStartup.ReportSheet.Cells(Introw, 2).DisplayText.ToString = "")) Then
                                    Call ValidateCell(Introw, colNo)
                                End If
                            Case 13, 14
                                If colNo = 13 Then
                                ElseIf colNo = 14 Then
                                    ' The column 14 rule depends on status and column 12. With the
                                    ' first status and a matching column 12, a blank column 14 is
                                    ' an error from version 2009. With any other status and a
                                    ' non-matching column 12, a filled column 14 is an error from
                                    ' version 2011. CDbl throws on non-numeric VersionText, which
                                    ' lands in the Catch.
                                    CellValue = AppStartup.ReportSheet.Cells(Introw, 29).DisplayText.ToString
                                    If UCase(Trim(CellValue)) = StringDecoder.ReadString(50190) Then
                                        If Trim(AppStartup.ReportSheet.Cells(Introw, 12).DisplayText.ToString) = StringDecoder.ReadString(958) Then
                                            If Trim(AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString) = "" Then
                                                If CDbl(AppStartup.VersionText) >= 2009 Then
                                                    AppStartup.ReportSheet.Cells(Introw, 14).FillColor = System.Drawing.Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(29510), Introw + 1, (AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString), StringDecoder.ReadString(51725), AppStartup.ReportSheet.Cells(Introw, 14).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        End If
                                    Else
                                        If Trim(AppStartup.ReportSheet.Cells(Introw, 12).DisplayText.ToString) <> StringDecoder.ReadString(958) Then
                                            If Trim(AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString) <> "" Then
                                                If CDbl(AppStartup.VersionText) >= 2011 Then
                                                    AppStartup.ReportSheet.Cells(Introw, 14).FillColor = System.Drawing.Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(29510), Introw + 1, (AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString), StringDecoder.ReadString(51725), AppStartup.ReportSheet.Cells(Introw, 14).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' ValidateRow runs for both column 13 and column 14 of the row.
                                ValidateRow(Introw, colNo)

                            Case 15
                            Case 16
                                If TextHelper.ToText(AppStartup.ReportSheet.Cells(Introw, 16).Value) = "" Then
                                End If
                            Case 17
                                If CDbl(AppStartup.VersionText) > 2012 And Val(Introw - 3) = IntNoOfUsedRow - 3 Then
                                End If
                            Case 18
                            Case 19, 20
                            Case 21
                                Dim OLmmm As Integer = AppStartup.ReportSheet.Cells(Introw, 31).DisplayText.ToString = StringDecoder.ReadString(29800)
                                ' A column 21 value equal to a decoded value sets
                                ' IsChallanInterestBlank, and the flag is not cleared here.
                                If AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString = StringDecoder.ReadString(29794) Then
                                    IsChallanInterestBlank = True
                                End If
                                ' The two cells are compared numerically. For example, column 21 =
                                ' 100 against column 5 = 150 sets IsInterestAmtMismatch, paints
                                ' the cell red and asks the user. The wait message is closed first
                                ' so the prompt is visible. Yes continues the scan; No leaves the
                                ' method without the closing log.
                                If Val(AppStartup.ReportSheet.Cells(Introw, colNo).DisplayText.ToString) < Val(AppStartup.ReportSheet.Cells(Introw, 5).DisplayText.ToString) Then
                                    IsInterestAmtMismatch = True
                                    AppStartup.ReportSheet.Cells(Introw, 21).FillColor = System.Drawing.Color.Red
                                    AppStartup.CloseWaitMessage()

                                    ' colNo + 1 and Introw + 1 give one-based column and row
                                    ' numbers in the message.
                                    If MsgBox(StringDecoder.ReadString(52106) & CStr(colNo + 1) & StringDecoder.ReadString(52185) & CStr(Introw + 1) & StringDecoder.ReadString(52210), MsgBoxStyle.YesNo + MsgBoxStyle.Information) = vbNo Then
                                        Exit Sub
                                    End If
                                End If

                            Case 22
                                ' CInt on column 0 throws for non-numeric text, which is caught
                                ' below. The block acts only for serials accepted by
                                ' ContainsChallanSerial with a positive amount in column 6. Amt
                                ' sums columns 2, 3 and 4.
                                If ContainsChallanSerial(CInt(AppStartup.ReportSheet.Cells(Introw, 0).DisplayText.ToString)) Then
                                    Dim principleAmt As Double = Val(AppStartup.ReportSheet.Cells(Introw, 6).DisplayText.ToString)
                                    If Val(principleAmt) > 0 Then
                                        Dim Amt As Double = Val(AppStartup.ReportSheet.Cells(Introw, 2).DisplayText.ToString) + Val(AppStartup.ReportSheet.Cells(Introw, 3).DisplayText.ToString) + Val(AppStartup.ReportSheet.Cells(Introw, 4).DisplayText.ToString)
                                        Dim mp As Double
                                        Dim difference As Double
                                        If UCase(Trim(CellValue)) = StringDecoder.ReadString(50190) Then
                                            If Val(Amt) >= Val(mp) Then
                                            ElseIf Val(Amt) <= Val(mp) Then
                                                difference = Val(mp) - Val(Amt)
                                                If Val(mp) = Val(Amt) Then
                                                    difference = principleAmt
                                                Else
                                                    difference = principleAmt - difference
                                                End If

                                                If CDbl(AppStartup.VersionText) > 2011 And CDbl(AppStartup.VersionText) < 2013 Then
                                                    Dim PrepaidAmount As Double = Val(AppStartup.ReportSheet.Cells(Introw, 3).DisplayText.ToString)
                                                End If
                                                If difference < 0 Then
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            Case 23
                                ' Columns 23 and 24 share the HighlightOverflowCell check; column
                                ' 24 is additionally passed to IsBalanceNegative for rows not in
                                ' the first status.
                                HighlightOverflowCell(Introw, colNo)

                            Case 24
                                HighlightOverflowCell(Introw, colNo)
                                If UCase(Trim(CellValue)) <> StringDecoder.ReadString(50190) Then
                                    If IsBalanceNegative(Introw, colNo) Then
                                    End If
                                End If
                            Case 29
                                ' The highlight range is built from decoded pieces and the
                                ' one-based row number. Yellow marks rows whose status matches the
                                ' upload value, with a different range for each of two values in
                                ' column 47. Light green marks the cancelled status over the first
                                ' range.
                                Dim ChallanType As String = AppStartup.ReportSheet.Cells(Introw, 47).DisplayText
                                CellValue = AppStartup.ReportSheet.Cells(Introw, 29).DisplayText.ToString
                                Dim ChallanAggregate As String = StringDecoder.ReadString(34644) & CStr(Introw + 1) & StringDecoder.ReadString(49778) & CStr(Introw + 1)
                                If CellValue.Trim.ToUpper = StringDecoder.ReadString(28448).ToUpper And ChallanType = StringDecoder.ReadString(29815) Then
                                    AppStartup.ReportSheet.Range(ChallanAggregate).FillColor = Color.Yellow
                                ElseIf CellValue.Trim.ToUpper = StringDecoder.ReadString(28448).ToUpper And ChallanType = StringDecoder.ReadString(29797) Then
                                    ChallanAggregate = StringDecoder.ReadString(50081) & CStr(Introw + 1) & StringDecoder.ReadString(50084) & CStr(Introw + 1)
                                    AppStartup.ReportSheet.Range(ChallanAggregate).FillColor = Color.Yellow
                                ElseIf CellValue.Trim.ToUpper = StringDecoder.ReadString(28087).ToUpper Then
                                    AppStartup.ReportSheet.Range(ChallanAggregate).FillColor = Color.LightGreen
                                End If
                        End Select
                    End If
                Next

                ' Counts each row the column loop walked, whatever its status.
                RowCount = RowCount + 1
            Next
        Catch ex As Exception
            ' Shows the zero-based row and column where the failure happened, then the exception
            ' text. The remaining rows are left unchecked.
            MsgBox(StringDecoder.ReadString(34683) & CStr(Introw) & StringDecoder.ReadString(52267) & CStr(colNo))
            MsgBox(ex.Message.ToString)
            AppStartup.CloseWaitMessage()
        End Try
        ' Closing log entry paired with the one at the start of the Try.
        AppStartup.WriteLog(StringDecoder.ReadString(51786), StringDecoder.ReadString(52074), StringDecoder.ReadString(51864))
    End Sub

#End Region

End Class
