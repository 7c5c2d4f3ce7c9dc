' Reconfigures the form each time the spreadsheet control's active worksheet changes. The handler
' writes a log entry, moves the cursor to A1 and freezes panes. Then, inside one workbook batch
' update, it runs two independent If chains keyed on the active sheet's name. The first chain
' swaps group boxes and template buttons and applies or removes protection; the second sets edit
' menu items and header label texts and positions. After the batch closes it recolors the selected
' column, and any exception closes a still-open batch before the message is shown.
Imports WatiN.Core
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports writer
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Utils
Imports DevExpress.Office.Utils
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub OnActiveSheetChangedHandler(ByVal sender As System.Object, ByVal e As ActiveSheetChangedEventArgs) Handles SpreadsheetControl1.ActiveSheetChanged
        Me.KeyPreview = True
        ' Records whether BeginUpdate has run, so the Catch block calls EndUpdate only when a
        ' batch is actually open. A failure in the logging, selection or freeze steps before
        ' BeginUpdate therefore never produces an unmatched EndUpdate.
        Dim batchOpen As Boolean = False
        Try
            ' The three log arguments are read from string resources by numeric id, so the logged
            ' text lives in the resources, not here.
            AppHelper.ExcelWorkbook.WriteLog(AppHelper.StringResources.ReadString(30385), AppHelper.StringResources.ReadString(91553), AppHelper.StringResources.ReadString(30708))
            ' Captured once and reused by every protect and unprotect call in both chains, while
            ' each branch condition re-reads the active sheet's name.
            Dim Selectsheet As DevExpress.Spreadsheet.Worksheet = AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet
            ' Resetting the selection on every switch means each sheet opens at its top-left cell,
            ' not where the user last left it.
            SpreadsheetControl1.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A1") ' SELECTING CURSOR PLACE A1
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell) ' SCROLLING TO CURRENT CURSOR CELL
            ' Runs after A1 is selected and scrolled into view, so it works from that cell rather
            ' than from a stale selection.
            FreezeAtActiveCell()
            ' All layout and protection changes below happen between BeginUpdate and EndUpdate, so
            ' the workbook applies them as one batch instead of refreshing after each change.
            CType(AppHelper.ExcelWorkbook.Workbook, IBatchUpdateable).BeginUpdate()
            batchOpen = True
            ' First chain: chooses group box, template buttons and protection. Or evaluates both
            ' name comparisons every time, which is harmless here because neither has side
            ' effects.
            If AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Salary Register" Or AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Section 194I(a) Machinery" Then
                GroupBox4.Left = GroupBox3.Left
                GroupBox4.Top = GroupBox3.Top
                GroupBox3.Visible = False
                GroupBox4.Visible = True

                rdoNameofEmployee.Checked = True
                btnImportTemplate.Visible = True
                btnExportTemplate.Visible = True
                BtnVerifyData.Left = BtnVerifyData.Left
                ' Buttons are laid out leftwards from the verify button in 150-pixel steps. For
                ' example, with BtnVerifyData.Left at 800, export lands at 650 and import at 500.
                btnExportTemplate.Left = BtnVerifyData.Left - 150
                btnImportTemplate.Left = btnExportTemplate.Left - 150
                Label7.Visible = False
                BtnImport.Visible = False
                ' Fixed column header positions, the same values the Form16Part-B branch of the
                ' second chain uses.
                Label10.Left = 391
                Label11.Left = 521
                Label12.Left = 668
                Label13.Left = 836
                Label14.Left = 1041
                Label17.Left = 1150
                Label17.Top = Label14.Top
                ' This sheet stays editable, so protection is removed if present; the second
                ' chain's Salary Register branch removes it again in the same way.
                If (Selectsheet.IsProtected()) Then
                    Selectsheet.Unprotect("S8LXd4WCZ7FQ") '17072019
                End If
            ElseIf AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "PF & ESIC" Then
                ' The second chain's final branch also matches PF & ESIC and sets these labels
                ' visible again, so that later assignment is what the user ends up seeing.
                Label10.Visible = False
                Label11.Visible = False
                Label12.Visible = False
                Label13.Visible = False
                Label14.Visible = False
                Label15.Visible = False
                If (Selectsheet.IsProtected()) Then
                    Selectsheet.Unprotect("S8LXd4WCZ7FQ") '17072019
                End If
            ElseIf AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Section 194I(a) Machinery" Then
                GroupBox4.Left = GroupBox3.Left
                GroupBox4.Top = GroupBox3.Top
                GroupBox3.Visible = False
                GroupBox4.Visible = True

                rdoNameofEmployee.Checked = True
                btnImportTemplate.Visible = True
                btnExportTemplate.Visible = True
                Label7.Visible = False
                If (Selectsheet.IsProtected()) Then
                    Selectsheet.Unprotect("S8LXd4WCZ7FQ") '17072019
                End If
            Else

                ' Any sheet not named above gets workbook protection with the structure locked and
                ' windows not locked, applied only if the workbook is not already protected.
                If AppHelper.ExcelWorkbook.Workbook.IsProtected <> True Then
                    AppHelper.ExcelWorkbook.Workbook.Protect("S8LXd4WCZ7FQ", True, False)
                End If
                If (Selectsheet.IsProtected() <> True) Then
                    ' The sheet is protected with the same password and permission value used by
                    ' every other Protect call in this handler, so the unprotect calls elsewhere
                    ' can reverse it.
                    Selectsheet.Protect("S8LXd4WCZ7FQ", CType(3, WorksheetProtectionPermissions))

                End If

                GroupBox4.Visible = False
                GroupBox3.Visible = True
                btnImportTemplate.Visible = False
                btnExportTemplate.Visible = False
                Label7.Visible = True

            End If

            ' Second chain, independent of the first: sets menu captions and visibility, plus
            ' header label texts and layout, for the active sheet.
            If AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Contractor 194C" Or AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Staff_Loan_17_2(2)" Then
                DeleteEditMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = True
                AddEditMenuItem.Text = "Add Contractor 194C"
                ModifyEditMenuItem.Text = "Modify Contractor 194C"
                DeleteEditMenuItem.Text = "Delete Contractor 194C"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee & Delete Sec 194C Contractor"
                PANModifyDeducteeMenuItem.Text = "PAN Modify 194C"

                ' These sheets show no header hint labels at all, including Label17, Label19 and
                ' Label20, which other branches leave untouched.
                Label10.Visible = False
                Label11.Visible = False
                Label12.Visible = False
                Label13.Visible = False
                Label14.Visible = False
                Label15.Visible = False
                Label17.Visible = False
                Label19.Visible = False
                Label20.Visible = False
            ElseIf AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Define Challan" Then
                ' Cells on the separate data sheet, not the active one, decide which challan
                ' options appear.
                Dim HFT3 As String = AppHelper.ExcelWorkbook.DataSheet.Cells(15, 1).DisplayText
                ' At most the first four characters are taken; shorter text is used as it is.
                Dim Bsr As String = Microsoft.VisualBasic.Left(AppHelper.ExcelWorkbook.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
                EditMenuItem1.Visible = True
                AddEditMenuItem.Text = "Add Challan"
                ModifyEditMenuItem.Text = "Modify Challan"
                DeleteEditMenuItem.Visible = False
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = False
                PANModifyDeducteeMenuItem.Visible = False
                DeleteBlankAddedRecordMenuItem.Visible = False
                Label10.Visible = False
                AddEditMenuItem.Visible = False
                ' The add item and Label10 start hidden and are shown only for TCS or CO with a
                ' leading number of at most 2012. For example, "2011-12" gives Left "2011" and Val
                ' 2011, so both are shown. Empty or non-numeric text gives Val 0, which also
                ' passes.
                If (HFT3 = "TCS" Or HFT3 = "CO") And Val(Bsr) <= 2012 Then
                    Label10.Visible = True
                    AddEditMenuItem.Visible = True
                End If
                Label11.Visible = True
                Label12.Visible = False
                Label13.Visible = False
                Label14.Visible = False
                Label15.Visible = True
                Label10.Text = "S.Number"
                Label11.Text = "Federal Bank Serial No"
                ' Challan definitions stay locked for direct editing; changes go through the menu
                ' items instead.
                If Selectsheet.IsProtected <> True Then
                    Selectsheet.Protect("S8LXd4WCZ7FQ", CType(3, WorksheetProtectionPermissions)) '17072019
                End If
            ElseIf AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Salary Register" Then
                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = False
                DeleteBlankAddedRecordMenuItem.Visible = False
                AddEditMenuItem.Text = "Add Employee Salary"
                ModifyEditMenuItem.Text = "Modify Employee Salary"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Employee Salary"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee & Delete Salary Record"
                AddEditMenuItem.Visible = True
                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True
                Label10.Text = "Employee Name"
                Label11.Text = "Employee PAN No."
                Label12.Text = "Amount"
                Label13.Text = "Under Section"
                Label14.Text = "Payment/Credit Date"
                Label13.BackColor = System.Drawing.Color.Tomato
                ' Positions are chained off Label13. If Label13.Left is 836, then Label12 is 668,
                ' Label11 is 500, Label10 is 350 and Label14 is 976.
                Label12.Left = Label13.Left - 168
                Label11.Left = Label12.Left - 168
                Label10.Left = Label11.Left - 150
                Label14.Left = Label13.Left + 140
                BtnImport.Visible = False
                If (Selectsheet.IsProtected()) Then
                    Selectsheet.Unprotect("S8LXd4WCZ7FQ") '17072019
                End If
            ElseIf AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Form16Part-B" Then
                Label19.Visible = False
                Label20.Visible = False
                ' Template buttons and multi-row menus appear only for these three CurrentApp
                ' values; for "- Pro" the import button is not made visible here.
                If AppHelper.ExcelWorkbook.CurrentApp = "- Pro" Or AppHelper.ExcelWorkbook.CurrentApp = "- PP" Or AppHelper.ExcelWorkbook.CurrentApp = "- NPP" Then
                    btnExportTemplate.Visible = True
                    BtnImport.Visible = False
                    BtnVerifyData.Left = 611
                    If AppHelper.ExcelWorkbook.CurrentApp <> "- Pro" Then
                        btnImportTemplate.Visible = True
                        ' Computed before btnExportTemplate is moved to 442 below, so the import
                        ' button is placed from the export button's previous Left, minus 5.
                        btnImportTemplate.Left = btnExportTemplate.Left - 5

                    End If
                    btnExportTemplate.Left = 442
                    btnExportTemplate.Width = 163
                    btnExportTemplate.Text = "Export Form16 Template"
                    btnImportTemplate.Text = "Import Form16 Template"
                    Label20.Text = "Last Processed Challan"
                    Label19.Visible = True ''bifurcation change
                    Label20.Visible = True ''bifurcation change
                    DeleteAllWithinChallanMenu.Visible = True
                    AddmultipleRowMenu.Visible = True

                    DeleteAllWithinchallanMainMenu.Visible = True
                    AddMultipleRowMainMenu.Visible = True
                End If
                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = True
                AddEditMenuItem.Text = "Add Contractor 194C"
                ModifyEditMenuItem.Text = "Modify Contractor 194C"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Contractor 194C"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee & Delete Sec 194C Contractor"
                PANModifyDeducteeMenuItem.Text = "PAN Modify 194C"
                AddEditMenuItem.Visible = True
                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True
                Label17.Visible = True
                Label10.Text = "Employee/ Non Employee"
                Label11.Text = "Employee PAN No."
                Label12.Text = "Amount"
                Label13.Text = "Under Section"
                Label14.Text = "Payment/Credit Date"
                Label10.Left = 391
                Label11.Left = 521
                Label12.Left = 668
                Label13.Left = 836
                Label14.Left = 1041
                Label17.Left = 1150
                Label17.Top = Label14.Top
                Label13.BackColor = System.Drawing.Color.LemonChiffon
                ' Protection is reapplied here because the first chain's Else branch already
                ' protected this sheet, and this check keeps it protected without calling Protect
                ' twice.
                If Selectsheet.IsProtected <> True Then
                    Selectsheet.Protect("S8LXd4WCZ7FQ", CType(3, WorksheetProtectionPermissions)) '17072019
                End If
            ElseIf AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Advance tds 194N" Then
                ' Template and multi-row controls are enabled only when CurrentApp equals this
                ' exact string; other values leave their current visibility unchanged.
                If AppHelper.ExcelWorkbook.CurrentApp = "Federal Bank Srl No" Then
                    DeleteAllWithinChallanMenu.Visible = True
                    AddmultipleRowMenu.Visible = True
                    DeleteAllWithinchallanMainMenu.Visible = True
                    AddMultipleRowMainMenu.Visible = True

                    btnImportTemplate.Visible = False
                    btnExportTemplate.Visible = True
                    BtnImport.Visible = False
                    BtnVerifyData.Left = 611
                    btnExportTemplate.Left = 442
                    btnExportTemplate.Width = 163
                    btnExportTemplate.Text = "Export Form16 Template"
                    btnImportTemplate.Text = "Import Form16 Template"
                    Label20.Text = "Last Processed Challan"
                    Label19.Visible = True ''bifurcation change
                    Label20.Visible = True ''bifurcation change
                    Label19.Top = Label20.Top
                    ' Label11 sits 10 pixels right of Label10's Left at this point, which is then
                    ' overwritten to 571 further down in this branch.
                    Label11.Left = Label10.Left + 10
                    Label19.Left = 620
                    Label20.Left = 441
                End If
                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = True
                AddEditMenuItem.Text = "Add Advance tds 194N"
                ModifyEditMenuItem.Text = "Modify Advance tds 194N"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Contractor 194C"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee & Delete Sec 194C Contractor"
                PANModifyDeducteeMenuItem.Text = "PAN Modify 194C"
                AddEditMenuItem.Visible = True
                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True
                Label10.Text = "Payee Name"
                Label11.Text = "Payee PAN No."
                Label12.Text = "Amount"
                Label13.Text = "Under Section"
                Label14.Text = "Payment/Credit Date"
                ' Header positions are the Form16Part-B values shifted right by 50. For example,
                ' 391 becomes 441 and 1041 becomes 1091.
                Label10.Left = 441
                Label11.Left = 571
                Label12.Left = 718
                Label13.Left = 886
                Label14.Left = 1091

                If Selectsheet.IsProtected <> True Then
                    Selectsheet.Protect("S8LXd4WCZ7FQ", CType(3, WorksheetProtectionPermissions)) '17072019
                End If
            ElseIf AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "Section 194I(a) Machinery" Or AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.Name = "PF & ESIC" Then
                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = False
                PANModifyDeducteeMenuItem.Text = "PAN Modify 194C"
                AddEditMenuItem.Text = "Add Employee Salary"
                ModifyEditMenuItem.Text = "Modify Employee Salary"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Employee Salary"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee & Delete Salary Record"
                DeleteAddedRecord_Salary_MenuItem.Visible = True
                AddEditMenuItem.Visible = True
                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True
                Label10.Text = "Employee Name"
                Label11.Text = "Employee PAN No."
                Label12.Text = "Amount"
                Label13.Text = "Under Section"
                Label14.Text = "Payment/Credit Date"
                Label13.BackColor = System.Drawing.Color.Tomato
                Label12.Left = Label13.Left - 168
                Label11.Left = Label12.Left - 168
                Label10.Left = Label11.Left - 150
                Label14.Left = Label13.Left + 140
            End If

            ' The batch is closed and the flag cleared before ColorSelectedColumn runs, so an
            ' exception from it cannot make the Catch block call EndUpdate a second time.
            CType(AppHelper.ExcelWorkbook.Workbook, IBatchUpdateable).EndUpdate()
            batchOpen = False
            ' Runs only on the success path, after the batch closes, so it sees the finished
            ' layout.
            AppHelper.ExcelWorkbook.ColorSelectedColumn()
        Catch ex As Exception
            ' Closes the batch left open by a failure between BeginUpdate and EndUpdate; leaving
            ' it open would keep the workbook in update mode.
            If batchOpen Then
                batchOpen = False
                CType(AppHelper.ExcelWorkbook.Workbook, IBatchUpdateable).EndUpdate()
            End If
            ' The error is reported to the user and not rethrown, so the sheet switch itself
            ' stands with whatever layout changes completed before the failure.
            MsgBox(ex.Message.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Removes frozen panes from whichever worksheet is currently active, undoing the freeze
    ''' applied on a sheet switch.
    ''' </summary>
    Private Sub UnfreezeActiveSheetPanes()
        AppHelper.ExcelWorkbook.Workbook.Worksheets.ActiveWorksheet.UnfreezePanes()
    End Sub

End Class
