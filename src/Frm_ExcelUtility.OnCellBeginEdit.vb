' Responds when the spreadsheet control starts editing a cell by taking the row index of that cell
' as text.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Method - Excel Read/Write"

    ''' <summary>
    ''' The edit goes ahead because this handler never sets e.Cancel.
    ''' </summary>
    Private Sub OnCellBeginEdit(sender As Object, e As DevExpress.XtraSpreadsheet.SpreadsheetCellCancelEventArgs) Handles SpreadsheetControl1.CellBeginEdit

        Dim strCellRowIndex As String
        strCellRowIndex = CStr(e.RowIndex)
    End Sub

#End Region

End Class
