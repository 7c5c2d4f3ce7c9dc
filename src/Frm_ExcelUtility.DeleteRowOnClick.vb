' Handles the context-menu command that deletes an added deductee row from the workbook shown in
' SpreadsheetControl1. The handler stores the control's document and a mode-dependent summary
' worksheet in shared AppStartup fields, then uses the same AppStartup.DownloadUrl value to pick
' which column marks a row as deletable. A row is removed only when its marker cell shows the
' expected text; otherwise a message is shown. Each deletion runs between BeginUpdate and
' EndUpdate, with the sheet unprotected and then protected again using one password.
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraEditors
Imports ExtExpress
Imports Activation


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub DeleteRowOnClick(sender As Object, e As EventArgs) Handles DeleteAddedDeducteeMenuItem1.Click
        ' AppStartup fields are shared state, so any later code that reads SourceWorkbook or
        ' SummarySheet sees the values set here.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
        Else
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        End If


        ' RowIndex is zero-based and is used directly as the row index into SummarySheet, so a
        ' cell on sheet row 5 gives index 4.
        Dim deleteAddedDeducteeRow2 As Integer = SpreadsheetControl1.ActiveCell.RowIndex
        Dim deleteDeducteeRowIndex As String = CStr(deleteAddedDeducteeRow2 + 1)

        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            ' Column index 21 is zero-based, which is sheet column V. Any other display text,
            ' including an empty cell, leads to the message instead of a delete.
            If AppStartup.SummarySheet.Cells(deleteAddedDeducteeRow2, 21).DisplayText = StringDecoder.ReadString(28087) Then
                AppStartup.SourceWorkbook.BeginUpdate()
                ' The Finally block makes EndUpdate run even when the early Return after a failed
                ' Unprotect leaves the method, so the batch update is always closed.
                Try
                    If AppStartup.SummarySheet.IsProtected Then
                        ' If the password is rejected, nothing is deleted and the sheet stays
                        ' protected.
                        If Not AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643)) Then Return
                        AppStartup.SummarySheet.Rows(deleteAddedDeducteeRow2).Delete()
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.SummarySheet.Rows(deleteAddedDeducteeRow2).Delete()
                        ' The sheet ends up protected after the delete even when it was
                        ' unprotected beforehand.
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            Else
                ' Shown when the marker cell does not hold the expected text, so the row is left
                ' in place.
                MessageBox.Show(StringDecoder.ReadString(49259))
            End If

        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
            ' This follows the same flow as the branch above, but for two modes whose marker is in
            ' column index 27 (sheet column AB).
            If AppStartup.SummarySheet.Cells(deleteAddedDeducteeRow2, 27).DisplayText = StringDecoder.ReadString(28087) Then
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    If AppStartup.SummarySheet.IsProtected Then
                        If Not AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643)) Then Return
                        AppStartup.SummarySheet.Rows(deleteAddedDeducteeRow2).Delete()
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.SummarySheet.Rows(deleteAddedDeducteeRow2).Delete()
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            Else
                MessageBox.Show(StringDecoder.ReadString(49259))
            End If
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            If AppStartup.SummarySheet.Cells(deleteAddedDeducteeRow2, 28).DisplayText = StringDecoder.ReadString(28087) Then
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    If AppStartup.SummarySheet.IsProtected Then
                        If Not AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643)) Then Return
                        AppStartup.SummarySheet.Rows(deleteAddedDeducteeRow2).Delete()
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.SummarySheet.Rows(deleteAddedDeducteeRow2).Delete()
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            Else
                MessageBox.Show(StringDecoder.ReadString(49259))
            End If
        End If

    End Sub
End Class
