' Compiled only outside console builds, this partial form class picks a right-click context menu
' from the name of the source workbook's active worksheet and shows it at the cursor. It also
' upper-cases the new PAN text box.
#If Not _MyType = "Console" Then
Imports DevExpress.CodeParser
Imports DevExpress.Spreadsheet
Imports System.Data.OleDb
Imports DevExpress.XtraSpreadsheet.Model
Imports WatiN.Core

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub OnSheetMouseUp(sender As Object, e As MouseEventArgs) Handles SpreadsheetControl1.MouseUp
        ' Log entries bracket the handler, one before the sheet check and one after it, so each
        ' mouse-up writes both.
        Activation.AppStartup.WriteLog(Activation.StringDecoder.ReadString(30385), Activation.StringDecoder.ReadString(92655), Activation.StringDecoder.ReadString(30708))
        ' Sheets are matched before the button is checked, so a click on an unlisted sheet, or any
        ' non-right click, shows no menu.
        If Activation.AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Salary" Or Activation.AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Salary (2)" Or Activation.AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Sheet13" Then
            If e.Button = Windows.Forms.MouseButtons.Right Then
                cmsSalarynew.Show(Cursor.Position)
            End If
        ElseIf Activation.AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "ChallanDetails" Then
            If e.Button = Windows.Forms.MouseButtons.Right Then
                CmsChallanDetails.Show(Cursor.Position)
            End If
        ElseIf Activation.AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Deducter" Then
            ' Deducter and Deductee both open cmsDeductee.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                cmsDeductee.Show(Cursor.Position)
            End If
        ElseIf Activation.AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Deductee" Then
            If e.Button = Windows.Forms.MouseButtons.Right Then
                cmsDeductee.Show(Cursor.Position)
            End If
        End If
        Activation.AppStartup.WriteLog(Activation.StringDecoder.ReadString(31538), Activation.StringDecoder.ReadString(92655), Activation.StringDecoder.ReadString(30708))
    End Sub


    ''' <summary>
    ''' It has no Handles clause, so it runs only if attached at runtime.
    ''' </summary>
    Private Sub ConvertPanToUpper(sender As Object, e As EventArgs)
        txtNewPAN.Text = txtNewPAN.Text.ToUpper
    End Sub

End Class
#End If
