' Menu and control event handlers for the spreadsheet form, all working on the register sheet held
' in AppStartup.SummarySheet of AppStartup.SourceWorkbook. AppStartup.DownloadUrl chooses the
' register: "GOODS" means sales and "SERVICE" means service. The within-challan handler filters
' the register by a typed amount, then finds the matching rows. It blanks fixed columns on those
' rows, highlights them and marks them "NO", all inside one batch update. The key-down handler
' re-points SummarySheet to the register and protects it, so SummarySheet holds whatever the last
' of these handlers set.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Xml
Imports System.Security.Cryptography

Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Services
Imports WatiN.Core
Imports System.Windows.Forms.ComboBox
Imports Microsoft.VisualBasic.Compatibility
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when BkgdworkerBlockCd finishes. If _dataLoaded is True, it shows a message and then
    ''' the End statement terminates the whole application at once, skipping normal form closing.
    ''' </summary>
    Private Sub OnBackgroundWorkCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles BkgdworkerBlockCd.RunWorkerCompleted
        If _dataLoaded = True Then
            MsgBox("Please contact with administrator")
            End
        End If
    End Sub

    Private Sub FilterAndHighlightMatches(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteAllWithinchallanMainMenu.Click
        ' The amount prompt appears only for the exact uppercase values "GOODS" and "SERVICE", and
        ' it appears before any register branch is chosen.
        If AppStartup.DownloadUrl = "GOODS" Or AppStartup.DownloadUrl = "SERVICE" Then
            ' Cancel or a blank answer returns before any sheet is touched or a batch update is
            ' begun.
            Dim challan As String = InputBox("Amount", "Within Challan")
            If String.IsNullOrWhiteSpace(challan) Then Exit Sub
            ' Tracks whether BeginUpdate has run without its matching EndUpdate, so the Finally
            ' block closes the batch exactly once on every exit path.
            Dim updateStarted As Boolean = False

            Try
                If AppStartup.DownloadUrl = "GOODS" Then
                    ' This branch makes SALES_REGISTER both SummarySheet and the active sheet, so
                    ' the name check further down passes.
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("SALES_REGISTER")
                    AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets("SALES_REGISTER")
                    ' Clears any earlier filter before a new one is applied to A:BC.
                    CType(AppStartup.SummarySheet.AutoFilter, DevExpress.Spreadsheet.AutoFilterBase).Disable()
                    Dim rR As DevExpress.Spreadsheet.Range
                    rR = AppStartup.SummarySheet.Range("A:BC")
                    CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
                    updateStarted = True

                    Dim FilterLastRow As Integer
                    ' Adds a margin of 100 rows past the last used row. For example, a bottom row
                    ' index of 199 gives 299, so the text format below covers AW5:AW300.
                    FilterLastRow = AppStartup.SummarySheet.GetDataRange().BottomRowIndex + 100
                    AppStartup.SummarySheet.AutoFilter.Apply(rR)
                    If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "SALES_REGISTER" Then
                        Dim firstFilterCellAddress As String = "D5:BC5"
                        CType(AppStartup.SummarySheet.Range("AW5:AW" + CType((FilterLastRow + 1), String)), DevExpress.Spreadsheet.Formatting).NumberFormat = "@"
                        ' Filter column 18 of A:BC is column S. The two conditions are joined with
                        ' Or (the last argument is False), so rows equal to the amount or blank
                        ' stay visible. Val keeps only the leading number, so "1500" gives 1500,
                        ' and text with no leading digits gives 0.
                        CType(AppStartup.SummarySheet.AutoFilter, DevExpress.Spreadsheet.AutoFilterBase).Columns(18).ApplyCustomFilter(CType(Val(challan), DevExpress.Spreadsheet.FilterValue), DevExpress.Spreadsheet.FilterComparisonOperator.Equal, DevExpress.Spreadsheet.FilterValue.FilterByBlank, DevExpress.Spreadsheet.FilterComparisonOperator.Equal, False)
                        ' FreezeRows(0) freezes the top row; the view then jumps to D5:BC5.
                        SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(firstFilterCellAddress)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                        ' The search text is the Val result turned back into a string, so "1500"
                        ' is searched as "1500". Only whole-cell matches on displayed values
                        ' count.
                        Dim challann As String = Val(challan).ToString
                        Dim findOptions As SearchOptions = New SearchOptions()
                        findOptions.SearchBy = SearchBy.Columns
                        findOptions.SearchIn = SearchIn.Values
                        findOptions.MatchEntireCellContents = True
                        Dim j As Integer = 0
                        Dim searchResults As IEnumerable(Of Cell) = AppStartup.SummarySheet.Search(challann, findOptions)
                        For Each foundCell As Cell In searchResults
                            j = foundCell.RowIndex
                            ' The search covers every column, so the row is changed only if column
                            ' S's trimmed text equals the amount.
                            If (CType(AppStartup.SummarySheet.Cells(j, 18), DevExpress.Spreadsheet.Range).DisplayText.Trim.ToUpper() = Val(challan).ToString) Then
                                ' Indexes are zero-based: columns F, I, K, L, M, N and P are
                                ' blanked.
                                CType(CType(AppStartup.SummarySheet.Cells(j, 5), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 8), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 10), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 11), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 12), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 13), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 15), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                ' Row indexes are zero-based but A1 addresses are one-based, hence
                                ' j + 1 to highlight K:L on the same row.
                                AppStartup.SummarySheet.Range("K" + (j + 1).ToString + ":L" + (j + 1).ToString).FillColor = Color.Yellow
                                ' Index 27 is column AB.
                                CType(CType(AppStartup.SummarySheet.Cells(j, 27), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("NO")
                            End If
                        Next foundCell
                        ' Closes the batch and clears the flag before the message box, so Finally
                        ' does not call EndUpdate a second time. If the sheet-name check fails,
                        ' Finally closes the batch instead.
                        CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
                        updateStarted = False
                        MsgBox("Data deleted Sucessfully !", MsgBoxStyle.OkOnly)
                    End If
                ElseIf AppStartup.DownloadUrl = "SERVICE" Then
                    ' Unlike the goods branch, this branch does not select a sheet. It uses
                    ' whatever SummarySheet and the active worksheet already are, and it skips the
                    ' row work unless the active sheet is SERVICE_REGISTER.
                    CType(AppStartup.SummarySheet.AutoFilter, DevExpress.Spreadsheet.AutoFilterBase).Disable()
                    Dim rR As DevExpress.Spreadsheet.Range
                    rR = AppStartup.SummarySheet.Range("A:BC")
                    CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
                    updateStarted = True

                    Dim FilterLastRow As Integer
                    FilterLastRow = AppStartup.SummarySheet.GetDataRange().BottomRowIndex + 100
                    ' In this branch the text format is applied to column AX before the filter,
                    ' with the same 100-row margin.
                    CType(AppStartup.SummarySheet.Range("AX5:AX" + CType((FilterLastRow + 1), String)), DevExpress.Spreadsheet.Formatting).NumberFormat = "@"
                    AppStartup.SummarySheet.AutoFilter.Apply(rR)
                    If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "SERVICE_REGISTER" Then
                        Dim firstFilterCellAddress As String = "D5:BC5"
                        ' Filter column 19 is column T, kept where it equals the amount or is
                        ' blank, with the same Or join as in the goods branch.
                        CType(AppStartup.SummarySheet.AutoFilter, DevExpress.Spreadsheet.AutoFilterBase).Columns(19).ApplyCustomFilter(CType(Val(challan), DevExpress.Spreadsheet.FilterValue), DevExpress.Spreadsheet.FilterComparisonOperator.Equal, DevExpress.Spreadsheet.FilterValue.FilterByBlank, DevExpress.Spreadsheet.FilterComparisonOperator.Equal, False)
                        SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(firstFilterCellAddress)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                        Dim challann As String = Val(challan).ToString
                        Dim findOptions As SearchOptions = New SearchOptions()
                        findOptions.SearchBy = SearchBy.Columns
                        findOptions.SearchIn = SearchIn.Values
                        findOptions.MatchEntireCellContents = True
                        Dim j As Integer = 0
                        Dim searchResults As IEnumerable(Of Cell) = AppStartup.SummarySheet.Search(challann, findOptions)
                        For Each foundCell As Cell In searchResults
                            j = foundCell.RowIndex
                            ' The search covers every column, so only rows whose column T holds the
                            ' amount have columns F, G, J, L, M, N, O and Q cleared and AC set to "NO".
                            If (CType(AppStartup.SummarySheet.Cells(j, 19), DevExpress.Spreadsheet.Range).DisplayText.Trim.ToUpper() = Val(challan).ToString) Then
                                CType(CType(AppStartup.SummarySheet.Cells(j, 5), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 6), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 9), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 11), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 12), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 13), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 14), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                CType(CType(AppStartup.SummarySheet.Cells(j, 16), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("")
                                ' Yellow covers K:M and E:F on the changed row, using j + 1 for
                                ' the one-based address.
                                AppStartup.SummarySheet.Range("K" + (j + 1).ToString + ":M" + (j + 1).ToString).FillColor = Color.Yellow
                                AppStartup.SummarySheet.Range("E" + (j + 1).ToString + ":F" + (j + 1).ToString).FillColor = Color.Yellow
                                CType(CType(AppStartup.SummarySheet.Cells(j, 28), DevExpress.Spreadsheet.Range), DevExpress.Spreadsheet.Range).SetValue("NO")
                            End If
                        Next foundCell
                    End If
                    ' Here EndUpdate runs even when the sheet-name check fails. The success
                    ' message is shown in both cases.
                    CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
                    updateStarted = False
                    MsgBox("Data deleted Sucessfully !", MsgBoxStyle.OkOnly)
                End If
            Catch ex As Exception
                ' Any exception only shows its message. The Finally block still ends an open batch
                ' update.
                MsgBox(ex.Message)
            Finally
                If updateStarted Then CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
            End Try
        End If
    End Sub

    Private Sub HandleModeSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddMultipleRowMainMenu.Click
        ' For any other DownloadUrl value, the menu item does nothing.
        If AppStartup.DownloadUrl = "GOODS" Or AppStartup.DownloadUrl = "SERVICE" Then
            ImportSpreadsheetData()
        End If
    End Sub

    ''' <summary>
    ''' Empty handler; clicks on Label10 have no effect.
    ''' </summary>
    Private Sub OnLabel10ClickNoOp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label10.Click

    End Sub

    ''' <summary>
    ''' Empty handler; closing the form runs no extra code here.
    ''' </summary>
    Private Sub OnClosedNoOp(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

    End Sub

    Private Sub CloseCellEditorOnLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpreadsheetControl2.Leave
        ' Ends any cell edit still open in SpreadsheetControl2 when focus moves away, using the
        ' default enter-value mode, so a half-typed value is not left in the editor.
        SpreadsheetControl2.CloseCellEditor(DevExpress.XtraSpreadsheet.CellEditorEnterValueMode.[Default])
    End Sub

    ''' <summary>
    ''' Runs on every key press in SpreadsheetControl1. It resets the shared SummarySheet, which the
    ''' within-challan handler then relies on in its service branch.
    ''' </summary>
    Private Sub OnKeyDownProtectSheet(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SpreadsheetControl1.KeyDown

        ' Only "SERVICE" selects the service register; every other DownloadUrl value, including an
        ' empty one, falls back to SALES_REGISTER.
        If AppStartup.DownloadUrl = "SERVICE" Then
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("SERVICE_REGISTER")
        Else
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("SALES_REGISTER")
        End If
        ' Protects the sheet with a fixed password and default permissions, but only when it is
        ' not already protected, so repeated key presses do not protect it again.
        If Not AppStartup.SummarySheet.IsProtected Then
            AppStartup.SummarySheet.Protect("Etds@2017", WorksheetProtectionPermissions.Default)
        End If
    End Sub

    ''' <summary>
    ''' Empty handler; disposing Timer1 triggers no cleanup here.
    ''' </summary>
    Private Sub OnTimerDisposedNoOp(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Disposed

    End Sub
End Class
