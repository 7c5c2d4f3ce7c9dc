' Freezes panes in the active worksheet at the control's active cell, or unfreezes them on two
' worksheets identified by name. A start cell is selected first, depending on the sheet's code
' name. Its position relative to the visible range then decides whether rows, columns, both or
' nothing are frozen.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Menu
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports DevExpress.XtraEditors

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub FreezeAtActiveCell()
        Dim sheet As Worksheet = Activation.AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet

        ' Sheets matching either name never keep frozen panes.
        If sheet.Name = Activation.StringDecoder.ReadString(31610) Or sheet.Name = Activation.StringDecoder.ReadString(32446) Then
            sheet.UnfreezePanes()

            Return
        End If

        If sheet.CodeName = Activation.StringDecoder.ReadString(92526) Then
            SpreadsheetControl1.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range(Activation.StringDecoder.ReadString(32086))
        Else
            SpreadsheetControl1.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range(Activation.StringDecoder.ReadString(32113))
        End If

        Dim topLeftActiveCell As Cell
        Dim vRange As Range = SpreadsheetControl1.VisibleRange
        topLeftActiveCell = SpreadsheetControl1.ActiveCell

        ' Example: with the active cell at row 5 and the top visible row 0, the offset is 4, so
        ' the four rows above the cell stay frozen.
        Dim fz_rowindex As Integer = topLeftActiveCell.RowIndex - vRange.TopRowIndex - 1
        Dim fz_colindex As Integer = topLeftActiveCell.ColumnIndex - vRange.LeftColumnIndex - 1

        ' An active cell outside the visible range, or at its top-left corner, leaves the panes
        ' unchanged.
        If vRange.IsIntersecting(topLeftActiveCell) Then
            If topLeftActiveCell.ColumnIndex = vRange.LeftColumnIndex Then
                If topLeftActiveCell.RowIndex <> vRange.TopRowIndex Then
                    sheet.FreezeRows(fz_rowindex, vRange)
                    Return
                End If
            Else
                If topLeftActiveCell.RowIndex = vRange.TopRowIndex Then
                    sheet.FreezeColumns(fz_colindex, vRange)
                    Return
                End If
                ' Reached only when the cell is neither in the left column nor in the top row, so
                ' both offsets are non-negative.
                sheet.FreezePanes(fz_rowindex, fz_colindex, vRange)
            End If
        End If
    End Sub

End Class
