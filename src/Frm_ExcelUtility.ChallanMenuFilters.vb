' Handles two spreadsheet-form menu commands that act only when AppStartup.DownloadUrl holds one
' of two mode values. The delete command reads an amount and turns on an AutoFilter over header
' row 8. It filters a mode-specific column to that amount, then searches the summary sheet for
' cells holding the amount, blanking and flagging each qualifying row. Workbook changes are
' batched between BeginUpdate and EndUpdate, and updateStarted lets the Finally block close a
' batch that an exception or a failed sheet check left open. The other command calls
' ImportSpreadsheetData in the same two modes.
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Declaration"
    ''' <summary>
    ''' Asks for an amount, filters the summary sheet to it and, for each matching row, clears the
    ''' deduction fields, highlights the row and marks it "Deleted". Only the two revision modes do
    ''' anything, and any exception is shown in a message box.
    ''' </summary>
    Private Sub ApplyFilterFromInput(sender As Object, e As EventArgs) Handles DeleteAllWithinChallanMenu.Click
        Dim strNature As String
        Dim strAmount As String
        strAmount = InputBox("Enter Amount", "Amount")
        ' A cancelled or blank prompt stops here, before any sheet or filter is touched.
        If String.IsNullOrWhiteSpace(strAmount) Then Exit Sub
        Dim r As Range
        Dim actualRow As Integer
        Dim ActualAmount As String
        Dim searchOptions As SearchOptions
        ' Set True after each BeginUpdate and reset after each normal EndUpdate, so Finally ends
        ' the batch only when it is still open.
        Dim updateStarted As Boolean = False

        Try
            If AppStartup.DownloadUrl = "AORTDS" Then
                ' In this mode the summary sheet is reassigned and activated first, so the name
                ' check at the filter step compares against the sheet just activated.
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                AppStartup.SummarySheet.AutoFilter.Disable()

                ' The concatenation yields "A8:AI8", so the AutoFilter header is row 8 across
                ' columns A to AI.
                r = AppStartup.SummarySheet.Range("A8:AI" & 8)
                AppStartup.SourceWorkbook.BeginUpdate()
                updateStarted = True

                ' The zero-based bottom index plus 100: a last used row 50 (index 49) gives 149,
                ' and the formatted cell is row 150 because + binds tighter than & in actualRow +
                ' 1.
                actualRow = AppStartup.SummarySheet.GetDataRange().BottomRowIndex + 100

                AppStartup.SummarySheet.AutoFilter.Apply(r)

                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
                    strNature = StringDecoder.ReadString(51291)

                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(66885) & actualRow + 1).NumberFormat = "yyyy-mm-dd HH:mm:ss"

                    ' Filter column 18 counts from A within A8:AI8, so it is column S; rows pass
                    ' when S equals the amount or is blank, the two conditions joined by OR
                    ' because the last argument is False.
                    AppStartup.SummarySheet.AutoFilter.Columns(18).ApplyCustomFilter(Val(strAmount), FilterComparisonOperator.Equal, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)

                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(strNature)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                    ' Val reads only leading numeric characters, so "1500.00" becomes "1500" and
                    ' "1,500" becomes "1"; this text must match a whole cell value in the search.
                    ActualAmount = Val(strAmount).ToString
                    searchOptions = New SearchOptions
                    searchOptions.SearchBy = SearchBy.Rows
                    searchOptions.SearchIn = SearchIn.Values
                    searchOptions.MatchEntireCellContents = True
                    Dim i = 0
                    For Each c As Cell In AppStartup.SummarySheet.Search(ActualAmount, searchOptions)
                        i = c.RowIndex
                        ' Cells takes zero-based indexes, so column 18 is S, the same column the
                        ' filter uses, and its displayed text must equal the search string
                        ' exactly.
                        Dim ActualChallanNo As String = AppStartup.SummarySheet.Cells(i, 18).DisplayText.Trim.ToUpper
                        If ActualChallanNo = Val(strAmount).ToString Then
                            ' Blanks columns F, I, K, L, M, N and P of the matched row.
                            AppStartup.SummarySheet.Cells(i, 5).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 8).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 10).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 11).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 12).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 13).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 15).SetValue("")
                            ' RowIndex is zero-based, hence i + 1 for the A1-style row number: i =
                            ' 9 colours row 10.
                            AppStartup.SummarySheet.Range("Q" & i + 1 & StringDecoder.ReadString(36335) & i + 1).FillColor = Color.Yellow
                            ' Column index 27 is AB, which receives the marker.
                            AppStartup.SummarySheet.Cells(i, 27).SetValue("Deleted")
                        End If
                    Next
                    ' Reached only when the sheet check passed; otherwise the batch is left to
                    ' Finally.
                    AppStartup.SourceWorkbook.EndUpdate()
                    updateStarted = False
                End If

            ElseIf AppStartup.DownloadUrl = "AOR6CTDS" Then
                ' Unlike the first mode, the summary sheet and active sheet are used as they
                ' already stand, so the name check below may fail and skip the filter and search.
                AppStartup.SummarySheet.AutoFilter.Disable()

                r = AppStartup.SummarySheet.Range("A8:AI" & 8)
                AppStartup.SourceWorkbook.BeginUpdate()
                updateStarted = True

                actualRow = AppStartup.SummarySheet.GetDataRange().BottomRowIndex + 100
                AppStartup.SummarySheet.Range(StringDecoder.ReadString(66894) & actualRow + 1).NumberFormat = "yyyy-mm-dd HH:mm:ss"
                AppStartup.SummarySheet.AutoFilter.Apply(r)

                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                    strNature = StringDecoder.ReadString(51307)
                    ' Same filter as the first mode, but on column T, one column to the right.
                    AppStartup.SummarySheet.AutoFilter.Columns(19).ApplyCustomFilter(Val(strAmount), FilterComparisonOperator.Equal, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(strNature)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                    ActualAmount = Val(strAmount).ToString
                    searchOptions = New SearchOptions
                    searchOptions.SearchBy = SearchBy.Rows
                    searchOptions.SearchIn = SearchIn.Values
                    searchOptions.MatchEntireCellContents = True
                    Dim i = 0
                    ' The search can hit the amount in any column, so only rows whose column T
                    ' shows the same text are cleared.
                    For Each c As Cell In AppStartup.SummarySheet.Search(ActualAmount, searchOptions)
                        i = c.RowIndex
                        If AppStartup.SummarySheet.Cells(i, 19).DisplayText.Trim.ToUpper = Val(strAmount).ToString Then
                            ' In this mode the cleared columns are F, G, J, L through O and Q, and
                            ' the marker goes to column AC (index 28).
                            AppStartup.SummarySheet.Cells(i, 5).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 6).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 9).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 11).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 12).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 13).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 14).SetValue("")
                            AppStartup.SummarySheet.Cells(i, 16).SetValue("")
                            AppStartup.SummarySheet.Range("Q" & i + 1 & StringDecoder.ReadString(36612) & i + 1).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Range("AD" & i + 1 & ":AE" & i + 1).FillColor = Color.Yellow
                            AppStartup.SummarySheet.Cells(i, 28).SetValue("Deleted")
                        End If
                    Next
                End If

                ' This mode closes the batch whether or not the sheet check passed, so the prompt
                ' below appears only after changes are applied.
                AppStartup.SourceWorkbook.EndUpdate()
                updateStarted = False
                Dim strResponse As MsgBoxResult
                strResponse = MsgBox("Now The cursor goes to selected Challan No if available (in case of filter, identify challan no row number from spread and furthers enter the same serial number at left side), please see it and respond.", vbOKOnly)

            End If

        Catch ex As Exception
            ' Only the message is shown; rows already changed before the failure keep their
            ' changes.
            MsgBox(ex.Message)
        Finally
            If updateStarted Then AppStartup.SourceWorkbook.EndUpdate()
        End Try


    End Sub

    ''' <summary>
    ''' Runs the import only in the two modes handled above; in any other mode the menu item does
    ''' nothing.
    ''' </summary>
    Private Sub TriggerFilterForModes(sender As Object, e As EventArgs) Handles AddmultipleRowMenu.Click
        If AppStartup.DownloadUrl = "AORTDS" Or AppStartup.DownloadUrl = "AOR6CTDS" Then
            ImportSpreadsheetData()
        End If
    End Sub

#End Region


End Class
