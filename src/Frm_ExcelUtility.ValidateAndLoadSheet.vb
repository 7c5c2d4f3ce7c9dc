Imports System.Data.OleDb
Imports System.Web.Services.Description
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.Spreadsheet
Imports Express.ExpressUserInfo
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Validates each data row of the summary sheet in place. Bad cells are filled red and listed
    ''' through AddErrorListItem, computed sums are written back into the sheet, and one DataRow per
    ''' row is added to _deducteeTable. The run is refused early for a broken header row or, when
    ''' the licence result is False, more than 100000 rows.
    ''' </summary>
    Private Sub ValidateAndLoadSheet()
        ' Locals declared outside the row loop keep their values from one row to the next.
        ' strPANStatus and strBSRCode are rebuilt in the column cases of each validated row.
        ' strPaymentDate is set only in Case 7 and then kept. strStatus is reloaded from column 27
        ' at the start of every row.
        Dim strPANStatus As String = ""
        Dim strSectionCode As String = ""
        Dim strBSRCode As String = ""
        Dim strPaymentDate As String = ""
        Dim dblValue As Double = 0
        Dim strStatus As String
        Try
            ' These shared values accumulate across rows, so they are reset for each run.
            ' SheetIndex counts decimal-place errors in columns 10 and 13, Threshold sums column
            ' 5, _differenceAmount sums column 13, and _addedRowCount counts rows added to the
            ' table.
            AppStartup.SheetIndex = 0
            AppStartup.Threshold = 0
            _differenceAmount = 0
            _addedRowCount = 0
            ' Both worksheets come from the document currently loaded in SpreadsheetControl1, so
            ' the checks and fills below change the open workbook directly.
            Dim TDSReviseWb As IWorkbook = SpreadsheetControl1.Document
            ' Both worksheets are looked up by name. Every error entry below is filed under the
            ' ReadString(29541) name, the summary sheet.
            AppStartup.SummarySheet = TDSReviseWb.Worksheets(StringDecoder.ReadString(29541))
            AppStartup.ReportSheet = TDSReviseWb.Worksheets(StringDecoder.ReadString(29510))
            ' GetDataRange gives the used block of the report sheet. Only its BottomRowIndex is
            ' used, to bound the column 0 scan below.
            Dim cursheetRange As Range = AppStartup.ReportSheet.GetDataRange
            ' Upper bound for the scan below. The scan stops at the first blank cell in column 0
            ' anyway; the extra 100 rows keep the bound past the last used row.
            Dim MyMax As Integer = cursheetRange.BottomRowIndex + 100
            ' The dictionary is replaced rather than cleared, so each run starts with an empty
            ' map. Without that, a second run would throw on the first repeated row index.
            _lookupMap = New Collections.Generic.Dictionary(Of Integer, Integer)()

            ' Maps each row index from 3 onwards to the integer in column 0 of the report sheet,
            ' stopping at the first blank cell. Keys are unique because each index is visited
            ' once. CInt throws on text that is not numeric, which ends the run in the Catch.
            For i As Integer = 3 To MyMax Step 1
                ' DisplayText is the formatted text, so the number is parsed as it is shown in the
                ' cell and not from the stored value.
                Dim text As String = AppStartup.ReportSheet.Cells(i, 0).DisplayText
                If text = "" Then
                    Exit For
                Else
                    _lookupMap.Add(i, CInt(text))
                End If
            Next
            ' From here cursheetRange and MyMax refer to the summary sheet. Its BottomRowIndex
            ' becomes the upper limit of the column 4 count further down.
            cursheetRange = AppStartup.SummarySheet.GetDataRange
            MyMax = 0
            MyMax = cursheetRange.BottomRowIndex
            ' The wait message stays open through the load. Each exit path (the header return, the
            ' licence return, the end of processing and the Catch) calls CloseWaitMessage.
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(35809))

            ' A blank B4 with a filled B5 stops the load. A message is written into B4, cells B4
            ' to F4 (columns 1 to 5 of row index 3) turn red, and the method returns before any
            ' row is validated or the table is built.
            If Trim(AppStartup.SummarySheet.Cells(3, 1).DisplayText.ToString) = "" And Trim(AppStartup.SummarySheet.Cells(4, 1).DisplayText.ToString) <> "" Then
                ' The message text replaces whatever was in B4, so the user sees in that cell why
                ' the load stopped.
                AppStartup.SummarySheet.Cells(3, 1).Value = StringDecoder.ReadString(51928)
                For CellColor As Integer = 1 To 5 Step 1
                    AppStartup.SummarySheet.Cells(3, CellColor).FillColor = System.Drawing.Color.Red
                Next
                ' The wait message is closed before Return so that it does not stay on screen when
                ' the load is refused.
                AppStartup.CloseWaitMessage()
                Return
            Else
                MyMax = 0
                ' Counts the unbroken run of non-blank cells in column 4 from row index 1. The
                ' first blank cell ends the count, so rows after a gap are never seen. Example:
                ' column 4 filled at indexes 1 to 5 and blank at 6 gives MyMax = 5.
                For i As Integer = 1 To cursheetRange.BottomRowIndex Step 1
                    ' A cell that holds only spaces counts as blank here because of Trim, so it
                    ' also ends the count.
                    If Trim(AppStartup.SummarySheet.Cells(i, 4).DisplayText.ToString) = "" Then Exit For
                    MyMax = MyMax + 1
                Next
                ' Above 50000 rows, LicenseValidator.SubmitTdsReturn runs and its result is kept
                ' in AppStartup.IsReady and logged. Only a False result together with more than
                ' 100000 rows stops the load. From 50001 to 100000 rows the load continues
                ' whatever the result, and at 50000 or fewer the call is skipped.
                If MyMax > 50000 Then
                    ' The call gets the assessee label text, the last character of
                    ' _exportFilePath, the download URL and the row count. Its Boolean result is
                    ' stored in the shared IsReady and is also used by the check just below.
                    AppStartup.IsReady = LicenseValidator.SubmitTdsReturn(lblAssessName.Text, Strings.Right(_exportFilePath, 1), AppStartup.DownloadUrl, MyMax)
                    AppStartup.WriteLog(StringDecoder.ReadString(68167), StringDecoder.ReadString(78537) & AppStartup.IsReady, StringDecoder.ReadString(68373))
                    If AppStartup.IsReady = False Then
                        If MyMax > 100000 Then
                            AppStartup.CloseWaitMessage()
                            ' The message box comes after CloseWaitMessage, so the wait message is
                            ' not left over it, and Return then skips the table build and all row
                            ' checks.
                            MessageBox.Show(StringDecoder.ReadString(68406), StringDecoder.ReadString(29410))
                            Return
                        End If
                    End If
                End If
                ' This log entry is written on every path that gets past the licence check,
                ' whether or not SubmitTdsReturn was called.
                AppStartup.WriteLog(StringDecoder.ReadString(68167), StringDecoder.ReadString(52022), StringDecoder.ReadString(68373))

                ' The wait message is reset to empty text here. The row loop replaces it with a
                ' progress line for each row.
                AppStartup.ShowWaitMessage("")
                If MyMax > 0 Then
                    ' The table and its columns are created only when MyMax is above zero. This
                    ' method fills just the four Decimal columns named by ReadString(15639),
                    ' 23733, 52717 and 55911; the others stay DBNull in the rows added here.
                    _deducteeTable = New System.Data.DataTable()
                    ' The column names come from resources. Later code fills rows by these same
                    ' names, so the ReadString calls used with MyRow below must give exactly the
                    ' names used here.
                    Dim MyColumn As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(53115), GetType(Integer))
                    Dim genDeductDate As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(68610), GetType(String))
                    Dim genAmount As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(15639), GetType(Decimal))
                    Dim genAmountBR As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(23733), GetType(Decimal))
                    Dim genDeemed As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(52717), GetType(Decimal))
                    Dim genIncomeTax As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(53285), GetType(Decimal))
                    Dim genSurcharge As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(53314), GetType(Decimal))
                    Dim genEducess As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(55911), GetType(Decimal))
                    Dim genTotal As DataColumn = _deducteeTable.Columns.Add(StringDecoder.ReadString(23811), GetType(Decimal))
                    ' The formula is placed in A1-style row MyMax + 2, which is zero-based index
                    ' MyMax + 1, the row just below the last counted row. Example: MyMax = 5 puts
                    ' it in row 7, index 6. The code after the row loop reads this same index in
                    ' columns 13 and 15.
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(78592) & CStr(MyMax + 2)).Formula = StringDecoder.ReadString(78605)
                    ' PasteSpecial.Formulas copies only the formula from the first cell to the
                    ' target cell on the same row. The next line then copies it to one more cell.
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(78634) & CStr(MyMax + 2)).CopyFrom(AppStartup.SummarySheet.Range(StringDecoder.ReadString(78592) & CStr(MyMax + 2)), PasteSpecial.Formulas)
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(78643) & CStr(MyMax + 2)).CopyFrom(AppStartup.SummarySheet.Range(StringDecoder.ReadString(78592) & CStr(MyMax + 2)), PasteSpecial.Formulas)
                    ' The source cell is cleared after both copies are made, so only the two
                    ' target cells keep the formula.
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(78592) & CStr(MyMax + 2)).Clear()
                End If
                ' Processing starts at index 2, which is A1 row 3. Index 1 is included in the
                ' MyMax count but is never validated or added. When MyMax is 0 or 1 this loop does
                ' not run, so a table that was not created is never touched.
                For i As Integer = 2 To MyMax Step 1
                    ' NewRow makes a row with the table's nine columns, but the row is not yet in
                    ' the table. It is added only at the end of the iteration, after the column
                    ' cases have filled it.
                    Dim MyRow As DataRow = _deducteeTable.NewRow
                    ' MyTaxRate is declared inside the loop, so it starts at 0 for every row and
                    ' only Case 8 of the same row changes it.
                    Dim MyTaxRate As Double = 0

                    ' A row with columns 0, 2 and 4 all blank ends the loop, even if rows below it
                    ' are filled. A row with any of the three filled is still processed.
                    If Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString) = "" And Trim(AppStartup.SummarySheet.Cells(i, 4).DisplayText.ToString) = "" _
                        And Trim(AppStartup.SummarySheet.Cells(i, 2).DisplayText.ToString) = "" Then Exit For

                    ' Column 27 holds the row status. A matching status switches the corresponding
                    ' shared mode on, and nothing in this method switches it back off. The
                    ' ReadString(50190) status sets IsVerbose as well as IsDebugMode.
                    strStatus = AppStartup.SummarySheet.Cells(i, 27).DisplayText
                    If AppStartup.IsAutoMode = False Then
                        If UCase(Strings.Trim(strStatus)) = Strings.UCase(StringDecoder.ReadString(60194)) Then
                            AppStartup.IsAutoMode = True
                        End If
                    End If
                    If AppStartup.IsVerbose = False Then
                        If UCase(Strings.Trim(strStatus)) = Strings.UCase(StringDecoder.ReadString(52093)) Then
                            AppStartup.IsVerbose = True
                        End If
                    End If
                    If AppStartup.IsDebugMode = False Then
                        If UCase(Strings.Trim(strStatus)) = Strings.UCase(StringDecoder.ReadString(50190)) Then
                            AppStartup.IsDebugMode = True
                            AppStartup.IsVerbose = True
                        End If
                    End If

                    ' The progress text shows the total MyMax and the count of rows added so far.
                    ' That count does not yet include the current row, because the current row is
                    ' added only at the end of the iteration.
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(35183) & CStr(MyMax) & StringDecoder.ReadString(35228) & CStr(_addedRowCount))
                    ' Only rows with one of these three statuses get the column checks. Any other
                    ' row is still counted and added to _deducteeTable, but with empty amount
                    ' columns and its fills unchanged.
                    If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) _
                    Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) _
                    Or UCase(Strings.Trim(strStatus)) = Strings.UCase(StringDecoder.ReadString(60194)) Then

                        ' Columns are visited strictly in ascending order, and later cases rely on
                        ' that. strSectionCode is captured at column 2, MyTaxRate at column 8 and
                        ' _cellText at column 9 before column 19 reads them. Column 22 loads
                        ' strBSRCode before column 34 uses it. Column 15 is rewritten before
                        ' column 18 reads it. Reordering or dropping a case changes what these
                        ' later checks see. Columns with no matching Case, such as 17, 41, 42 and
                        ' 45, get no check of their own, though other cases read some of them.
                        Dim ExcelCol As Integer = 0
                        ' The While loop visits column indexes 0 through 53, one at a time. The
                        ' increment is at the bottom, so an Exit Select inside a case still moves
                        ' on to the next column.
                        While ExcelCol < 54
                            Select Case ExcelCol
                                Case 0
                                    ' Each checked cell is first reset to white, so a value fixed
                                    ' since the last run loses its old red fill.
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                    ' A blank code is reported as an error. A filled code is
                                    ' passed to HighlightInvalidCell for further checking.
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = "" Then
                                        AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    Else
                                        ' HighlightInvalidCell gets the row and column indexes and
                                        ' works on the cell itself. This case does not look at its
                                        ' result.
                                        Call HighlightInvalidCell(i, ExcelCol)
                                    End If
                                    ' The trimmed upper-case text is written back only after the
                                    ' checks, so the checks see the value as typed.
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).SetValue(Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString).ToUpper)
                                Case 1
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White

                                    ' From version 2023, column 1 is derived from the section code
                                    ' in column 2 instead of being checked by CheckValueIsOneOrTwo.
                                    ' Column 2 is read straight from the cell because its Case
                                    ' runs after this one, so strSectionCode would still hold the
                                    ' previous row's value.
                                    If AppStartup.VersionText >= 2023.0 Then

                                        Select Case Strings.UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 2).DisplayText))
                                            Case StringDecoder.ReadString(34445), StringDecoder.ReadString(34487), StringDecoder.ReadString(34466)
                                                ' For these three section codes a blank column 1
                                                ' gets the ReadString(37229) default; a filled one
                                                ' is left as it is.
                                                If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText).Trim = "" Then
                                                    AppStartup.SummarySheet.Cells(i, ExcelCol).SetValue(StringDecoder.ReadString(37229))
                                                End If
                                            Case Else

                                                ' Any other section code takes its column 1 value
                                                ' from BuildRateMessage. When the result is empty or
                                                ' equals ReadString(78652), the cell is left
                                                ' unchanged.
                                                Dim MyPanRef As String = BuildRateMessage(i, ExcelCol, Strings.UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 2).DisplayText)))
                                                If MyPanRef <> StringDecoder.ReadString(78652) And MyPanRef <> "" Then
                                                    ' Value receives the text returned by
                                                    ' BuildRateMessage as it is. Unlike columns 0 and 2,
                                                    ' it is not trimmed or upper-cased here.
                                                    AppStartup.SummarySheet.Cells(i, ExcelCol).Value = MyPanRef
                                                End If
                                        End Select

                                    Else
                                        ' Before version 2023, column 1 is not derived. It is only
                                        ' checked, by CheckValueIsOneOrTwo.
                                        CheckValueIsOneOrTwo(i, ExcelCol)
                                    End If
                                Case 2
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                    ' Kept raw, untrimmed and in its original case, for the column
                                    ' 34 to 44 checks, which trim and upper-case it before
                                    ' comparing. The cell itself is rewritten upper-case at the
                                    ' end of this case.
                                    strSectionCode = AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString
                                    ' The test is run on the upper-cased text, so lower-case input
                                    ' passes in the same way as upper-case. The cell is then
                                    ' rewritten upper-case below.
                                    If Not IsPlaceholderOrSevenDigits(Strings.UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText))) Then
                                        AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(68722), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).SetValue(Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString).ToUpper)
                                Case 3
                                    ' Column 3 is handled only by CheckPanRef. Unlike columns 0 to
                                    ' 2, this case does not reset its fill to white first.
                                    CheckPanRef(i, ExcelCol)

                                Case 4
                                    ' Column 4 must be filled. Like columns 5 and 6, it is not
                                    ' reset to white here, so only a failed check changes its fill
                                    ' in this case.
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = "" Then
                                        AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(68745), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If
                                Case 5
                                    ' A blank column 5 is turned red and reported. The Threshold
                                    ' sum below still runs for that row.
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = "" Then
                                        AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74485), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If
                                    ' Only non-negative amounts add to Threshold. Example: three
                                    ' rows that ParseAmount reads as 1000, -50 and 200 give
                                    ' Threshold = 1200.
                                    If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) >= 0 Then
                                        AppStartup.Threshold = AppStartup.Threshold + TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)
                                    End If
                                Case 6
                                    ' A blank date and an invalid date get the same message,
                                    ' ReadString(69668).
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = "" Then
                                        AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(69668), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    Else
                                        ' A filled date that IsValidDate rejects gets the same
                                        ' message as a blank one.
                                        If Not IsValidDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(69668), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            ' Exit Select ends this case early. The column index
                                            ' is still increased at the bottom of the loop.
                                            Exit Select
                                        End If

                                    End If
                                Case 7

                                    ' The comparison date is the ReadString(31773) text followed
                                    ' by VersionText + 1; version 2023 gives that text followed by
                                    ' 2024. It depends only on VersionText, so once set it stays
                                    ' the same for later rows. CDate throws if either side is not
                                    ' a valid date, and the Catch then ends the run.
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 14).DisplayText) <> "" Then
                                        dblValue = Val(AppStartup.VersionText) + 1
                                        strPaymentDate = StringDecoder.ReadString(31773) & CStr(dblValue)
                                    End If
                                    ' Column 7 is always overwritten. It gets ReadString(958) only
                                    ' when it is blank, the column 14 date equals the computed
                                    ' date and the version is below 2010. Every other case gets
                                    ' ReadString(955), including a column 7 that already held
                                    ' text.
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = "" And strPaymentDate <> "" And TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 14).DisplayText) <> "" Then
                                        ' Both sides go through CDate, so the dates are compared
                                        ' as dates and not as text.
                                        If CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 14).DisplayText)) = CDate(strPaymentDate) Then
                                            If AppStartup.VersionText < 2010 Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).Value = StringDecoder.ReadString(958)
                                            Else
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).Value = StringDecoder.ReadString(955)
                                            End If
                                        Else
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).Value = StringDecoder.ReadString(955)
                                        End If
                                    Else
                                        AppStartup.SummarySheet.Cells(i, ExcelCol).Value = StringDecoder.ReadString(955)
                                    End If
                                Case 8
                                    ' CheckRateAmount runs first and works on the cell. The income
                                    ' code rule below adds a second check on the same column 8
                                    ' value.
                                    CheckRateAmount(i, ExcelCol)

                                    If AppStartup.VersionText > 2009 Then
                                        If Strings.UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 2).DisplayText)) = StringDecoder.ReadString(34445) Or Strings.UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 2).DisplayText)) = StringDecoder.ReadString(34466) Or Strings.UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 2).DisplayText)) = StringDecoder.ReadString(34487) Then
                                            Dim MyRateValue As Double = TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)
                                        End If
                                    End If
                                    ' Column 0 is read again here instead of reusing a value from
                                    ' Case 0, because Case 0 keeps none.
                                    Dim strIncomeCode As String = TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText)
                                    Dim strTaxRate As String = TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)
                                    ' MyTaxRate keeps the column 8 rate for the column 19 checks
                                    ' of the same row. It is reset to 0 at the start of each row,
                                    ' so a row whose status skips validation leaves it at 0.
                                    MyTaxRate = TextHelper.ParseAmount(strTaxRate)
                                    ' For income code ReadString(34556), a positive rate on a
                                    ' column 6 date on or after ReadString(34610) must equal 2 by
                                    ' Val. Example: 2.00 passes and 2.5 is flagged. A zero rate is
                                    ' not checked here.
                                    If TextHelper.ParseAmount(strTaxRate) > 0 And strIncomeCode = StringDecoder.ReadString(34556) Then
                                        ' AndAlso stops at the first False term. CDate therefore
                                        ' runs only after IsValidDate has accepted the column 6
                                        ' text, and a bad date cannot throw here.
                                        If (Val(strTaxRate) <> 2.0) AndAlso TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText) <> "" AndAlso IsValidDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText)) AndAlso (CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText)) >= CDate(StringDecoder.ReadString(34610))) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74552), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If

                                Case 9
                                    ' _cellText is cleared and then read fresh, so this row's
                                    ' column 9 text replaces whatever Case 47 or 48 of the
                                    ' previous row left in it.
                                    _cellText = ""
                                    _cellText = TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)
                                    ' Column 9 must be exactly one of the two values that column 7
                                    ' is set to. Its text stays in _cellText, and the column 19
                                    ' checks compare _cellText rather than column 19's own text.
                                    If Not Strings.Trim(_cellText) = StringDecoder.ReadString(958) And Not Strings.Trim(_cellText) = StringDecoder.ReadString(955) Then
                                        AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(78667), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If

                                Case 10
                                    ' The normalized amount is stored in the table whether or not
                                    ' the cell passes the checks.
                                    CheckAmount(i, ExcelCol)
                                    ' MyRow is indexed by the resource name of the column added as
                                    ' genAmount. Storing the value here means the table row gets
                                    ' an amount even when the checks flag it.
                                    MyRow(StringDecoder.ReadString(15639)) = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)
                                    ' The amount is flagged when more than two characters follow
                                    ' the first ReadString(34631) in the text. Example: length 7
                                    ' with the marker at position 4 leaves three characters after
                                    ' it, and 7 - 2 = 5 > 4 flags it. Length 6 gives 4 > 4, which
                                    ' passes. Only the column 10 and 13 checks add to SheetIndex.
                                    If InStr(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(34631)) > 0 Then
                                        If Len(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) - 2 > InStr(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(34631)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AppStartup.SheetIndex = AppStartup.SheetIndex + 1
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74636), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                Case 11
                                    ' Column 11 is checked in the same way as column 10, except
                                    ' that its decimal-place failure is not added to SheetIndex.
                                    ' Its value is stored only after the checks.
                                    CheckAmount(i, ExcelCol)
                                    If InStr(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(34631)) > 0 Then
                                        If Len(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) - 2 > InStr(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(34631)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74659), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    ' NormalizeValue of the column 11 text goes into the column
                                    ' created as genAmountBR.
                                    MyRow(StringDecoder.ReadString(23733)) = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)
                                Case 12
                                    ' Column 12 follows the column 11 pattern. It has its own
                                    ' message, ReadString(74694), and is stored in the column
                                    ' created as genDeemed.
                                    CheckAmount(i, ExcelCol)
                                    If InStr(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(34631)) > 0 Then
                                        If Len(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) - 2 > InStr(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(34631)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74694), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    ' This puts the column 12 value into the genDeemed table
                                    ' column. Column 13 later adds this same cell text into its
                                    ' sum.
                                    MyRow(StringDecoder.ReadString(52717)) = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)

                                Case 13
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                    ' Column 13 is overwritten with the sum of columns 10, 11 and
                                    ' 12 before CheckAmount and MarkAmountMismatch run, so both
                                    ' see the computed sum. Example: 1000, 50 and 10 give 1060,
                                    ' which is written to the cell, added to _differenceAmount and
                                    ' stored in the table.
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).SetValue(TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, 10).DisplayText) + TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, 11).DisplayText) + TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, 12).DisplayText))
                                    ' Val reads the DisplayText just set, so the formatted sum is
                                    ' what gets added to _differenceAmount. Example: sums of 1060
                                    ' and 940 on two rows give _differenceAmount = 2000.
                                    _differenceAmount = _differenceAmount + Val(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)

                                    CheckAmount(i, ExcelCol)
                                    ' MarkAmountMismatch runs after CheckAmount on the same
                                    ' computed value. Both only see the sum, never what the user
                                    ' typed in column 13.
                                    MarkAmountMismatch(i, ExcelCol)
                                    If InStr(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(34631)) > 0 Then
                                        If Len(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) - 2 > InStr(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(34631)) Then
                                            AppStartup.SheetIndex = AppStartup.SheetIndex + 1
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74739), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If

                                    ' The column 13 sum goes into the genEducess table column. It
                                    ' is the last of the four Decimal columns this method fills.
                                    MyRow(StringDecoder.ReadString(55911)) = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText)
                                Case 14
                                    ' A cell that IsFlaggedCell accepts gets no further check here
                                    ' apart from CheckRateAmountNill below. Otherwise the
                                    ' quarter-date check runs, unless the status is
                                    ' ReadString(52274).
                                    If IsFlaggedCell(i, ExcelCol) = True Then
                                        If Val(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText & "") = 0 Then
                                        End If
                                    Else
                                        ' strStatus is reloaded from column 27 before the
                                        ' quarter-date check. It holds the same cell as at the
                                        ' start of the row, so the skip depends on this row's
                                        ' status.
                                        strStatus = AppStartup.SummarySheet.Cells(i, 27).DisplayText
                                        If UCase(Strings.Trim(strStatus)) <> StringDecoder.ReadString(52274) Then CheckQuarterDate(i, ExcelCol)
                                    End If
                                    ' CheckRateAmountNill runs for every validated row, whichever
                                    ' branch above was taken.
                                    CheckRateAmountNill(i)
                                ' Like column 13, the sum uses NormalizeValue of columns 10 to 12.
                                ' Example: 1000, 50 and 10 write 1060 here too.
                                Case 15
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                    ' Column 15 gets the same sum as column 13, but only after
                                    ' Case 14 has run. Anything Case 14 reads from column 15 is
                                    ' therefore the value from before this write.
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).SetValue(TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, 10).DisplayText) + TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, 11).DisplayText) + TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells(i, 12).DisplayText))
                                    CheckAmount(i, ExcelCol)

                                Case 16
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                    ' Column 16 is reset to white, and HighlightLongText then
                                    ' decides whether it turns red.
                                    HighlightLongText(i, ExcelCol)
                                Case 18
                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                    ' Column 18 is reset to white first, then turned red when
                                    ' IsFlaggedCell does not return True.
                                    If Not IsFlaggedCell(i, ExcelCol) = True Then
                                        AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                        AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(68788), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If
                                    ' Column 15 now holds the sum written by Case 15, so a
                                    ' positive total requires column 18 to be filled.
                                    If Val(AppStartup.SummarySheet.Cells(i, 15).DisplayText.ToString) > 0 Then
                                        If AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString = "" Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74936), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                Case 19
                                    ' CheckCertificateNoLength looks at column 19 first. The rules
                                    ' below add further checks on the same cell based on other
                                    ' columns of the row.
                                    CheckCertificateNoLength(i, ExcelCol)
                                    ' MyDeducteeCode is the raw column 0 text, without trimming or
                                    ' upper-casing. The comparisons below are therefore exact.
                                    Dim MyDeducteeCode As String = TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText)
                                    ' This covers income code ReadString(34556) with a zero rate
                                    ' in column 8 and zero in column 18, where column 19's own
                                    ' text must fit the column 6 date. ReadString(955) is rejected
                                    ' before the ReadString(34610) date, and a blank value is
                                    ' rejected on or after it.
                                    If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 8).DisplayText) = 0 And Val(TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 18).DisplayText)) = 0 And TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText).ToString = StringDecoder.ReadString(34556) Then
                                        ' CDate is applied to the column 6 text here without an
                                        ' IsValidDate guard. Text that is not a date throws, and
                                        ' the Catch then ends the run.
                                        If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = StringDecoder.ReadString(955) And CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText)) < CDate(StringDecoder.ReadString(34610)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        ElseIf TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = "" And CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText)) >= CDate(StringDecoder.ReadString(34610)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    End If
                                    ' From version 2020, four deductee codes each have a rate
                                    ' floor. Below it, _cellText (the column 9 text) must be one
                                    ' of the listed values. The floors are 3.75 for
                                    ' ReadString(34700), 7.5 for 34717, 22.5 for 35272 and 10 for
                                    ' 35289, the last with its own two allowed values. A rate
                                    ' equal to the floor is not checked.
                                    If AppStartup.VersionText >= 2020 Then
                                        If MyDeducteeCode = StringDecoder.ReadString(34700) And Val(MyTaxRate) < 3.75 Then
                                            ' For the first three codes the allowed values are
                                            ' ReadString(29881), 34644 and 34823. Example:
                                            ' ReadString(34700) with a rate of 2 and _cellText
                                            ' equal to 34644 passes, while any other text is
                                            ' flagged.
                                            If Not _cellText = StringDecoder.ReadString(29881) And Not _cellText = StringDecoder.ReadString(34644) And Not _cellText = StringDecoder.ReadString(34823) Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        ElseIf MyDeducteeCode = StringDecoder.ReadString(34717) And Val(MyTaxRate) < 7.5 Then
                                            If Not _cellText = StringDecoder.ReadString(29881) And Not _cellText = StringDecoder.ReadString(34644) And Not _cellText = StringDecoder.ReadString(34823) Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        ElseIf MyDeducteeCode = StringDecoder.ReadString(35272) And Val(MyTaxRate) < 22.5 Then
                                            If Not _cellText = StringDecoder.ReadString(29881) And Not _cellText = StringDecoder.ReadString(34644) And Not _cellText = StringDecoder.ReadString(34823) Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        ElseIf MyDeducteeCode = StringDecoder.ReadString(35289) And Val(MyTaxRate) < 10 Then
                                            If _cellText <> StringDecoder.ReadString(34826) And _cellText <> StringDecoder.ReadString(34644) Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        End If
                                    End If

                                    ' From version 2021, this covers deductee code
                                    ' ReadString(35306) on a column 6 date on or after
                                    ' ReadString(34517). A zero rate needs _cellText to be
                                    ' ReadString(34641) or 35315. A rate above 0 and below 20
                                    ' needs _cellText to be 34644, unless column 42 is 34641.
                                    ' combinedValue is Val of column 8 and MyMobileValue the
                                    ' trimmed column 42 text.
                                    If AppStartup.VersionText >= 2021 Then
                                        ' Val reads only the leading number from the trimmed
                                        ' column 8 text. Example: "10.5" gives 10.5 and a blank
                                        ' gives 0.
                                        Dim combinedValue As Double = Val(AppStartup.SummarySheet.Cells(i, 8).DisplayText.Trim)
                                        Dim MyMobileValue As String = AppStartup.SummarySheet.Cells(i, 42).DisplayText.Trim
                                        If MyDeducteeCode = StringDecoder.ReadString(35306) Then
                                            ' The date test uses CDate on column 6 without a
                                            ' validity guard, so a non-date there throws into the
                                            ' Catch whenever this code runs.
                                            If (CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText)) >= CDate(StringDecoder.ReadString(34517))) And (_cellText.ToUpper <> StringDecoder.ReadString(34641)) And (_cellText.ToUpper <> StringDecoder.ReadString(35315)) And combinedValue = 0 Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            ElseIf (CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText)) >= CDate(StringDecoder.ReadString(34517))) And (_cellText.ToUpper <> StringDecoder.ReadString(34644)) And combinedValue > 0 And combinedValue < 20 And MyMobileValue <> StringDecoder.ReadString(34641) Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        End If
                                    End If

                                    ' This covers deductee code ReadString(34578) with a zero
                                    ' rate, zero in column 18 and a blank column 14. _cellText
                                    ' must equal ReadString(29797) from the ReadString(34650) date
                                    ' on, and must not equal it before that date.
                                    If (TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 8).DisplayText) = 0 And Val(TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 18).DisplayText)) = 0) And Strings.Trim(AppStartup.SummarySheet.Cells(i, 14).DisplayText.ToString) = "" And MyDeducteeCode = StringDecoder.ReadString(34578) Then
                                        If _cellText = StringDecoder.ReadString(29797) And CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText)) < CDate(StringDecoder.ReadString(34650)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        ElseIf (_cellText = "" Or _cellText <> StringDecoder.ReadString(29797)) And CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 6).DisplayText)) >= CDate(StringDecoder.ReadString(34650)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If

                                    End If

                                    ' This applies only when column 14 holds a date from
                                    ' ReadString(34781) up to but not including ReadString(34517).
                                    ' Codes other than ReadString(34578) with a positive column 5
                                    ' amount then need IsPassingResult to accept column 0 and the
                                    ' rate, or _cellText to be filled. Outside that range,
                                    ' IsValidAmountForCodeSet1 applies to every code, except that
                                    ' ReadString(35306) is exempt when column 42 is
                                    ' ReadString(34641). In both cases column 8 is filled red
                                    ' while the error entry cites column 19.
                                    If AppStartup.SummarySheet.Cells(i, 14).DisplayText.ToString <> "" Then
                                        ' Both date bounds come from resources and use CDate, so a
                                        ' column 14 that is filled but not a date throws into the
                                        ' Catch.
                                        If ((CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 14).DisplayText)) >= CDate(StringDecoder.ReadString(34781))) And (CDate(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 14).DisplayText)) < CDate(StringDecoder.ReadString(34517)))) Then
                                            If MyDeducteeCode <> StringDecoder.ReadString(34578) Then
                                                If Val(AppStartup.SummarySheet.Cells(i, 5).DisplayText) > 0 Then
                                                    ' Both conditions are needed: IsPassingResult must
                                                    ' reject column 0 with the rate, and column 9 must
                                                    ' have been blank.
                                                    If Not IsPassingResult(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString, AppStartup.SummarySheet.Cells(i, 8).DisplayText.ToString) And _cellText = "" Then
                                                        AppStartup.SummarySheet.Cells(i, 8).FillColor = System.Drawing.Color.Red
                                                        AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                    End If

                                                End If
                                            End If

                                        ElseIf Val(AppStartup.SummarySheet.Cells(i, 5).DisplayText) > 0 Then
                                            Dim MyMobileCode As String = AppStartup.SummarySheet.Cells(i, 42).DisplayText.Trim
                                            ' When IsValidAmountForCodeSet1 rejects the pair and
                                            ' column 9 was blank, the branches below decide, by
                                            ' deductee code and column 42, whether the row is
                                            ' reported.
                                            If Not IsValidAmountForCodeSet1(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString, AppStartup.SummarySheet.Cells(i, 8).DisplayText.ToString) And _cellText = "" Then
                                                If MyDeducteeCode = StringDecoder.ReadString(35306) And MyMobileCode <> StringDecoder.ReadString(34641) Then
                                                    AppStartup.SummarySheet.Cells(i, 8).FillColor = System.Drawing.Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                ElseIf MyDeducteeCode <> StringDecoder.ReadString(35306) Then
                                                    AppStartup.SummarySheet.Cells(i, 8).FillColor = System.Drawing.Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(35640), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' This block re-reads the row status and chooses a column 19
                                    ' rule by status. The error entries here pass i as the row
                                    ' number, while most entries above pass i + 1.
                                    If AppStartup.VersionText > 2009 Then
                                        strStatus = AppStartup.SummarySheet.Cells(i, 27).DisplayText.ToString
                                        If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52274) Then
                                            ' The second test reads the same column 27 cell as
                                            ' strStatus. The entry is added without changing any
                                            ' fill.
                                            If UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 27).DisplayText.ToString)) = StringDecoder.ReadString(34647) Then
                                                Call AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        ElseIf UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) Then
                                            If Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) <> "" Then
                                                If UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = StringDecoder.ReadString(34647) Then
                                                    Dim myc2 As Integer = CInt(Val(Trim(AppStartup.SummarySheet.Cells(i, 13).DisplayText.ToString)))
                                                    Dim myc3 As Integer = CInt(Val(Trim(AppStartup.SummarySheet.Cells(i, 21).DisplayText.ToString)))
                                                    Dim myc4 As Integer = CInt(Val(Trim(AppStartup.SummarySheet.Cells(i, 15).DisplayText.ToString)))
                                                    Dim myc5 As Integer = CInt(Val(Trim(AppStartup.SummarySheet.Cells(i, 24).DisplayText.ToString)))
                                                End If
                                            ElseIf Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) = "" Then
                                                ' This path tests the section codes against column
                                                ' 3, not column 2. Its inner check adds an entry
                                                ' only when column 19 is filled and differs from
                                                ' ReadString(34647).
                                                If UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 3).DisplayText.ToString)) = StringDecoder.ReadString(34445) Or UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 3).DisplayText.ToString)) = StringDecoder.ReadString(34466) Or UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 3).DisplayText.ToString)) = StringDecoder.ReadString(34487) Then
                                                    If Val(Strings.Trim(AppStartup.SummarySheet.Cells(i, 9).DisplayText.ToString)) > 19 Then
                                                        Dim myc1 = Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                                    End If
                                                    If Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) <> "" Then
                                                        If UCase(Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) <> StringDecoder.ReadString(34647) Then
                                                            Call AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        ElseIf UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) Then

                                            ' For the three section codes in column 2, a filled
                                            ' column 19 must be ReadString(34647) when
                                            ' upper-cased. A blank one is not reported.
                                            If UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 2).DisplayText.ToString)) = StringDecoder.ReadString(34445) Or UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 2).DisplayText.ToString)) = StringDecoder.ReadString(34466) Or UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 2).DisplayText.ToString)) = StringDecoder.ReadString(34487) Then
                                                If Val(Strings.Trim(AppStartup.SummarySheet.Cells(i, 8).DisplayText.ToString)) > 19 Then
                                                    Dim myc1 = Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                                End If
                                                If Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) <> "" Then
                                                    If UCase(Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) <> StringDecoder.ReadString(34647) Then
                                                        Call AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                    End If
                                                End If
                                            Else
                                                ' For other section codes, strStatus is reloaded
                                                ' from column 27 before the allowed-value test
                                                ' below.
                                                strStatus = AppStartup.SummarySheet.Cells(i, 27).DisplayText.ToString
                                                If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52274) Then
                                                    Dim MyC1 = Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                                End If
                                                If Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) <> "" Then
                                                    ' The four listed values pass with no action. Any
                                                    ' other filled column 19 text is reported through
                                                    ' the Else branch, with no fill change.
                                                    If UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = StringDecoder.ReadString(34644) Or UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = StringDecoder.ReadString(34641) Or UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = StringDecoder.ReadString(35315) Or UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = StringDecoder.ReadString(34826) Then
                                                    Else
                                                        Call AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                ' These column indexes share one case and are told apart by the If
                                ' chain below. An index with no branch, such as 21, 23 to 26, 28,
                                ' 38 to 40, 49, 50, 52 or 53, gets no check.
                                Case 20, 21, 22, 23, 24, 25, 26, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38, 39, 40, 43, 44, 46, 47, 48, 49, 50, 51, 52, 53
                                    If ExcelCol = 20 Then
                                        ' The column 20 branch runs only when the trimmed,
                                        ' upper-cased text equals ReadString(34641). It then looks
                                        ' at the first character and the length of the same text,
                                        ' from the ReadString(34802) date in column 14 onwards.
                                        If UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = StringDecoder.ReadString(34641) Then
                                            If UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) <> "" Then
                                                ' AndAlso makes CDate run only when column 14 is
                                                ' filled. A filled non-date still throws into the
                                                ' Catch.
                                                If Strings.Trim(AppStartup.SummarySheet.Cells(i, 14).DisplayText.ToString) <> "" AndAlso CDate(Strings.Trim(AppStartup.SummarySheet.Cells(i, 14).DisplayText.ToString)) >= CDate(StringDecoder.ReadString(34802)) Then
                                                    If Not (((Strings.Left(UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 20).DisplayText.ToString)), 1) = StringDecoder.ReadString(34823)) Or (Strings.Left(UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, 20).DisplayText.ToString)), 1) = StringDecoder.ReadString(34826))) And Strings.Len(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = 10) Then
                                                        Exit Select
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ElseIf ExcelCol = 22 Then
                                        Dim myc1 As Integer
                                        ' strStatus is loaded here from column 27. The later
                                        ' branches for columns 34 to 37 and 43 compare it without
                                        ' reading the cell again.
                                        strStatus = AppStartup.SummarySheet.Cells(i, 27).DisplayText.ToString
                                        myc1 = UCase(Strings.Trim(strStatus)) <> StringDecoder.ReadString(50190)

                                        ' strBSRCode is taken from column 43 here, ahead of Case
                                        ' 43, so the column 34 to 37 branches of this row see this
                                        ' row's value rather than the previous row's.
                                        strBSRCode = TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 43).DisplayText)
                                    ElseIf ExcelCol = 29 Then
                                        ' strPANStatus restarts at column 29 for each validated
                                        ' row and grows in the later column branches, joined by
                                        ' ReadString(29794).
                                        strPANStatus = Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                    ElseIf ExcelCol = 30 Then
                                        ' Each branch from column 30 to 34 appends the separator
                                        ' ReadString(29794) and the trimmed cell text. Example:
                                        ' columns 29 and 30 holding a and b give a, the separator,
                                        ' then b.
                                        strPANStatus = strPANStatus & StringDecoder.ReadString(29794) & Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                    ElseIf ExcelCol = 31 Then
                                        strPANStatus = strPANStatus & StringDecoder.ReadString(29794) & Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                    ElseIf ExcelCol = 32 Then
                                        strPANStatus = strPANStatus & StringDecoder.ReadString(29794) & Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                    ElseIf ExcelCol = 33 Then
                                        strPANStatus = strPANStatus & StringDecoder.ReadString(29794) & Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                    ElseIf ExcelCol = 34 Then
                                        strPANStatus = strPANStatus & StringDecoder.ReadString(29794) & Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)
                                        ' Rows whose column 0 is ReadString(35261) skip this
                                        ' branch and the column 35 to 37 branches. So do rows
                                        ' whose status is neither ReadString(50190) nor 52093.
                                        If Strings.Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString) <> StringDecoder.ReadString(35261) Then
                                            If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) Then
                                                If AppStartup.VersionText >= 2021 Then
                                                    ' The deductee code is compared with the raw column
                                                    ' 0 text from TextHelper.ToText, without trimming.
                                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(35306) Then
                                                        ' From version 2021, deductee code ReadString(35306)
                                                        ' needs column 43 to be ReadString(35318)
                                                        ' upper-cased or 35351. The red fill goes on column
                                                        ' 34 while the error entry cites column 43. Case 43
                                                        ' applies the same rule to column 43 itself.
                                                        If Strings.Trim(strBSRCode) <> Strings.UCase(StringDecoder.ReadString(35318)) And Strings.Trim(strBSRCode) <> StringDecoder.ReadString(35351) Then
                                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, 43).DisplayText.ToString, StringDecoder.ReadString(78785), AppStartup.SummarySheet.Cells(i, 43).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                        End If
                                                    End If
                                                End If
                                                ' MyMobileValue is the column 5 amount unless both
                                                ' column 5 and the column 8 rate are zero. Example:
                                                ' column 5 = 1000 with rate 0 gives 1000.
                                                Dim MyMobileValue As Double
                                                If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 5).DisplayText) = 0 And TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 8).DisplayText) = 0 Then
                                                    MyMobileValue = 0
                                                Else
                                                    MyMobileValue = TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 5).DisplayText)
                                                End If
                                                ' The column 43 checks below run only from version
                                                ' 2013, and only when the column 8 rate read by Val
                                                ' is below 20. Example: a rate of 20 or more skips
                                                ' them.
                                                If (AppStartup.VersionText >= 2013) And (Val(Strings.Trim(AppStartup.SummarySheet.Cells(i, 8).DisplayText.ToString)) < 20) Then

                                                    If Strings.Trim(strBSRCode) <> "" Then
                                                        ' strBSRCode is compared trimmed but not upper-cased
                                                        ' against the upper-cased resource values.
                                                        ' Lower-case text in column 43 therefore counts as
                                                        ' not matching.
                                                        If Strings.Trim(strBSRCode) <> Strings.UCase(StringDecoder.ReadString(35368)) And Strings.Trim(strBSRCode) <> Strings.UCase(StringDecoder.ReadString(35479)) And Strings.Trim(strBSRCode) <> Strings.UCase(StringDecoder.ReadString(35526)) And Strings.Trim(strBSRCode) <> Strings.UCase(StringDecoder.ReadString(35318)) And Strings.Trim(strBSRCode) <> StringDecoder.ReadString(35575) Then
                                                            If Not ((UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34445) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34466) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34487)) And MyMobileValue > 0) Then Exit Select

                                                        ElseIf Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35368)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35479)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35526)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35318)) Or Strings.Trim(strBSRCode) = StringDecoder.ReadString(35575) Then
                                                            If UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34445) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34466) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34487) Then
                                                                If strPANStatus = "" Then
                                                                    ' One entry is added for each of columns 28 to 33,
                                                                    ' all with message ReadString(78726) and row number
                                                                    ' i. No fills change.
                                                                    AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, 28).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, 28).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                                    AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, 29).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, 29).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                                    AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, 30).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, 30).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                                    AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, 31).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, 31).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                                    AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, 32).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, 32).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                                    AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, 33).DisplayText.ToString, StringDecoder.ReadString(78726), AppStartup.SummarySheet.Cells(i, 33).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    ElseIf ExcelCol = 35 Then
                                        ' Column 35 repeats the column 34 gates, but with a
                                        ' version 2016 floor. It adds a single entry citing column
                                        ' 34 when column 0 is blank or strPANStatus is empty.
                                        If Strings.Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString) <> StringDecoder.ReadString(35261) Then
                                            If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) Then
                                                If (AppStartup.VersionText >= 2016) And (Val(Strings.Trim(AppStartup.SummarySheet.Cells(i, 8).DisplayText.ToString)) < 20) Then
                                                    If Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35368)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35479)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35526)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35318)) Or Strings.Trim(strBSRCode) = StringDecoder.ReadString(35575) Then
                                                        If (UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34445) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34466) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34487)) Then
                                                            ' This entry cites column 34 even though the case is
                                                            ' running for column 35.
                                                            If (Strings.Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString) = "") Or (strPANStatus = "") Then AddErrorListItem(StringDecoder.ReadString(29541), i, AppStartup.SummarySheet.Cells(i, 34).DisplayText.ToString, StringDecoder.ReadString(78785), AppStartup.SummarySheet.Cells(i, 34).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ElseIf ExcelCol = 36 Then
                                        If Strings.Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString) <> StringDecoder.ReadString(35261) Then
                                            If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) Then
                                                If (AppStartup.VersionText >= 2016) And (Val(Strings.Trim(AppStartup.SummarySheet.Cells(i, 8).DisplayText.ToString)) < 20) Then
                                                    If Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35368)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35479)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35526)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35318)) Or Strings.Trim(strBSRCode) = StringDecoder.ReadString(35575) Then
                                                        If (UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34445) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34466) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34487)) Then
                                                            ' Columns 36 and 37 use the same gates as column 35.
                                                            ' Exit Select only leaves the case early, and the
                                                            ' loop then goes on to the next column.
                                                            If Not ((Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) = "") Or (strPANStatus = "")) Then
                                                                Exit Select
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ElseIf ExcelCol = 37 Then
                                        If Strings.Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString) <> StringDecoder.ReadString(35261) Then
                                            If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) Then
                                                If (AppStartup.VersionText >= 2016) And (Val(Strings.Trim(AppStartup.SummarySheet.Cells(i, 8).DisplayText.ToString)) < 20) Then
                                                    If Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35368)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35479)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35526)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35318)) Or Strings.Trim(strBSRCode) = StringDecoder.ReadString(35575) Then
                                                        If (UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34445) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34466) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34487)) Then
                                                            If Not ((Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString) = "") Or (strPANStatus = "")) Then
                                                                Exit Select
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ElseIf ExcelCol = 43 Then
                                        ' Column 43 is reread here; it is the same cell Case 22
                                        ' already read for this row.
                                        strBSRCode = TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 43).DisplayText)
                                        ' From version 2021 the column 43 rule is repeated here,
                                        ' with the red fill on column 43 itself instead of column
                                        ' 34.
                                        If AppStartup.VersionText >= 2021 Then
                                            If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(35306) Then
                                                ' Same column 43 rule as in the column 34 branch,
                                                ' with the fill and the error entry both on column
                                                ' 43.
                                                If Strings.Trim(strBSRCode) <> Strings.UCase(StringDecoder.ReadString(35318)) And Strings.Trim(strBSRCode) <> StringDecoder.ReadString(35351) Then
                                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(78785), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        End If
                                        ' From version 2013, a blank column 43 or one equal to
                                        ' ReadString(34644) or 34641 lets the case run to its end.
                                        ' Other values leave through Exit Select; nothing follows
                                        ' in this branch either way.
                                        If AppStartup.VersionText > 2012 Then
                                            If UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = "" Then
                                                If Not (UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093)) Then Exit Select
                                            ElseIf Not ((UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = StringDecoder.ReadString(34644)) Or (UCase(Strings.Trim(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString)) = StringDecoder.ReadString(34641))) Then
                                                Exit Select
                                            End If
                                        End If
                                    ElseIf ExcelCol = 44 Then
                                        ' Clearing strBSRCode at column 44 means the next row
                                        ' starts with it empty until its own Case 22 reads column
                                        ' 43.
                                        strBSRCode = ""
                                        If AppStartup.VersionText > 2012 Then
                                            If Strings.Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString) <> StringDecoder.ReadString(35261) = True Then
                                                strStatus = AppStartup.SummarySheet.Cells(i, 27).DisplayText.ToString
                                                If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) Then
                                                    If Strings.Trim(strBSRCode) <> "" Then
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If Strings.Trim(AppStartup.SummarySheet.Cells(i, 0).DisplayText.ToString) <> StringDecoder.ReadString(35261) Then
                                            If UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(50190) Or UCase(Strings.Trim(strStatus)) = StringDecoder.ReadString(52093) Then
                                                If Strings.Trim(strBSRCode) <> "" Then
                                                    If Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35368)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35479)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35526)) Or Strings.Trim(strBSRCode) = Strings.UCase(StringDecoder.ReadString(35318)) Or Strings.Trim(strBSRCode) = StringDecoder.ReadString(35575) Then
                                                        If UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34445) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34466) Or UCase(Strings.Trim(strSectionCode)) = StringDecoder.ReadString(34487) Then
                                                            If (AppStartup.VersionText >= 2016) And (Val(Strings.Trim(AppStartup.SummarySheet.Cells(i, 8).DisplayText.ToString)) < 20) Then
                                                                If Not ((Strings.Trim(strPANStatus) = "") Or (Strings.UCase(Trim(AppStartup.SummarySheet.Cells(i, 34).DisplayText.ToString)) = "") Or (Strings.UCase(Trim(AppStartup.SummarySheet.Cells(i, 35).DisplayText.ToString)) = "") Or (Strings.UCase(Trim(AppStartup.SummarySheet.Cells(i, 36).DisplayText.ToString)) = "")) Then Exit Select

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ElseIf ExcelCol = 46 Then
                                        ' Before version 2019, column 46 gets no check here.
                                        If AppStartup.VersionText >= 2019 Then
                                            ' From version 2019, column 46 may be filled only for
                                            ' income code ReadString(34556). When filled, it must
                                            ' equal the column 5 amount.
                                            If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) <> StringDecoder.ReadString(34556)) Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(75092), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If

                                            ' Both amounts go through ParseAmount, so a value that
                                            ' differs only in formatting from column 5 still
                                            ' matches.
                                            If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34556)) Then
                                                If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) <> TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 5).DisplayText) Then
                                                    AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                    AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(75311), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                                End If
                                            End If
                                        End If
                                    ElseIf ExcelCol = 47 Then
                                        ' _cellText is replaced here by column 19 upper-cased. The
                                        ' next row's Case 9 sets it again before column 19 of that
                                        ' row is checked.
                                        _cellText = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 19).DisplayText))
                                        ' Columns 47 and 48 belong to deductee code
                                        ' ReadString(34578) only; a filled cell under any other
                                        ' code is an error. For that code exactly one of the two
                                        ' must be filled. Both filled or both blank is reported on
                                        ' each column, and the filled one must equal the column 5
                                        ' amount. Example: column 47 = 5000, column 48 blank and
                                        ' column 5 = 5000 passes and leaves column 47 white.
                                        If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) <> StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(75092), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                                        End If
                                        If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) <> "") _
                                        And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(78842), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        ElseIf (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) = "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) <> "") _
                                         And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                        ElseIf (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) = "") _
                                         And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                        ElseIf (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(79020), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If

                                        If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) = "") _
                                        And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) <> TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 5).DisplayText) Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(75877), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        End If
                                        ' A filled column 47 needs a column 8 rate of at least
                                        ' 1.5, unless column 19 upper-cased is ReadString(29797).
                                        If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) <> "") And Val(TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 8).DisplayText)) < 1.5 And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) _
                                            And _cellText <> StringDecoder.ReadString(29797) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74552), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    ElseIf ExcelCol = 48 Then
                                        ' Column 48 reloads _cellText from column 19 in the same
                                        ' way as column 47. The rate check at the end of this
                                        ' branch depends on it.
                                        _cellText = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 19).DisplayText))
                                        If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) <> StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(75092), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                        ' For deductee code ReadString(34578) this repeats the
                                        ' column 47 pairing rule on column 48. Both filled or both
                                        ' blank each get their own message here: ReadString(79226)
                                        ' and 79404.
                                        If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) <> "") _
                                        And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(79226), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        ElseIf (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) = "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) <> "") _
                                        And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                        ElseIf (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) = "") _
                                        And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.White
                                        ElseIf (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) = "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(79404), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                        ' A filled column 48 with a blank column 47 must equal the
                                        ' column 5 amount by ParseAmount. Example: 4000 against
                                        ' 4000 passes.
                                        If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) <> "") And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 47).DisplayText) = "") _
                                        And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) Then
                                            If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText) <> TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 5).DisplayText) Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(76451), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        End If

                                        ' Same rule as column 47, with a floor of 3.75.
                                        If (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 48).DisplayText) <> "") And Val(TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(i, 8).DisplayText)) < 3.75 And (TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 0).DisplayText) = StringDecoder.ReadString(34578)) And _cellText <> StringDecoder.ReadString(29797) Then
                                            AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                            AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(74552), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                        End If
                                    ElseIf ExcelCol = 51 Then

                                        ' From version 2023, column 51 is required.
                                        If AppStartup.VersionText >= 2023 Then
                                            ' The cell is read by its fixed index 51, which is the
                                            ' same cell as ExcelCol in this branch.
                                            If TextHelper.ToText(AppStartup.SummarySheet.Cells(i, 51).DisplayText) = "" Then
                                                AppStartup.SummarySheet.Cells(i, ExcelCol).FillColor = System.Drawing.Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29541), i + 1, AppStartup.SummarySheet.Cells(i, ExcelCol).DisplayText.ToString, StringDecoder.ReadString(79610), AppStartup.SummarySheet.Cells(i, ExcelCol).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                            End If
                                        End If
                                    End If
                                Case 27
                                    strStatus = AppStartup.SummarySheet.Cells(i, 27).DisplayText.ToString
                                    ' The ranges are built with i + 1 because A1 rows are
                                    ' one-based. Status comparisons are case-insensitive, since
                                    ' both sides are upper-cased. These fills replace any red fill
                                    ' given earlier in this row to cells inside the ranges; cells
                                    ' checked after column 27 can still turn red.
                                    Dim FirstRange As String = StringDecoder.ReadString(34644) & CStr(i + 1) & StringDecoder.ReadString(49249) & CStr(i + 1)
                                    Dim SecondRange As String = StringDecoder.ReadString(34674) & CStr(i + 1) & StringDecoder.ReadString(36612) & CStr(i + 1)
                                    Dim ThirdRange As String = StringDecoder.ReadString(49225) & CStr(i + 1) & StringDecoder.ReadString(79752) & CStr(i + 1)
                                    ' Status comparisons trim and upper-case column 27, so a
                                    ' status typed in lower case gets the same fills.
                                    If strStatus.Trim.ToUpper = StringDecoder.ReadString(28448).ToUpper Then
                                        AppStartup.SummarySheet.Range(FirstRange).FillColor = System.Drawing.Color.Yellow
                                        AppStartup.SummarySheet.Range(SecondRange).FillColor = System.Drawing.Color.Yellow
                                        AppStartup.SummarySheet.Range(ThirdRange).FillColor = System.Drawing.Color.Yellow
                                    ElseIf strStatus.Trim.ToUpper = StringDecoder.ReadString(28087).ToUpper Then
                                        ' For this status the first range is rebuilt to end where
                                        ' the second range ends, so one green fill covers both.
                                        FirstRange = StringDecoder.ReadString(34644) & CStr(i + 1) & StringDecoder.ReadString(36612) & CStr(i + 1)
                                        AppStartup.SummarySheet.Range(FirstRange).FillColor = System.Drawing.Color.LightGreen
                                        AppStartup.SummarySheet.Range(ThirdRange).FillColor = System.Drawing.Color.LightGreen
                                    ElseIf strStatus.Trim.ToUpper = StringDecoder.ReadString(25585).ToUpper Then
                                        ' For this status only FourthRange is filled, so red fills
                                        ' set earlier outside it stay.
                                        Dim FourthRange As String = StringDecoder.ReadString(34647) & CStr(i + 1) & StringDecoder.ReadString(79759) & CStr(i + 1)
                                        AppStartup.SummarySheet.Range(FourthRange).FillColor = System.Drawing.Color.Yellow
                                    End If
                            End Select
                            ' This is the only place the column index changes. Every Exit Select
                            ' above ends up here, and the loop then goes on to the next column.
                            ExcelCol = ExcelCol + 1

                        End While

                    End If
                    ' Every row reached here is counted and added, validated or not, so
                    ' _addedRowCount always equals the number of rows added to the table.
                    _addedRowCount = _addedRowCount + 1
                    ' The row is added even when it was not validated. Its unfilled columns stay
                    ' DBNull.
                    _deducteeTable.Rows.Add(MyRow)
                Next
                If MyMax > 0 Then
                    ' AcceptChanges marks every added row as unchanged. It is skipped when MyMax
                    ' is 0 because no table was created.
                    _deducteeTable.AcceptChanges()
                End If

                ' Index MyMax + 1 is the row that received the copied formulas. A sum of zero
                ' there in columns 13 or 15 is cleared to empty text. Example: MyMax = 5 checks
                ' index 6.
                If Val(Strings.Trim(AppStartup.SummarySheet.Cells(MyMax + 1, 13).DisplayText.ToString)) = 0 Then
                    AppStartup.SummarySheet.Cells(MyMax + 1, 13).SetValue("")
                End If
                If Val(Strings.Trim(AppStartup.SummarySheet.Cells(MyMax + 1, 15).DisplayText.ToString)) = 0 Then
                    AppStartup.SummarySheet.Cells(MyMax + 1, 15).SetValue("")
                End If

                ' Total is raised to 1 only from 0, and only when the first data row (index 2) has
                ' columns 0, 2 and 4 filled. It is never lowered here.
                If AppStartup.Total = 0 Then
                    If Trim(AppStartup.SummarySheet.Cells(2, 0).DisplayText.ToString) <> "" And Trim(AppStartup.SummarySheet.Cells(2, 4).DisplayText.ToString) <> "" And Trim(AppStartup.SummarySheet.Cells(2, 2).DisplayText.ToString) <> "" Then
                        AppStartup.Total = 1
                    End If
                End If
                ' The wait message is closed only after all rows and totals are done. The
                ' completion is then logged under ReadString(76633).
                AppStartup.CloseWaitMessage()
                AppStartup.WriteLog(StringDecoder.ReadString(76633), StringDecoder.ReadString(52074), StringDecoder.ReadString(68373))
            End If
        Catch ex As Exception
            ' The exception is not rethrown; the wait message is closed and its text shown, and
            ' the caller carries on. Rows after the failing one are neither checked nor added,
            ' AcceptChanges is not reached, and fills and error entries made so far stay in place.
            AppStartup.CloseWaitMessage()
            ' Only the exception message is shown. The method then returns normally to its caller.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
End Class
