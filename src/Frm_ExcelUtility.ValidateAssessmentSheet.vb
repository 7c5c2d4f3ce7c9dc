' Validates the summary worksheet of the workbook loaded in SpreadsheetControl1 row by row. Bad
' cells are painted red and reported through AddErrorListItem, and per-row amounts are collected
' into _deducteeTable. The method first maps report-sheet rows to the integers in their column A.
' It then counts the contiguous summary rows, may consult LicenseValidator when there are many,
' and either flags a missing header or runs column-specific checks. Form-level fields such as
' Threshold, _differenceAmount, SheetIndex, _addedRowCount, Total and the mode flags are reset or
' accumulated here and are read elsewhere in the form. Any exception stops the run, is logged and
' is shown to the user.
Imports DevExpress.Spreadsheet
Imports Activation
Imports Activation.AppStartup

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs one full validation pass. Columns are visited in ascending order within each row, so
    ''' later columns see values that earlier columns already rewrote in the same row. For example,
    ''' column 14 is rebuilt from 11 to 13, and columns 9 and 20 read column 0 after it was
    ''' uppercased. Column 1 is the exception: it reads column 2 before column 2 is normalized, so
    ''' it applies UCase itself.
    ''' </summary>
    Private Sub ValidateAssessmentSheet()

        Dim validation As String
        ' Declared outside the row loop, so RateInVal and rate keep their values from the last row
        ' whose column 15 was filled. A row with an empty column 15 does not rebuild them.
        Dim RateInVal As String = ""
        Dim rate As Double = 0
        Dim row As Integer = 0
        Dim col As Integer = 0
        ' Shared by the column 20 and column 43 branches. Each branch reloads it from column 2
        ' before use, so no value leaks between rows through it.
        Dim pnref As String = ""

        Try
            ' Counters are reset on every call. SheetIndex counts column 11 values with too many
            ' decimals, Threshold sums column 6, _differenceAmount sums the rebuilt column 14, and
            ' _addedRowCount counts DataRows added to the table.
            SheetIndex = 0
            Threshold = 0
            _differenceAmount = 0
            _addedRowCount = 0
            Dim wb As IWorkbook = SpreadsheetControl1.Document
            ' Both worksheet names come from StringDecoder. The same decoded summary name is also
            ' passed as the first argument of almost every AddErrorListItem call below.
            SummarySheet = wb.Worksheets.Item(StringDecoder.ReadString(30733))
            ReportSheet = wb.Worksheets.Item(StringDecoder.ReadString(29510))
            ' The extra 100 rows only cap the map-building loop. That loop normally ends earlier,
            ' at the first blank cell in column A.
            Dim lastRowIndex As Integer = ReportSheet.GetDataRange.BottomRowIndex + 100

            ' Keys are report-sheet row indexes starting at index 3, and values are the integers
            ' shown in column A. For example, cells "10", "20" and "30" at indexes 3 to 5 give
            ' {3:10, 4:20, 5:30}. Keys cannot repeat because each row index is visited once.
            ' Non-numeric text makes CInt throw, which ends the whole method in the Catch block.
            _lookupMap = New Dictionary(Of Integer, Integer)
            For row = 3 To lastRowIndex
                If ReportSheet.Cells(row, 0).DisplayText = "" Then
                    Exit For
                End If

                _lookupMap.Add(row, CInt(ReportSheet.Cells(row, 0).DisplayText))
            Next

            Dim lastRowIndexWs As Range = SummarySheet.GetDataRange()
            Dim Rcnt As Integer = 0
            ' Counts rows from index 1 and stops at the first row where both column A and column E
            ' are blank. A row with only one of the two filled still counts. For example, data at
            ' indexes 1 to 5 and a blank index 6 gives Rcnt = 5.
            For row = 1 To lastRowIndexWs.BottomRowIndex

                If Trim(SummarySheet.Cells(row, 0).DisplayText.ToString) = "" And Trim(SummarySheet.Cells(row, 4).DisplayText.ToString) = "" Then
                    Exit For
                Else
                    Rcnt = Rcnt + 1
                End If

            Next

            RowsAdded = Rcnt

            ' Above 50000 rows the method asks LicenseValidator.SubmitTdsReturn and logs its
            ' answer. It passes the assessment label, the last character of _exportFilePath,
            ' DownloadUrl and the row count. The run stops only when the answer is False and there
            ' are more than 100000 rows. With 60000 rows and False, validation continues. With
            ' 120000 rows and False, the message is shown and Exit Sub also skips the final log
            ' call.
            If RowsAdded > 50000 Then
                IsReady = LicenseValidator.SubmitTdsReturn(lblAssessName.Text, Strings.Right(_exportFilePath, 1), DownloadUrl, RowsAdded)
                WriteLog(StringDecoder.ReadString(68167), StringDecoder.ReadString(79764) & CStr(IsReady), StringDecoder.ReadString(68373))
                If IsReady = False And RowsAdded > 100000 Then
                    Dim res As DialogResult = MessageBox.Show("PDF File Too Large...! Can't Update..." & vbCrLf & _
                                                              "Try with Smaller File...!", "Error")
                    Exit Sub
                End If
            End If
            ' Uses 0-based indexes. If sheet row 4, column B is blank while row 5, column B has
            ' data, the header is treated as missing. The code writes "Account No." into it and
            ' paints columns B to F of that row red. In that case no row validation happens in
            ' this call.
            If Trim(SummarySheet.Cells(3, 1).DisplayText.ToString) = "" And Trim(SummarySheet.Cells(4, 1).DisplayText.ToString) <> "" Then

                SummarySheet.Cells(3, 1).Value = "Account No."
                For col = 1 To 5
                    SummarySheet.Cells(3, col).FillColor = Color.Red
                Next
            Else
                WriteLog(StringDecoder.ReadString(68167), StringDecoder.ReadString(60047), StringDecoder.ReadString(68373))
                ShowWaitMessage("")
                ' The table and the footer formulas are created only when at least one row was
                ' counted. The row loop below needs Rcnt of 2 or more to run, so it never touches
                ' a table that was not built.
                If Rcnt > 0 Then

                    ' The local variable names do not match the column captions. The loop fills
                    ' only the captions BSR, Item, Principal Amount, Interest Amount, 181 -365
                    ' Days and Reman 365. The other columns stay DBNull in this method.
                    _deducteeTable = New DataTable
                    Dim ColId As DataColumn = _deducteeTable.Columns.Add("Id", GetType(Int32))
                    Dim ColAckNo As DataColumn = _deducteeTable.Columns.Add("Item", GetType(String))
                    Dim ColChallanDate As DataColumn = _deducteeTable.Columns.Add("BSR", GetType(Decimal))
                    Dim ColChallanSerialNo As DataColumn = _deducteeTable.Columns.Add("Principal Amount", GetType(Decimal))
                    Dim ColFinYear As DataColumn = _deducteeTable.Columns.Add("Interest Amount", GetType(Decimal))
                    Dim ColMajorHead As DataColumn = _deducteeTable.Columns.Add("90 Days", GetType(Decimal))
                    Dim ColChallanTax As DataColumn = _deducteeTable.Columns.Add("91 - 180 Days", GetType(Decimal))
                    _deducteeTable.Columns.Add("181 -365 Days", GetType(Decimal))
                    Dim ColCESS As DataColumn = _deducteeTable.Columns.Add("Reman 365", GetType(Decimal))

                    ' Rcnt + 2 is the 1-based A1 row just below the counted data, which is 0-based
                    ' index Rcnt + 1. For example, with Rcnt = 5 this is A1 row 7. The decoded
                    ' formula is written into one range, its formulas are copied into two other
                    ' ranges with PasteSpecial.Formulas, and the source range is then cleared. The
                    ' footer checks after the loop read columns 14 and 16 of this same row.
                    SummarySheet.Range(StringDecoder.ReadString(79821) & (Rcnt + 2)).Formula = StringDecoder.ReadString(79834)
                    SummarySheet.Range(StringDecoder.ReadString(79863) & (Rcnt + 2)).CopyFrom(SummarySheet.Range(StringDecoder.ReadString(79821) & (Rcnt + 2)), PasteSpecial.Formulas)
                    SummarySheet.Range(StringDecoder.ReadString(79872) & (Rcnt + 2)).CopyFrom(SummarySheet.Range(StringDecoder.ReadString(79821) & (Rcnt + 2)), PasteSpecial.Formulas)
                    SummarySheet.Range(StringDecoder.ReadString(79821) & (Rcnt + 2)).Clear()
                End If

                ' Runs from index 2 to Rcnt. Index 1 was counted but is not validated here.
                ' Because counting started at index 1, index Rcnt is the last counted row; for
                ' example, Rcnt = 5 visits indexes 2 to 5. Each iteration starts a fresh DataRow
                ' and paidAmount.
                For row = 2 To Rcnt
                    Dim rwChallan As DataRow = _deducteeTable.NewRow
                    Dim paidAmount As Double = 0
                    ' Total is set before the blank-row exit and raised once the row holds data,
                    ' so it ends as the number of data rows read, whether the loop exits early or
                    ' runs to the end.
                    Total = row - 2
                    ' The loop stops at the first blank column A, even if column E of that row is
                    ' filled and the row was counted earlier.
                    If Trim(SummarySheet.Cells(row, 0).DisplayText.ToString) = "" Then
                        Exit For
                    End If
                    Total = row - 1
                    ' Column 28 selects the row's category. The three mode flags are only ever
                    ' switched on here, never off, so once a matching row is seen the flag stays
                    ' True for the rest of the pass and beyond. The third name turns on both
                    ' IsDebugMode and IsVerbose.
                    validation = SummarySheet.Cells(row, 28).DisplayText
                    If IsAutoMode = False Then
                        If UCase(Trim(validation)) = UCase("Central Association of Leather") Then
                            IsAutoMode = True
                        End If
                    End If
                    If IsVerbose = False Then
                        If UCase(Trim(validation)) = UCase("Government of Uttar Pradesh") Then
                            IsVerbose = True
                        End If
                    End If

                    If IsDebugMode = False Then

                        If UCase(Trim(validation)) = UCase("Directorate of Sugarcane Development") Then
                            IsDebugMode = True
                            IsVerbose = True
                        End If
                    End If

                    ' Progress text shows the counted total and the number of rows already added
                    ' to the table, which lags the current row by one.
                    ShowWaitMessage("Total_Amount" & CStr(Rcnt) & " Row= " & CStr(_addedRowCount))

                    ' Only rows whose column 28 matches one of the three names get column checks.
                    ' Any other row still reaches the code after the column loop, so it is counted
                    ' in _addedRowCount and adds an empty DataRow.
                    If UCase(Trim(validation)) = UCase("Directorate of Sugarcane Development") Or UCase(Trim(validation)) = UCase("Government of Uttar Pradesh") Or UCase(Trim(validation)) = UCase("Central Association of Leather") Then
                        ' Columns 5, 18, 28, 30, 37, 39 and 47 have no Case and are skipped.
                        ' Several listed columns also do nothing; see the combined Case further
                        ' down.
                        For col = 0 To 47
                            Select Case col
                                Case 0
                                    ' The cell is whitened first so a red mark from an earlier
                                    ' pass is cleared. It is repainted red only if this pass finds
                                    ' a problem. The error row is row + 1, turning the 0-based
                                    ' index into the 1-based sheet row number.
                                    SummarySheet.Cells(row, col).FillColor = Color.White
                                    If TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText) = "" Then
                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Invalid Dealer Code", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    Else
                                        CheckCell(row, col)
                                    End If
                                    ' Trimming and uppercasing happen after CheckCell, so
                                    ' CheckCell sees the raw text. Later columns of this row, and
                                    ' the column 20 status checks, compare against the uppercased
                                    ' value.
                                    SummarySheet.Cells(row, col).SetValue(Trim(SummarySheet.Cells(row, col).DisplayText.ToString).ToUpper)
                                Case 1
                                    ' CDbl throws if VersionText is not numeric, and that ends the
                                    ' pass in the Catch block. From 2023 on, office-type rows
                                    ' (HEAD OFFICE, REGIONAL OFFICE, CONTROL ROOM in column 2) get
                                    ' "DISTILLERY" only when column 1 is blank. Other rows take
                                    ' BuildRateMessage's result unless it is "Err" or empty.
                                    ' Before 2023 the column goes through CheckValueIsOneOrTwo.
                                    If CDbl(VersionText) >= 2023 Then
                                        Dim bdata As String = UCase(TextHelper.ToText(SummarySheet.Cells(row, 2).DisplayText))
                                        If bdata = "HEAD OFFICE" Or bdata = "REGIONAL OFFICE" Or bdata = "CONTROL ROOM" Then
                                            If (TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText).Trim = "") Then
                                                SummarySheet.Cells(row, col).SetValue("DISTILLERY")
                                            End If
                                        Else
                                            Dim Rtvalue As String = BuildRateMessage(row, col, bdata)
                                            If Rtvalue <> "Err" And Rtvalue <> "" Then
                                                SummarySheet.Cells(row, col).Value = Rtvalue
                                            End If
                                        End If
                                    Else
                                        CheckValueIsOneOrTwo(row, col)
                                    End If
                                Case 2
                                    ' The value is written back trimmed and uppercased before
                                    ' IsPlaceholderOrSevenDigits checks it, so the stored text and
                                    ' the checked text match.
                                    SummarySheet.Cells(row, col).SetValue(Trim(SummarySheet.Cells(row, col).DisplayText.ToString).ToUpper)
                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText))) Then
                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Invalid Designation Code", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If

                                Case 3
                                    CheckPanRef(row, col)
                                Case 4
                                    If TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText) = "" Then
                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Mobile Number Blank", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If
                                Case 6
                                    If TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText) = "" Then
                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Amount Blank", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If

                                    ' Only amounts that ParseAmount reads as zero or more are
                                    ' added to Threshold. For example, rows with 100 and 250.5
                                    ' give Threshold = 350.5, and a negative value is left out of
                                    ' the total.
                                    If TextHelper.ParseAmount(SummarySheet.Cells(row, col).DisplayText) >= 0 Then
                                        Threshold += TextHelper.ParseAmount(SummarySheet.Cells(row, col).DisplayText)
                                    End If
                                Case 7
                                    If TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText) = "" Then
                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                        ' A blank cell and an unparsable date record the same
                                        ' decoded message, so the error list does not tell the two
                                        ' cases apart.
                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(69668), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    ElseIf Not IsValidDate(TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText)) Then
                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(69668), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If
                                Case 8
                                    ' RateInVal is a decoded prefix followed by Val(VersionText) +
                                    ' 1. For example, VersionText "2023" gives rate 2024 and the
                                    ' prefix followed by "2024". It is compared as a date in the
                                    ' branch below.
                                    If TextHelper.ToText(SummarySheet.Cells(row, 15).DisplayText) <> "" Then
                                        rate = Val(VersionText) + 1
                                        RateInVal = StringDecoder.ReadString(31773) & CStr(rate)
                                    End If
                                    ' CInt rounds the Val of column 11. For example, "1234.7"
                                    ' becomes 1235 and "0.3" becomes 0. So only amounts of at
                                    ' least 0.5 count as present for the Transfer Date Blank check
                                    ' below.
                                    Dim rateRow As Integer = CInt(Val(SummarySheet.Cells(row, 11).DisplayText))
                                    ' Only a blank column 8 is touched, and it is filled with one
                                    ' of two decoded values. If column 15 equals the RateInVal
                                    ' date and the version is below 2010, one value is used; every
                                    ' other filled column 15 gets the other. Both CDate calls
                                    ' throw on text that is not a date, ending the pass. If column
                                    ' 15 is blank while column 11 is positive, column 8 is
                                    ' reported instead.
                                    If TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText) = "" Then
                                        If SummarySheet.Cells(row, 15).DisplayText <> "" Then
                                            If CDate(TextHelper.ToText(SummarySheet.Cells(row, 15).DisplayText)) = CDate(RateInVal) Then
                                                If CDbl(VersionText) < 2010 Then
                                                    SummarySheet.Cells(row, col).SetValue(StringDecoder.ReadString(958))
                                                Else
                                                    SummarySheet.Cells(row, col).SetValue(StringDecoder.ReadString(955))
                                                End If
                                            Else
                                                SummarySheet.Cells(row, col).SetValue(StringDecoder.ReadString(955))
                                            End If
                                        ElseIf SummarySheet.Cells(row, 15).DisplayText = "" And rateRow > 0 Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Transfer Date Blank", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                Case 9
                                    Dim str33 As String = TextHelper.ToText(SummarySheet.Cells(row, 0).DisplayText)

                                    ' CheckRateAmount runs first. The extra rules below apply only
                                    ' for versions after 2016. str33 holds column 0, already
                                    ' uppercased earlier in this row.
                                    CheckRateAmount(row, col)
                                    Dim stt As String = UCase(TextHelper.ToText(SummarySheet.Cells(row, 20).DisplayText))
                                    Dim stt1 As String = UCase(TextHelper.ToText(SummarySheet.Cells(row, 2).DisplayText))

                                    If CDbl(VersionText) > 2016 Then
                                        ' Office-type rows whose column 0 differs from one decoded
                                        ' code need a column 9 rate of at least 5. From 2021, both
                                        ' office and non-office rows also get the minimum-rate
                                        ' test below, and it is recorded under a different sheet
                                        ' label than the other errors.
                                        If stt1 = "HEAD OFFICE" Or stt1 = "CONTROL ROOM" Or stt1 = "REGIONAL OFFICE" Then
                                            If str33.Trim.ToUpper <> StringDecoder.ReadString(34683) Then
                                                If Not (TextHelper.ParseAmount(SummarySheet.Cells(row, 9).DisplayText) >= 5) Then
                                                    SummarySheet.Cells(row, 9).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, 9).DisplayText.ToString, "Rate Of tax Deducted Invalid", SummarySheet.Cells(row, 9).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                            If CDbl(VersionText) >= 2021 Then
                                                ' GetCodeWeight gives the expected rate for the
                                                ' column 0 code, raised to at least 5. For example,
                                                ' weight 2 becomes 5, so a column 9 rate of 4 is
                                                ' flagged; weight 10 flags 7.5. The test applies
                                                ' only when column 7 is a date on or after the
                                                ' literal cutoff and column 20 equals the decoded
                                                ' section code. AndAlso keeps CDate from running on
                                                ' text that is not a date.
                                                Dim tdsRate As Double = GetCodeWeight(SummarySheet.Cells(row, 0).DisplayText.Trim)
                                                If tdsRate < 5 Then
                                                    tdsRate = 5
                                                End If
                                                If IsDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) AndAlso CDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) >= CDate("01/04/2017") And stt.ToUpper = StringDecoder.ReadString(35315) And Val(SummarySheet.Cells(row, col).DisplayText.Trim) < tdsRate Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(79881), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Rate Of TDS Is Less", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        ElseIf CDbl(VersionText) >= 2021 Then
                                            Dim tdsRate As Double = GetCodeWeight(SummarySheet.Cells(row, 0).DisplayText.Trim)
                                            If tdsRate < 5 Then
                                                tdsRate = 5
                                            End If
                                            If IsDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) AndAlso CDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) >= CDate("01/04/2017") And stt.ToUpper = StringDecoder.ReadString(35315) And Val(SummarySheet.Cells(row, col).DisplayText.Trim) < tdsRate Then
                                                SummarySheet.Cells(row, col).FillColor = Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(79881), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Rate Of TDS Is Less", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        End If
                                    End If
                                Case 10
                                    ' Column 10 is always emptied, whatever it held.
                                    SummarySheet.Cells(row, col).SetValue("")

                                Case 11
                                    CheckAmount(row, col)
                                    rwChallan("BSR") = TextHelper.NormalizeValue(SummarySheet.Cells(row, 11).DisplayText)
                                    ' InStr is 1-based, so Len - 2 > position of "." means more
                                    ' than two digits after the point. For example, "12.345" gives
                                    ' 6 - 2 = 4 > 3 and is flagged, while "12.34" gives 3 > 3 and
                                    ' passes. The same test is repeated for columns 12, 13, 14 and
                                    ' 16.
                                    If InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") > 0 Then
                                        If Len(SummarySheet.Cells(row, col).DisplayText.ToString) - 2 > InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            ' Only column 11 raises SheetIndex. The other
                                            ' decimal-place failures are recorded in the error
                                            ' list without changing any counter.
                                            SheetIndex = SheetIndex + 1
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(74636), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If

                                Case 12
                                    CheckAmount(row, col)
                                    If InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") > 0 Then
                                        If Len(SummarySheet.Cells(row, col).DisplayText.ToString) - 2 > InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(74659), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    rwChallan("Principal Amount") = TextHelper.NormalizeValue(SummarySheet.Cells(row, col).DisplayText)
                                Case 13
                                    CheckAmount(row, col)
                                    If InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") > 0 Then
                                        If Len(SummarySheet.Cells(row, col).DisplayText.ToString) - 2 > InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(74694), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    rwChallan("Interest Amount") = TextHelper.NormalizeValue(SummarySheet.Cells(row, col).DisplayText)
                                Case 14
                                    SummarySheet.Cells(row, col).FillColor = Color.White
                                    ' Any typed value is replaced by NormalizeValue of columns 11,
                                    ' 12 and 13 combined with +. For numeric results, 1000, 50 and
                                    ' 0 give 1050. _differenceAmount then adds the Val of the
                                    ' displayed result, so it totals the rebuilt column across all
                                    ' validated rows.
                                    SummarySheet.Cells(row, col).SetValue(TextHelper.NormalizeValue(SummarySheet.Cells(row, 11).DisplayText) + TextHelper.NormalizeValue(SummarySheet.Cells(row, 12).DisplayText) + TextHelper.NormalizeValue(SummarySheet.Cells(row, 13).DisplayText))
                                    _differenceAmount += Val(SummarySheet.Cells(row, col).DisplayText.ToString)
                                    CheckAmount(row, col)
                                    If InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") > 0 Then
                                        If Len(SummarySheet.Cells(row, col).DisplayText.ToString) - 2 > InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(74739), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    rwChallan("181 -365 Days") = TextHelper.NormalizeValue(SummarySheet.Cells(row, col).DisplayText)
                                Case 15
                                    ' Column 15 is emptied first when column 9 or column 11 is
                                    ' zero. The next test can then still flag it. For example,
                                    ' with rate 0 and column 11 = 500, the date is cleared and
                                    ' then reported as Transfer Date Blank. Val reads only leading
                                    ' digits, so a filled date such as "15/05/2023" counts as
                                    ' non-zero and only blank or non-numeric text counts as 0.
                                    paidAmount = Val(SummarySheet.Cells(row, 11).DisplayText.ToString)
                                    If Val(SummarySheet.Cells(row, 9).DisplayText.ToString) = 0 Or paidAmount = 0 Then
                                        SummarySheet.Cells(row, col).SetValue("")
                                    End If
                                    If Val(SummarySheet.Cells(row, 11).DisplayText.ToString) > 0 And Val(SummarySheet.Cells(row, col).DisplayText.ToString) = 0 Then
                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Transfer Date Blank", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    ElseIf Val(SummarySheet.Cells(row, col).DisplayText.ToString) = 0 Then
                                        SummarySheet.Cells(row, col).SetValue("")
                                    ElseIf Val(SummarySheet.Cells(row, 9).DisplayText.ToString) = 0 Then
                                        SummarySheet.Cells(row, col).SetValue("")
                                    Else
                                        CheckQuarterDate(row, col)
                                    End If
                                    ' CheckRateAmountNill runs for every validated row, whichever
                                    ' branch handled the date.
                                    CheckRateAmountNill(row)
                                Case 16
                                    SummarySheet.Cells(row, col).FillColor = Color.White
                                    CheckAmount(row, col)
                                    ColorCellsByValue(row, col)
                                    If InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") > 0 Then
                                        If Len(SummarySheet.Cells(row, col).DisplayText.ToString) - 2 > InStr(SummarySheet.Cells(row, col).DisplayText.ToString, ".") Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(74881), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    rwChallan("Reman 365") = TextHelper.NormalizeValue(SummarySheet.Cells(row, col).DisplayText)
                                Case 17
                                    SummarySheet.Cells(row, col).FillColor = Color.White
                                    HighlightLongText(row, col)
                                Case 19
                                    SummarySheet.Cells(row, col).FillColor = Color.White
                                    ' The cell is checked by IsFlaggedCell and separately for
                                    ' blankness when column 16 is positive, so one blank cell can
                                    ' produce both "Invalid BSR Code" and "BSR Blank". The table's
                                    ' Item column gets Val of the text, so blank becomes 0.
                                    If Not IsFlaggedCell(row, col) Then
                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Invalid BSR Code", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If

                                    If Val(SummarySheet.Cells(row, 16).DisplayText.ToString) > 0 Then
                                        If SummarySheet.Cells(row, col).DisplayText.ToString = "" Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "BSR Blank", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    rwChallan("Item") = Val(TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText))
                                Case 20
                                    SummarySheet.Cells(row, col).FillColor = Color.White
                                    ' ResponStatus is column 0 and pnref is column 2, both already
                                    ' normalized earlier in this row. natureText reads column 44
                                    ' before its own case runs. _cellText is a form field that
                                    ' holds the uppercased column 20 here and is overwritten again
                                    ' at columns 43 and 44.
                                    Dim ResponStatus As String = TextHelper.ToText(SummarySheet.Cells(row, 0).DisplayText)

                                    pnref = TextHelper.ToText(SummarySheet.Cells(row, 2).DisplayText)
                                    CheckSection(row, col)

                                    Dim MajorHead As Integer = CInt(Val(SummarySheet.Cells(row, 11).DisplayText))
                                    Dim natureText As String = UCase(TextHelper.ToText(SummarySheet.Cells(row, 44).DisplayText))
                                    paidAmount = 0
                                    paidAmount = Val(SummarySheet.Cells(row, 6).DisplayText.ToString)
                                    _cellText = UCase(TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText))

                                    ' This branch applies only when column 20 equals one decoded
                                    ' code and the row is office-type. The minimum rate in column
                                    ' 9 then depends on column 0. One status needs at least 5 and
                                    ' two others need at least 10. Another needs at most 1 when
                                    ' column 7 is before a decoded date. Every other status needs
                                    ' at least 5. Non-office rows with this code get no check
                                    ' here.
                                    If _cellText = StringDecoder.ReadString(34647) Then
                                        If pnref = "HEAD OFFICE" Or pnref = "CONTROL ROOM" Or pnref = "REGIONAL OFFICE" Then
                                            If CDbl(VersionText) > 2016 Then
                                                If _cellText = StringDecoder.ReadString(34647) Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.White
                                                ElseIf _cellText = "" Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                Else
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                            If ResponStatus.Trim.ToUpper = StringDecoder.ReadString(29837) Then
                                                If TextHelper.ParseAmount(SummarySheet.Cells(row, 9).DisplayText) < 5 Then
                                                    SummarySheet.Cells(row, 9).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, 9).DisplayText.ToString, "Rate Of tax Deducted Invalid", SummarySheet.Cells(row, 9).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            ElseIf ResponStatus.Trim.ToUpper = StringDecoder.ReadString(35637) Or ResponStatus.Trim.ToUpper = StringDecoder.ReadString(29881) Then
                                                If TextHelper.ParseAmount(SummarySheet.Cells(row, 9).DisplayText) < 10 Then
                                                    SummarySheet.Cells(row, 9).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, 9).DisplayText.ToString, "Rate Of tax Deducted Invalid", SummarySheet.Cells(row, 9).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                            If ResponStatus.Trim.ToUpper = StringDecoder.ReadString(34683) Then
                                                If IsDate(Trim(SummarySheet.Cells(row, 7).DisplayText.ToString)) AndAlso CDate(Trim(SummarySheet.Cells(row, 7).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34517)) Then
                                                    If TextHelper.ParseAmount(SummarySheet.Cells(row, 9).DisplayText) > 1 Then
                                                        SummarySheet.Cells(row, 9).FillColor = Color.Red
                                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, 9).DisplayText.ToString, "Rate Of tax Deducted Invalid", SummarySheet.Cells(row, 9).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                    End If
                                                End If
                                            End If
                                            If Not (ResponStatus.Trim.ToUpper = StringDecoder.ReadString(29837) Or ResponStatus.Trim.ToUpper = StringDecoder.ReadString(35637) Or ResponStatus.Trim.ToUpper = StringDecoder.ReadString(29881) Or ResponStatus.Trim.ToUpper = StringDecoder.ReadString(34683)) Then
                                                If Not (TextHelper.ParseAmount(SummarySheet.Cells(row, 9).DisplayText) >= 5) Then
                                                    SummarySheet.Cells(row, 9).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, 9).DisplayText.ToString, "Rate Of tax Deducted Invalid", SummarySheet.Cells(row, 9).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        End If
                                    ElseIf _cellText <> "" Then
                                        If natureText.ToUpper = StringDecoder.ReadString(21832) And _cellText = StringDecoder.ReadString(35315) Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        ElseIf _cellText <> StringDecoder.ReadString(34644) And _cellText <> StringDecoder.ReadString(35315) And ResponStatus.Trim.ToUpper <> StringDecoder.ReadString(34683) And MajorHead > 0 Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                        If ResponStatus.Trim.ToUpper = StringDecoder.ReadString(29881) Then
                                            If Not (_cellText = StringDecoder.ReadString(34671) Or _cellText = StringDecoder.ReadString(34686) Or _cellText = StringDecoder.ReadString(35727) Or _cellText = StringDecoder.ReadString(34647) Or _cellText = StringDecoder.ReadString(35315)) Then
                                                SummarySheet.Cells(row, col).FillColor = Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        ElseIf ResponStatus.Trim.ToUpper = StringDecoder.ReadString(29837) Or ResponStatus.Trim.ToUpper = StringDecoder.ReadString(35637) Then
                                            If Not (_cellText = StringDecoder.ReadString(34647) Or _cellText = StringDecoder.ReadString(34671) Or _cellText = StringDecoder.ReadString(34686) Or _cellText = StringDecoder.ReadString(35727) Or _cellText = StringDecoder.ReadString(35315)) Then
                                                SummarySheet.Cells(row, col).FillColor = Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        ElseIf ResponStatus.Trim.ToUpper = StringDecoder.ReadString(34683) Then
                                            If Val(SummarySheet.Cells(row, 6).DisplayText) > 5000000 And MajorHead = 0 Then
                                                If Not (_cellText = StringDecoder.ReadString(34823) Or _cellText = StringDecoder.ReadString(34826)) Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        ElseIf Not (_cellText = StringDecoder.ReadString(34644) Or _cellText = StringDecoder.ReadString(34641) Or _cellText = StringDecoder.ReadString(35727) Or _cellText = StringDecoder.ReadString(34823) Or _cellText = StringDecoder.ReadString(34826) Or _cellText = StringDecoder.ReadString(35315)) Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    ElseIf _cellText = "" And paidAmount > 0 And MajorHead > 0 Then
                                        If pnref = "HEAD OFFICE" Or pnref = "CONTROL ROOM" Or pnref = "REGIONAL OFFICE" Then
                                            SummarySheet.Cells(row, col).FillColor = Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    ' Column 15 has already been cleared or checked in its own
                                    ' case. When it falls in the decoded date window and column 6
                                    ' is positive, IsValidAmountForCodeSet2 judges columns 0 and
                                    ' 9. Outside the window, IsValidAmountForCodeSet3 is used. A
                                    ' failure is reported only when the section is blank. CDate
                                    ' throws on text that is not a date, ending the pass.
                                    If SummarySheet.Cells(row, 15).DisplayText.ToString <> "" Then
                                        If CDate(TextHelper.ToText(SummarySheet.Cells(row, 15).DisplayText)) >= CDate(StringDecoder.ReadString(34781)) And CDate(TextHelper.ToText(SummarySheet.Cells(row, 15).DisplayText)) < CDate(StringDecoder.ReadString(34517)) Then
                                            If Val(SummarySheet.Cells(row, 6).DisplayText) > 0 Then
                                                If Not IsValidAmountForCodeSet2(SummarySheet.Cells(row, 0).DisplayText.ToString, SummarySheet.Cells(row, 9).DisplayText.ToString) And _cellText = "" Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        ElseIf Val(SummarySheet.Cells(row, 6).DisplayText) > 0 Then
                                            If Not IsValidAmountForCodeSet3(SummarySheet.Cells(row, 0).DisplayText.ToString, SummarySheet.Cells(row, 9).DisplayText.ToString) And _cellText = "" Then
                                                SummarySheet.Cells(row, col).FillColor = Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(35640), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        End If
                                    End If

                                ' Column 21 is listed but explicitly skipped. Columns 22 to 27,
                                ' 29, 31, 32, 38, 40, 41 and 46 match none of the inner branches.
                                ' Only columns 33 to 36 and 42 to 45 do any work in this group.
                                Case 21, 22, 23, 24, 25, 26, 27, 29, 31, 32, 33, 34, 35, 36, 38, 40, 41, 42, 43, 44, 45, 46

                                    If Not col = 21 Then

                                        If col = 43 Then

                                            SummarySheet.Cells(row, col).FillColor = Color.White

                                            pnref = TextHelper.ToText(SummarySheet.Cells(row, 2).DisplayText)
                                            _cellText = UCase(TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText))
                                            ' From 2017, office-type rows must fill column 43. Two
                                            ' decoded values re-whiten the cell, and any other
                                            ' non-empty value is left white from the reset above.
                                            If CDbl(VersionText) >= 2017 Then

                                                If UCase(pnref) = "HEAD OFFICE" Or UCase(pnref) = "CONTROL ROOM" Or UCase(pnref) = "REGIONAL OFFICE" Then
                                                    If _cellText = "" Then
                                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(79914), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                    ElseIf (UCase(_cellText) = StringDecoder.ReadString(35730) Or UCase(_cellText) = StringDecoder.ReadString(21832)) Then
                                                        SummarySheet.Cells(row, col).FillColor = Color.White
                                                    End If
                                                End If

                                            End If

                                        ElseIf col = 44 Then
                                            SummarySheet.Cells(row, col).FillColor = Color.White
                                            If CDbl(VersionText) >= 2017 Then
                                                _cellText = UCase(TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText))

                                                ' Column 44 becomes required only when column 43's
                                                ' text, compared without uppercasing, equals the
                                                ' decoded value. Otherwise the cell stays white.
                                                If TextHelper.ToText(SummarySheet.Cells(row, 43).DisplayText) = StringDecoder.ReadString(35730) Then
                                                    If _cellText = "" Then
                                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(79999), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                    Else
                                                        SummarySheet.Cells(row, col).FillColor = Color.White
                                                    End If
                                                End If
                                            End If
                                        ElseIf col = 45 Then

                                            SummarySheet.Cells(row, col).FillColor = Color.White
                                            ' From 2023 a blank column 45 is reported for every
                                            ' validated row, regardless of any other column.
                                            If CDbl(VersionText) >= 2023 Then

                                                If TextHelper.ToText(SummarySheet.Cells(row, 45).DisplayText) = "" Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Invalid Bank Branch Code", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If

                                        ElseIf col = 33 Then

                                            validation = SummarySheet.Cells(row, 28).DisplayText.ToString()
                                            ' The addresses are A1 ranges built from decoded
                                            ' column parts around the 1-based row number. Row
                                            ' index 5, for example, puts 6 in both places. Column
                                            ' 28's text picks yellow, light-green or a single
                                            ' yellow range. Because this runs at column 33, it may
                                            ' repaint cells in those ranges that earlier columns
                                            ' marked red.
                                            Dim YearorNo As String = StringDecoder.ReadString(34644) & CStr(row + 1) & StringDecoder.ReadString(49254) & CStr(row + 1)
                                            Dim YearorNo1 As String = StringDecoder.ReadString(49213) & CStr(row + 1) & StringDecoder.ReadString(49237) & CStr(row + 1)
                                            Dim YearorNo2 As String = StringDecoder.ReadString(29815) & CStr(row + 1) & StringDecoder.ReadString(36612) & CStr(row + 1)
                                            If validation.Trim.ToUpper = StringDecoder.ReadString(28448).ToUpper Then
                                                SummarySheet.Range(YearorNo).FillColor = Color.Yellow
                                                SummarySheet.Range(YearorNo2).FillColor = Color.Yellow

                                                SummarySheet.Range(YearorNo1).FillColor = Color.Yellow
                                            ElseIf validation.Trim.ToUpper = StringDecoder.ReadString(28087).ToUpper Then
                                                YearorNo = StringDecoder.ReadString(34644) & CStr(row + 1) & StringDecoder.ReadString(36612) & CStr(row + 1)
                                                SummarySheet.Range(YearorNo).FillColor = Color.LightGreen

                                                SummarySheet.Range(YearorNo1).FillColor = Color.LightGreen
                                            ElseIf validation.Trim.ToUpper = StringDecoder.ReadString(25585).ToUpper Then
                                                Dim YearorNo3 As String = StringDecoder.ReadString(34647) & CStr(row + 1) & StringDecoder.ReadString(79759) & CStr(row + 1)
                                                SummarySheet.Range(YearorNo3).FillColor = Color.Yellow
                                            End If

                                        ElseIf col = 34 Then

                                            ' Applies only when column 7 is a date on or after the
                                            ' literal cutoff. In that case, if column 20 is one of
                                            ' two decoded sections, column 34 must be one of two
                                            ' decoded values.
                                            If IsDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) AndAlso (CDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) >= CDate("04/01/2017")) Then

                                                Dim sectionCode As String = UCase(TextHelper.ToText(SummarySheet.Cells(row, 20).DisplayText))
                                                If sectionCode = StringDecoder.ReadString(35727) Or sectionCode = StringDecoder.ReadString(34823) Then
                                                    If SummarySheet.Cells(row, col).DisplayText.Trim.ToUpper <> StringDecoder.ReadString(35730) And SummarySheet.Cells(row, col).DisplayText.Trim.ToUpper <> StringDecoder.ReadString(21832) Then
                                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Invalid serial no", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                                                    End If
                                                End If
                                            End If

                                        ElseIf col = 35 Then

                                            ' A non-empty, non-numeric value is reported here.
                                            ' With a qualifying column 7 date, column 34's value
                                            ' then sets the rule. One value requires column 35 to
                                            ' be filled with at most 5 characters, so "123456"
                                            ' fails. The other value requires it to be empty. One
                                            ' cell can therefore be reported twice.
                                            If SummarySheet.Cells(row, 35).DisplayText <> "" Then

                                                If Not IsNumeric(SummarySheet.Cells(row, 35).DisplayText) Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(80137), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If

                                            End If
                                            If IsDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) AndAlso (CDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) >= CDate("04/01/2017")) Then

                                                If SummarySheet.Cells(row, 34).DisplayText.Trim.ToUpper = StringDecoder.ReadString(35730) And SummarySheet.Cells(row, col).DisplayText = "" Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(80137), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                ElseIf SummarySheet.Cells(row, 34).DisplayText.Trim.ToUpper = StringDecoder.ReadString(35730) And SummarySheet.Cells(row, col).DisplayText.Trim.Length > 5 Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(80137), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                                If SummarySheet.Cells(row, 34).DisplayText.Trim.ToUpper = StringDecoder.ReadString(21832) And SummarySheet.Cells(row, col).DisplayText.Trim.Length > 0 Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, StringDecoder.ReadString(80137), SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        ElseIf col = 36 Then
                                            ' Same dependency on column 34 as column 35, without
                                            ' the length or numeric tests. One value requires a
                                            ' minor head and the other forbids one.
                                            If IsDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) AndAlso (CDate(TextHelper.ToText(SummarySheet.Cells(row, 7).DisplayText)) >= CDate("04/01/2017")) Then
                                                If SummarySheet.Cells(row, 34).DisplayText.Trim.ToUpper = StringDecoder.ReadString(35730) And SummarySheet.Cells(row, col).DisplayText = "" Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Invalid Minor Head", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                                If SummarySheet.Cells(row, 34).DisplayText.Trim.ToUpper = StringDecoder.ReadString(21832) And SummarySheet.Cells(row, col).DisplayText <> "" Then
                                                    SummarySheet.Cells(row, col).FillColor = Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Invalid Minor Head", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If

                                        ElseIf col = 42 Then
                                            SummarySheet.Cells(row, col).FillColor = Color.White
                                            ' From version 2013 on, one decoded section in column
                                            ' 20 makes column 42 required. Another section clears
                                            ' column 42 instead of checking it.
                                            If CDbl(VersionText) > 2012 Then

                                                If UCase(TextHelper.ToText(SummarySheet.Cells(row, 20).DisplayText)) = StringDecoder.ReadString(34644) Then
                                                    If TextHelper.ToText(SummarySheet.Cells(row, col).DisplayText) = "" Then
                                                        SummarySheet.Cells(row, col).FillColor = Color.Red
                                                        AddErrorListItem(StringDecoder.ReadString(30733), row + 1, SummarySheet.Cells(row, col).DisplayText.ToString, "Cheque Date Is Blank", SummarySheet.Cells(row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                                                    End If

                                                ElseIf UCase(TextHelper.ToText(SummarySheet.Cells(row, 20).DisplayText)) = StringDecoder.ReadString(34641) Then
                                                    SummarySheet.Cells(row, col).SetValue("")

                                                End If
                                            End If


                                        End If
                                    End If
                            End Select

                        Next
                    End If
                    ' Every row that passes the blank column A check reaches this point, validated
                    ' or not. So _addedRowCount and the table's row count always match.
                    _addedRowCount += 1
                    _deducteeTable.Rows.Add(rwChallan)


                Next row
                If Rcnt > 0 Then

                    ' AcceptChanges marks every added row as Unchanged, so later consumers see no
                    ' pending inserts. It runs only when the table was created.
                    _deducteeTable.AcceptChanges()
                End If
                ' Checks the footer row below the data, the same row where the formulas were
                ' written before the loop. A zero total in column 14 or 16 is blanked so the sheet
                ' does not show 0.
                If Val(Trim(SummarySheet.Cells(Rcnt + 1, 14).DisplayText.ToString)) = 0 Then
                    SummarySheet.Cells(Rcnt + 1, 14).SetValue("")
                End If

                If Val(Trim(SummarySheet.Cells(Rcnt + 1, 16).DisplayText.ToString)) = 0 Then
                    SummarySheet.Cells(Rcnt + 1, 16).SetValue("")
                End If
                ' Total = 0 means no data row was counted in the loop. It becomes 1 here only if
                ' row 2 has columns A, C and E filled.
                If Total = 0 Then
                    If Trim(SummarySheet.Cells(2, 0).DisplayText.ToString) <> "" And Trim(SummarySheet.Cells(2, 4).DisplayText.ToString) <> "" And Trim(SummarySheet.Cells(2, 2).DisplayText.ToString) <> "" Then
                        Total = 1
                    End If
                End If
                CloseWaitMessage()
                ' Success log after the wait message closes. It is reached whenever this branch
                ' completes, including when the loop ended early on a blank row.
                WriteLog(StringDecoder.ReadString(76633), StringDecoder.ReadString(60047), StringDecoder.ReadString(68373))

            End If
        Catch ex As Exception
            ' Any exception stops the remaining rows, for example CInt on report column A or CDate
            ' on a date cell. Colors, rewritten values and error-list entries already made stay in
            ' place. The wait message is closed before the message box appears so it does not stay
            ' on screen.
            WriteLog(ex, StringDecoder.ReadString(60047), StringDecoder.ReadString(80229))
            CloseWaitMessage()
            MsgBox(ex.Message.ToString, vbOKOnly)

        End Try
        ' Runs after normal completion, after the header-only branch and after the Catch block. It
        ' does not run after the early Exit Sub taken for oversized files.
        WriteLog(StringDecoder.ReadString(80270), StringDecoder.ReadString(60047), StringDecoder.ReadString(68373))
    End Sub


End Class
