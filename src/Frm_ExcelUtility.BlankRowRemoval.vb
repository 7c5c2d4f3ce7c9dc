' Deletes rows from the summary sheet that were flagged by a marker but left blank, and reports
' cells that fail during data-table export. The delete handler searches the summary sheet for
' cells whose formula text is exactly "-Kolkata". For each match it checks a marker column, chosen
' by AppStartup.DownloadUrl, and column E, then deletes the row. All edits run inside one workbook
' update batch, and the sheet is protected again with Passmatt when they finish. A second menu
' item calls the same handler.
Imports System.Data.SqlClient
Imports DevExpress.Spreadsheet
Imports ExcelTestVB.ExcelClass
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Windows.Forms
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet.Export
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A row is deleted only when it holds a search match, its marker column shows "Searchstring",
    ''' and zero-based column 4 (E) shows empty text.
    ''' </summary>
    Private Sub RemoveMatchingEmptyRows(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteBlankAddedRecordMenu.Click
        Dim SpecificString As String = "-Kolkata"
        ' The search goes row by row and compares formula text. It only accepts cells whose whole
        ' content equals the search string.
        Dim options As SearchOptions = New SearchOptions()
        options.SearchBy = SearchBy.Rows
        options.SearchIn = SearchIn.Formulas
        options.MatchEntireCellContents = True
        Dim row As Integer = 0
        Dim MyList As IEnumerable(Of Cell) = AppStartup.SummarySheet.Search(SpecificString, options)
        ' The Finally block always calls EndUpdate, even after the early Return, so the batch is
        ' always closed.
        AppStartup.SourceWorkbook.BeginUpdate()
        Dim removed As Boolean
        Try
            If AppStartup.SummarySheet.IsProtected Then
                Dim st As Boolean = AppStartup.SummarySheet.Unprotect(Passmatt)
                ' If Passmatt fails to unprotect the sheet, no rows are deleted.
                If Not st Then Return
                ' The marker column is zero-based 21 (V) here, 27 (AB) for Computation or
                ' Correction, and 28 (AC) for Refund Adjustment. Any other DownloadUrl value
                ' deletes nothing.
                If AppStartup.DownloadUrl = "TDS Rectification" Then
                    ' A pass repeats while the previous pass deleted at least one row and the
                    ' match sequence still has items.
                    Do
                        removed = False
                        For Each C As Cell In MyList
                            row = C.RowIndex
                            ' Example: a match in row index 10 where V10 shows "Searchstring" and
                            ' E10 is empty causes row 10 to be deleted. The rows below it shift up
                            ' by one.
                            If AppStartup.SummarySheet.Cells(row, 21).DisplayText = "Searchstring" And AppStartup.SummarySheet.Cells(row, 4).DisplayText = "" Then
                                AppStartup.SummarySheet.Rows(row).Delete()
                                removed = True
                            End If
                        Next
                    Loop While removed AndAlso MyList.Count > 0
                ElseIf AppStartup.DownloadUrl = "TDS Computation" Or AppStartup.DownloadUrl = "TDS Correction" Then
                    Do
                        removed = False
                        For Each C As Cell In MyList
                            row = C.RowIndex
                            If AppStartup.SummarySheet.Cells(row, 27).DisplayText = "Searchstring" And AppStartup.SummarySheet.Cells(row, 4).DisplayText = "" Then
                                AppStartup.SummarySheet.Rows(row).Delete()
                                removed = True
                            End If
                        Next
                    Loop While removed AndAlso MyList.Count > 0
                ElseIf AppStartup.DownloadUrl = "Refund Adjustment" Then
                    Do
                        removed = False
                        For Each C As Cell In MyList
                            row = C.RowIndex
                            If AppStartup.SummarySheet.Cells(row, 28).DisplayText = "Searchstring" And AppStartup.SummarySheet.Cells(row, 4).DisplayText = "" Then
                                AppStartup.SummarySheet.Rows(row).Delete()
                                removed = True
                            End If
                        Next
                    Loop While removed AndAlso MyList.Count > 0
                End If
                AppStartup.SummarySheet.Protect(Passmatt, WorksheetProtectionPermissions.Default)
            Else
                ' This branch uses the same column rules as the protected branch.
                If AppStartup.DownloadUrl = "TDS Rectification" Then
                    Do
                        removed = False
                        For Each C As Cell In MyList
                            row = C.RowIndex
                            If AppStartup.SummarySheet.Cells(row, 21).DisplayText = "Searchstring" And AppStartup.SummarySheet.Cells(row, 4).DisplayText = "" Then
                                AppStartup.SummarySheet.Rows(row).Delete()
                                removed = True
                            End If
                        Next
                    Loop While removed AndAlso MyList.Count > 0
                ElseIf AppStartup.DownloadUrl = "TDS Computation" Or AppStartup.DownloadUrl = "TDS Correction" Then
                    Do
                        removed = False
                        For Each C As Cell In MyList
                            row = C.RowIndex
                            If AppStartup.SummarySheet.Cells(row, 27).DisplayText = "Searchstring" And AppStartup.SummarySheet.Cells(row, 4).DisplayText = "" Then
                                AppStartup.SummarySheet.Rows(row).Delete()
                                removed = True
                            End If
                        Next
                    Loop While removed AndAlso MyList.Count > 0
                ElseIf AppStartup.DownloadUrl = "Refund Adjustment" Then
                    Do
                        removed = False
                        For Each C As Cell In MyList
                            row = C.RowIndex
                            If AppStartup.SummarySheet.Cells(row, 28).DisplayText = "Searchstring" And AppStartup.SummarySheet.Cells(row, 4).DisplayText = "" Then
                                AppStartup.SummarySheet.Rows(row).Delete()
                                removed = True
                            End If
                        Next
                    Loop While removed AndAlso MyList.Count > 0
                End If
                ' The sheet is protected here as well, so it always ends protected, even if it
                ' started unprotected.
                AppStartup.SummarySheet.Protect(Passmatt, WorksheetProtectionPermissions.Default)
            End If
        Finally
            AppStartup.SourceWorkbook.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' This menu item shares the deletion logic with DeleteBlankAddedRecordMenu.
    ''' </summary>
    Private Sub OnRemoveRowsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteBlankAddedRecordMenuItem.Click
        RemoveMatchingEmptyRows(sender, e)
    End Sub

    ''' <summary>
    ''' Closes the wait message so the dialog is visible, then names the failing cell in A1 form,
    ''' such as "B5".
    ''' </summary>
    Private Sub OnCellValueConversionError(ByVal sender As System.Object, ByVal e As DevExpress.Spreadsheet.Export.CellValueConversionErrorEventArgs)
        AppStartup.CloseWaitMessage()
        MessageBox.Show("error occurs inside this cell : " & e.Cell.GetReferenceA1())
        e.DataTableValue = Nothing
        ' The export stores Nothing for this cell and goes on with the remaining cells.
        e.Action = DevExpress.Spreadsheet.Export.DataTableExporterAction.Continue
    End Sub

End Class
