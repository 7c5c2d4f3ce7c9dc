' Routes function-key releases on the form to worksheet-specific routines. For F2 to F6, the
' active sheet's name is compared against decoded names to pick the routine, while F9 always calls
' ImportSpreadsheetData. F8 is handled inline: it prompts for a number, filters a summary sheet on
' it, and for each row showing that number writes a fixed value into a set of columns, paints a
' span yellow and sets a marker cell. AppStartup.DownloadUrl selects the column layout. Form-level
' flags let a key press set elsewhere skip exactly one dispatch, and log entries bracket the whole
' handler.
Imports Express
Imports DevExpress.Spreadsheet
Imports MySql.Data.MySqlClient
Imports DevExpress.XtraSpreadsheet
Imports ExtExpress
Imports DevExpress.XtraEditors
Imports System.Drawing
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Runs on the form's KeyUp, after the key is released. It first points
    ''' AppStartup.SourceWorkbook at the control's current document, so every sheet-name test and
    ''' every called routine works on the workbook now on screen.
    ''' </summary>
    Private Sub HandleKeyUp(sender As Object, e As Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        ' Writes the opening log entry. The closing entry, at the end of the Try or in the Catch,
        ' reuses the same second and third arguments with a different first one. This call sits
        ' outside the Try, so an exception here is not handled by this method's Catch.
        AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(92710), StringDecoder.ReadString(30708))
        Try
            ' F2 through F6 share the same three sheet groups: one single sheet, a group of three
            ' names and a group of two names. A sheet outside every group does nothing for these
            ' keys.
            If e.KeyCode = Keys.F2 Then
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
                    ' When _handledClearFlag is True, the routine is skipped and the flag is then
                    ' cleared, so exactly one F2 release is swallowed. The reset runs whether or
                    ' not the routine ran, which keeps the flag from suppressing later presses.
                    If _handledClearFlag = False Then
                        AddChallanRow(sender, e)
                    End If
                    _handledClearFlag = False
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29630) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
                    If _handledClearFlag = False Then
                        UpdateWorksheetByYear(sender, e)
                    End If
                    _handledClearFlag = False
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                    If _handledClearFlag = False Then
                        FillNumberedRows(sender, e)
                    End If
                    _handledClearFlag = False
                End If


            ElseIf e.KeyCode = Keys.F3 Then
                ' F3 has no flag gating, so every F3 release on a matching sheet reaches its
                ' routine.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
                    UpdateRowLockState(sender, e)
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29630) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
                    FillNextRowFromTemplate(sender, e)
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                    HighlightEditableCells(sender, e)
                End If
            ElseIf e.KeyCode = Keys.F4 Then
                ' F4 on the single sheet calls HandleNoOpEvent. The other groups call their own
                ' routines below.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
                    HandleNoOpEvent(sender, e)
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29630) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
                    ApplyProtectionByVersion(sender, e)
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                    ' F4 on the two-name group is gated by _handledCopyFlag, which follows the
                    ' same skip-once-then-reset pattern as the F2 flag.
                    If _handledCopyFlag = False Then
                        DeleteRowOnClick(sender, e)
                    End If
                    _handledCopyFlag = False
                End If
            ElseIf e.KeyCode = Keys.F5 Then
                ' F5 is excluded for the single sheet. For a sheet in neither inner group,
                ' _handledRemoveFlag is left untouched, so a pending skip carries over to a later
                ' F5 on a matching sheet.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name <> StringDecoder.ReadString(29510) Then
                    If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29630) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
                        If _handledRemoveFlag = False Then
                            AppendDataRowByYear(sender, e)
                        End If
                        _handledRemoveFlag = False
                    ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                        If _handledRemoveFlag = False Then
                            HighlightSelectedInputCells(sender, e)
                        End If
                        _handledRemoveFlag = False
                    End If
                End If

            ElseIf e.KeyCode = Keys.F6 Then
                ' F6 tests the two-name group before the three-name group. Both branches share
                ' _handledInsertFlag, and the single sheet has no F6 action.
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                    If _handledInsertFlag = False Then
                        LoadDeducteeList(sender, e)
                    End If
                    _handledInsertFlag = False
                ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29630) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
                    If _handledInsertFlag = False Then
                        DeleteRowOnSheet(sender, e)
                    End If
                    _handledInsertFlag = False
                End If


            ElseIf e.KeyCode = Keys.F8 Then
                ' Holds the raw text typed at the prompt. It is later turned into a number with
                ' Val, which reads only the leading numeric part: "007" becomes 7, "12AB" becomes
                ' 12 and "AB" becomes 0.
                Dim strFilterPDCode As String
                ' Cancel or an empty entry returns an empty string, and then nothing below runs.
                strFilterPDCode = InputBox(StringDecoder.ReadString(66767), StringDecoder.ReadString(66836), "")
                ' Whitespace-only input also exits here. This leaves before the closing WriteLog,
                ' so only the opening entry is recorded for the key press.
                If strFilterPDCode.Trim = "" Then
                    Exit Sub
                End If

                ' Four decoded values of AppStartup.DownloadUrl each select a column layout. If
                ' none matches, F8 does nothing after the prompt.
                If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then

                    Dim strPDNumber As String

                    ' Selects the summary sheet by name and makes it the active sheet.
                    ' SummarySheet and SpreadsheetControl1.ActiveWorksheet then refer to the same
                    ' sheet, so the name test further down passes for the freeze, select and
                    ' scroll steps.
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    ' Removes any autofilter left from an earlier run before a new one is applied
                    ' on StartRow.
                    AppStartup.SummarySheet.AutoFilter.Disable()
                    ' The autofilter is applied to this range. Indexes given to AutoFilter.Columns
                    ' count from the range's first column, while Cells(row, n) below counts
                    ' zero-based from column A.
                    Dim StartRow As Range = AppStartup.SummarySheet.Range(StringDecoder.ReadString(92755))

                    Dim rowcnt As Integer

                    ' Opens a batch update that the EndUpdate after the search loop closes. If an
                    ' exception leaves the batch open, the Catch ends it.
                    AppStartup.SourceWorkbook.BeginUpdate()
                    ' Takes the zero-based index of the last used row and adds a margin of 100
                    ' rows. For example, if the last used row index is 499 (sheet row 500), rowcnt
                    ' is 599, and rowcnt + 1 gives the one-based row 600 for the number-format
                    ' address.
                    rowcnt = AppStartup.SummarySheet.GetDataRange.BottomRowIndex + 100
                    AppStartup.SummarySheet.AutoFilter.Apply(StartRow)

                    If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
                        Dim anchorCell As String
                        anchorCell = StringDecoder.ReadString(92766)

                        ' The address joins a decoded start with rowcnt + 1, so the number format
                        ' covers the existing data plus 100 spare rows.
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(92771) + CStr(rowcnt + 1)).NumberFormat = StringDecoder.ReadString(50560)

                        ' Filters on the column at offset 11 within StartRow. The two criteria are
                        ' "equals the number" and "blank", and the False argument joins them with
                        ' OR, so rows holding the number or an empty cell stay visible.
                        AppStartup.SummarySheet.AutoFilter.Columns(11).ApplyCustomFilter(Val(strFilterPDCode), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)

                        ' Freezes rows at offset 0, selects the decoded anchor cell and scrolls it
                        ' into view, so the user sees the top of the filtered data.
                        SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(anchorCell)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                        ' Normalises the typed text through Val. For example, " 0045 " becomes
                        ' "45", which is the text the search and the comparison below use.
                        strPDNumber = Val(strFilterPDCode).ToString
                        ' Searches column by column over cell values and needs the whole cell to
                        ' match. A cell reading "145" therefore does not match "45".
                        Dim searchOpts As SearchOptions = New SearchOptions()
                        searchOpts.SearchBy = SearchBy.Columns
                        searchOpts.SearchIn = SearchIn.Values
                        searchOpts.MatchEntireCellContents = True

                        Dim row As Integer = 0

                        ' The search covers the entire sheet, not one column. This is why each
                        ' hit's row is rechecked below. A row holding the number in several cells
                        ' is visited several times, and each visit repeats the same writes.
                        Dim search As IEnumerable(Of Cell) = AppStartup.SummarySheet.Search(strPDNumber, searchOpts)

                        For Each cell In search
                            row = cell.RowIndex
                            ' Reads the same row's cell at zero-based column 11 and compares it
                            ' with the normalised number. ToUpper has no effect on digits.
                            Dim cellText As String = AppStartup.SummarySheet.Cells(row, 11).DisplayText.Trim.ToUpper
                            If cellText = Val(strFilterPDCode).ToString() Then
                                ' Writes the same decoded value into zero-based columns 6 to 10
                                ' and 12 of each confirmed row.
                                AppStartup.SummarySheet.Cells(row, 6).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 7).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 8).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 9).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 10).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 12).SetValue(StringDecoder.ReadString(1013))

                                ' The fill address is two decoded column parts around row + 1.
                                ' Adding 1 turns the zero-based RowIndex into the one-based row
                                ' number used in addresses, so row index 9 is written as row 10.
                                AppStartup.SummarySheet.Range(StringDecoder.ReadString(34644) + CStr(row + 1) + StringDecoder.ReadString(36335) + CStr(row + 1)).FillColor = Color.Yellow
                                ' Sets the marker cell at zero-based column 21 of the confirmed
                                ' row.
                                AppStartup.SummarySheet.Cells(row, 21).SetValue(StringDecoder.ReadString(28448))

                            End If
                        Next

                        ' Closes the batch opened before the filter, and the sheet redraws once
                        ' with all writes applied. The message box follows.
                        AppStartup.SourceWorkbook.EndUpdate()

                        MsgBox(StringDecoder.ReadString(66903), , )

                    End If


                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then

                    Dim strPDNumber As String

                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    AppStartup.SummarySheet.AutoFilter.Disable()

                    Dim StartRow As Range = AppStartup.SummarySheet.Range(StringDecoder.ReadString(51275))

                    Dim rowcnt As Integer
                    AppStartup.SourceWorkbook.BeginUpdate()
                    rowcnt = AppStartup.SummarySheet.GetDataRange.BottomRowIndex + 100
                    AppStartup.SummarySheet.AutoFilter.Apply(StartRow)
                    If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
                        Dim anchorCell As String
                        anchorCell = StringDecoder.ReadString(51291)
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(66885) + CStr(rowcnt + 1)).NumberFormat = StringDecoder.ReadString(50560)
                        ' Uses the same equals-or-blank OR filter as the first layout, applied to
                        ' offset 18 of this branch's range.
                        AppStartup.SummarySheet.AutoFilter.Columns(18).ApplyCustomFilter(Val(strFilterPDCode), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                        SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(anchorCell)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                        strPDNumber = Val(strFilterPDCode).ToString

                        Dim searchOpts As SearchOptions = New SearchOptions()
                        searchOpts.SearchBy = SearchBy.Columns
                        searchOpts.SearchIn = SearchIn.Values
                        searchOpts.MatchEntireCellContents = True

                        Dim row As Integer = 0

                        Dim search As IEnumerable(Of Cell) = AppStartup.SummarySheet.Search(strPDNumber, searchOpts)

                        For Each cell In search
                            row = cell.RowIndex
                            ' The confirming column here is 18, the same index used for the
                            ' filter, read through Cells from column A.
                            Dim cellText As String = AppStartup.SummarySheet.Cells(row, 18).DisplayText.Trim.ToUpper
                            If cellText = Val(strFilterPDCode).ToString() Then
                                AppStartup.SummarySheet.Cells(row, 5).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 8).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 10).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 11).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 12).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 13).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.SummarySheet.Cells(row, 15).SetValue(StringDecoder.ReadString(1013))

                                AppStartup.SummarySheet.Range(StringDecoder.ReadString(34644) + CStr(row + 1) + StringDecoder.ReadString(36335) + CStr(row + 1)).FillColor = Color.Yellow

                                AppStartup.SummarySheet.Cells(row, 27).SetValue(StringDecoder.ReadString(28448))


                            End If
                        Next
                        ' Ends the batch here. When the active-sheet test fails, this line is not
                        ' reached and the workbook is not locked-update-ended by this branch.
                        AppStartup.SourceWorkbook.EndUpdate()


                        MsgBox(StringDecoder.ReadString(66903), , )

                    End If


                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then

                    Dim anchorCell As String
                    anchorCell = StringDecoder.ReadString(51291)

                    Dim strPDNumber As String

                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                    AppStartup.SummarySheet.AutoFilter.Disable()

                    Dim StartRow As Range = AppStartup.SummarySheet.Range(StringDecoder.ReadString(51275))

                    Dim rowcnt As Integer
                    ' As in the other layouts, the number format reaches rowcnt + 1, which is 100
                    ' rows past the data's last row.
                    rowcnt = AppStartup.SummarySheet.GetDataRange.BottomRowIndex + 100
                    AppStartup.SummarySheet.AutoFilter.Apply(StartRow)

                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(66885) + CStr(rowcnt + 1)).NumberFormat = StringDecoder.ReadString(50560)

                    AppStartup.SummarySheet.AutoFilter.Columns(18).ApplyCustomFilter(Val(strFilterPDCode), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)

                    SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(anchorCell)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                    ' Opened late, so the filter, freeze and scroll above take effect immediately.
                    ' Only the cell writes are batched.
                    AppStartup.SourceWorkbook.BeginUpdate()
                    strPDNumber = Val(strFilterPDCode).ToString

                    Dim searchOpts As SearchOptions = New SearchOptions()
                    searchOpts.SearchBy = SearchBy.Columns
                    searchOpts.SearchIn = SearchIn.Values
                    searchOpts.MatchEntireCellContents = True

                    Dim row As Integer = 0

                    Dim search As IEnumerable(Of Cell) = AppStartup.SummarySheet.Search(strPDNumber, searchOpts)
                    ' Confirms each hit against zero-based column 18 before writing, exactly like
                    ' the layout above.
                    For Each cell In search
                        row = cell.RowIndex

                        Dim cellText As String = AppStartup.SummarySheet.Cells(row, 18).DisplayText.Trim.ToUpper
                        If cellText = Val(strFilterPDCode).ToString() Then

                            AppStartup.SummarySheet.Cells(row, 5).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 8).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 10).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 11).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 12).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 13).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 15).SetValue(StringDecoder.ReadString(1013))

                            AppStartup.SummarySheet.Range(StringDecoder.ReadString(34644) + CStr(row + 1) + StringDecoder.ReadString(36335) + CStr(row + 1)).FillColor = Color.Yellow

                            AppStartup.SummarySheet.Cells(row, 27).SetValue(StringDecoder.ReadString(28448))

                        End If

                    Next

                    ' Closes the batch that was opened just before the search.
                    AppStartup.SourceWorkbook.EndUpdate()

                    MsgBox(StringDecoder.ReadString(66903), , )

                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then

                    AppStartup.SummarySheet.AutoFilter.Disable()

                    Dim StartRow As Range = AppStartup.SummarySheet.Range(StringDecoder.ReadString(51275))
                    Dim rowcnt As Integer
                    AppStartup.SourceWorkbook.BeginUpdate()
                    rowcnt = AppStartup.SummarySheet.GetDataRange.BottomRowIndex + 100

                    ' The number format is set before the filter is applied, and it uses its own
                    ' decoded column prefix.
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(66894) + CStr(rowcnt + 1)).NumberFormat = StringDecoder.ReadString(50560)

                    AppStartup.SummarySheet.AutoFilter.Apply(StartRow)
                    If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                        Dim anchorCell As String
                        anchorCell = StringDecoder.ReadString(51307)

                        ' Filters on offset 19 with the same equals-or-blank OR criteria.
                        AppStartup.SummarySheet.AutoFilter.Columns(19).ApplyCustomFilter(Val(strFilterPDCode), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)

                        SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(anchorCell)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                        Dim strPDNumber As String
                        strPDNumber = Val(strFilterPDCode).ToString

                        Dim searchOpts As SearchOptions = New SearchOptions()
                        searchOpts.SearchBy = SearchBy.Columns
                        searchOpts.SearchIn = SearchIn.Values
                        searchOpts.MatchEntireCellContents = True

                        Dim row As Integer = 0

                        Dim search As IEnumerable(Of Cell) = AppStartup.SummarySheet.Search(strPDNumber, searchOpts)

                        ' Only search hits whose filter column (index 19) shows the number mark
                        ' their row.
                        For Each cell In search
                            row = cell.RowIndex
                            ' Compares without ToUpper, which makes no difference for numeric
                            ' text.
                            If AppStartup.SummarySheet.Cells(row, 19).DisplayText.Trim = Val(strFilterPDCode).ToString() Then

                            ' Writes the decoded value into columns 5, 6, 9, 11 to 14 and 16 of
                            ' each confirmed row.
                            AppStartup.SummarySheet.Cells(row, 5).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 6).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 9).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 11).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 12).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 13).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 14).SetValue(StringDecoder.ReadString(1013))
                            AppStartup.SummarySheet.Cells(row, 16).SetValue(StringDecoder.ReadString(1013))

                            ' This layout paints two separate spans yellow on the confirmed row,
                            ' each built from decoded column parts and the one-based row + 1.
                            AppStartup.SummarySheet.Range(StringDecoder.ReadString(34644) + CStr(row + 1) + StringDecoder.ReadString(36612) + CStr(row + 1)).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range(StringDecoder.ReadString(49392) + CStr(row + 1) + StringDecoder.ReadString(49237) + CStr(row + 1)).FillColor = Color.Yellow

                            ' Sets the marker at zero-based column 28.
                            AppStartup.SummarySheet.Cells(row, 28).SetValue(StringDecoder.ReadString(28448))
                            End If

                        Next

                        AppStartup.SourceWorkbook.EndUpdate()

                        MsgBox(StringDecoder.ReadString(66903), , )

                    Else
                        ' Ends the batch opened above when the active sheet is not the expected
                        ' one. The autofilter from Apply stays on the range, but no criteria are
                        ' set and no cells are written.
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If


                End If
            ElseIf e.KeyCode = Keys.F9 Then
                ' F9 calls ImportSpreadsheetData whatever sheet is active.
                ImportSpreadsheetData()
            End If
            ' Skipped when an exception is thrown. The Catch then shows the error message and
            ' writes the closing log entry.
            AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(92710), StringDecoder.ReadString(30708))


        Catch ex As Exception
            ' An F8 branch that stops after its BeginUpdate ends its batch here.
            If e.KeyCode = Keys.F8 AndAlso CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked Then AppStartup.SourceWorkbook.EndUpdate()
            ' Shows only the exception's message text. The handler then returns normally after
            ' logging, so the exception does not propagate further.
            MsgBox(ex.Message)
            AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(92710), StringDecoder.ReadString(30708))
        End Try
    End Sub


End Class
