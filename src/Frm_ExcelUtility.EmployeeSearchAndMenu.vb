' Form code that searches employee records by name, tax ID or challan number, unfreezes sheet
' panes, records an activity and log entry, and appends an editable row to a salary sheet. The
' search handler picks a filter from the checked radio button and hands the text and a SearchBy
' mode to SearchDeducteebyFilter. The row handler reads a year from AppStartup.DataSheet and uses
' it to pick one of three worksheets in the control's workbook. It keeps that workbook and sheet
' in the shared AppStartup fields, so later code reading AppStartup.ArchiveSheet sees the last
' sheet changed.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Data.Common
Imports Microsoft.VisualBasic.FileIO
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Search rejects "All" (nothing selected) and an empty tax ID, and shows a prompt when no
    ''' radio button is checked. Any exception in the search ends in the Catch, which shows its
    ''' message.
    ''' </summary>
    Private Sub HandleSearchClick(sender As Object, e As EventArgs) Handles BtnSearchEmp.Click
        Try
            If rdoNameofEmployee.Checked = True Then
                If cboEmployee.Text = "All" Then
                    MsgBox("Please Select Employee From List")
                    Exit Sub
                Else
                    ' Substring(0, Len(text)) returns the whole text, so the full combo text is
                    ' passed; for "ABC" it is Substring(0, 3) = "ABC".
                    Dim search As String = cboEmployee.Text.Substring(0, Len(cboEmployee.Text))
                    SearchDeducteebyFilter(search, SearchBy.DeducteeName)
                End If
            ElseIf rdoemppan.Checked = True Then
                If TxtEmpPan.Text = "" Then
                    MsgBox("Please Enter Employee PAN")
                    Exit Sub
                Else
                    ' The upper-cased tax ID is written back into the text box, so the user sees
                    ' the form that was searched.
                    TxtEmpPan.Text = TxtEmpPan.Text.ToUpper
                    ' Only the first five characters of the tax ID are searched. Text shorter than
                    ' five characters makes Substring throw, which the Catch reports.
                    Dim search As String = TxtEmpPan.Text.ToUpper.Substring(0, 5)
                    SearchDeducteebyFilter(search, SearchBy.Pan)
                End If
            ElseIf rbochallanno.Checked = True Then
                If cboChallanNo.Text = "All" Then
                    MsgBox("Please Select from List")
                    Exit Sub
                Else
                    Dim search As String = cboChallanNo.Text.Substring(0, Len(cboChallanNo.Text))
                    SearchDeducteebyFilter(search, SearchBy.ChallanNo)
                End If
            Else
                MsgBox("Please Select Employee From List")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub OnUnfreezePanesClick(sender As Object, e As EventArgs) Handles UnFreezePanesToolStripMenuItem.Click
        UnfreezeActiveSheetPanes()
    End Sub

    ''' <summary>
    ''' Posts a usage record first, then stores the arguments in shared AppStartup fields and writes
    ''' a log entry. _Path fills both ErrorText and UpdateMessage, and _FormName goes into
    ''' DownloadUrl.
    ''' </summary>
    Public Sub SendOption(ByVal _FileName As String, ByVal _Path As String, ByVal _FormName As String)
        TextHelper.PostActivityToWebsite("Utility", "EXCEL")
        AppStartup.ActiveFilePath = _FileName
        AppStartup.DownloadUrl = _FormName
        AppStartup.ErrorText = _Path
        AppStartup.UpdateMessage = _Path
        AppStartup.WriteLog(LogFilePath, LogFileName, StringDecoder.ReadString(48784))
    End Sub

    Private Sub UpdateWorksheetByYear(sender As Object, e As EventArgs) Handles AddMenuItem1.Click

        ' Text shorter than four characters in that cell ends the command without changes. Text
        ' that Val cannot read as a number gives 0, which falls through to the bonus sheet.
        If Len(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString) < 4 Then Exit Sub
        ' The first four characters are taken as the year; for "2019-20" the year is "2019", and
        ' 2019 >= 2018 selects the 2018 sheet.
        Dim YearofWorkSheet As String = AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString.Substring(0, 4)

        ' Sheet lookups below run against the workbook open in the control, and later code can
        ' reach it through AppStartup.SourceWorkbook.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        If Val(YearofWorkSheet) >= 2018 Then
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(OTHERSALARYDETAIL2018)

            Dim range1 As DevExpress.Spreadsheet.Range = AppStartup.ArchiveSheet.GetDataRange
            ' BottomRowIndex is zero-based, so lastRow is the index of the first empty row under
            ' the data. myRowAfter is that row's one-based number for A1-style references: data
            ' ending at index 9 gives lastRow 10 and the range "ED11:BZ11".
            Dim lastRow As Integer = range1.BottomRowIndex + 1

            Dim myRowAfter As String = lastRow + 1
            Dim maxRangeColumn As String = "ED" & myRowAfter & ":BZ" & myRowAfter
            Dim TotalAmount As String = "FY:FY"
            ' The serial number continues from column A of the last data row; text that Val cannot
            ' read gives 0, so the new row gets 1.
            Dim SrNo As Double = Val(AppStartup.ArchiveSheet.Cells(range1.BottomRowIndex, 0).DisplayText) + 1

            ' Edits are batched between BeginUpdate and EndUpdate, so the control redraws once
            ' after all of them.
            AppStartup.SourceWorkbook.BeginUpdate()

            ' A protected sheet is unprotected before writing. Both branches then protect the
            ' sheet again with Default permissions, so only the cells unlocked here stay editable.
            If AppStartup.ArchiveSheet.IsProtected = True Then
                AppStartup.ArchiveSheet.Unprotect(password)

                ' Zero-based column index 92 (column CO) receives the marker that flags the row as
                ' added by this command.
                AppStartup.ArchiveSheet.Cells(lastRow, 92).SetValue(AddedRowMarker) 'SL.no
                AppStartup.ArchiveSheet.Cells(lastRow, 0).SetValue(SrNo) ' SRNO
                ' Unlocking must happen before Protect. The new row's span and the whole total
                ' column stay editable, and the green fill shows the user which row was added.
                AppStartup.ArchiveSheet.Range(maxRangeColumn).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(TotalAmount).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(maxRangeColumn).FillColor = Color.LightGreen

                AppStartup.ArchiveSheet.Protect(password, DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            Else

                AppStartup.ArchiveSheet.Cells(lastRow, 0).SetValue(SrNo) ' SRNO
                AppStartup.ArchiveSheet.Cells(lastRow, 92).SetValue(AddedRowMarker)
                AppStartup.ArchiveSheet.Range(maxRangeColumn).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(TotalAmount).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(maxRangeColumn).FillColor = Color.LightGreen

                AppStartup.ArchiveSheet.Protect(password, DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            End If

            AppStartup.SourceWorkbook.EndUpdate()

        ElseIf Val(YearofWorkSheet) < 2018 And Val(YearofWorkSheet) >= 2013 Then
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(OTHERSALARYDETAIL2013To2017)
            Dim range1 As DevExpress.Spreadsheet.Range = AppStartup.ArchiveSheet.GetDataRange
            Dim lastRow As Integer = range1.BottomRowIndex + 1

            Dim myRowAfter As String = lastRow + 1
            Dim maxRangeColumn As String = "ED" & myRowAfter & ":BH" & myRowAfter
            Dim TotalAmount As String = "FW:FW"
            Dim SrNo As Double = Val(AppStartup.ArchiveSheet.Cells(range1.BottomRowIndex, 0).DisplayText) + 1

            AppStartup.SourceWorkbook.BeginUpdate()

            If AppStartup.ArchiveSheet.IsProtected = True Then
                Dim IsSuccess As Boolean = AppStartup.ArchiveSheet.Unprotect(password)

                ' Zero-based column index 59 (column BH) holds the marker on this sheet.
                AppStartup.ArchiveSheet.Cells(lastRow, 59).SetValue(AddedRowMarker) ' SLNO
                AppStartup.ArchiveSheet.Cells(lastRow, 0).SetValue(SrNo) ' SRNO
                AppStartup.ArchiveSheet.Range(maxRangeColumn).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(TotalAmount).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(maxRangeColumn).FillColor = Color.LightGreen

                AppStartup.ArchiveSheet.Protect(password, DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            Else
                AppStartup.ArchiveSheet.Cells(lastRow, 0).SetValue(SrNo) ' SRNO
                AppStartup.ArchiveSheet.Cells(lastRow, 59).SetValue(AddedRowMarker) ' SLNO
                AppStartup.ArchiveSheet.Range(maxRangeColumn).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(TotalAmount).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(maxRangeColumn).FillColor = Color.LightGreen

                AppStartup.ArchiveSheet.Protect(password, DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            End If

            AppStartup.SourceWorkbook.EndUpdate()

        Else

            ' Years before 2013 and year text that reads as 0 both land on the bonus sheet.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(BONUSSALARYDETAIL)

            Dim range1 As DevExpress.Spreadsheet.Range = AppStartup.ArchiveSheet.GetDataRange
            Dim lastRow As Integer = range1.BottomRowIndex + 1

            Dim myRowAfter As String = lastRow + 1
            ' On this sheet the unlocked span runs from ED to AD on the new row, and column GX is
            ' the total column that is left editable.
            Dim maxRangeColumn As String = "ED" & myRowAfter & ":AD" & myRowAfter
            Dim TotalAmount As String = "GX:GX"
            Dim SrNo As Double = Val(AppStartup.ArchiveSheet.Cells(range1.BottomRowIndex, 0).DisplayText) + 1

            AppStartup.SourceWorkbook.BeginUpdate()

            If AppStartup.ArchiveSheet.IsProtected = True Then
                AppStartup.ArchiveSheet.Unprotect(password)

                ' Zero-based column index 27 (column AB) holds the marker on the bonus sheet.
                AppStartup.ArchiveSheet.Cells(lastRow, 27).SetValue(AddedRowMarker) 'SLno
                AppStartup.ArchiveSheet.Cells(lastRow, 0).SetValue(SrNo) ' SRNO
                AppStartup.ArchiveSheet.Range(maxRangeColumn).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(TotalAmount).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(maxRangeColumn).FillColor = Color.LightGreen

                AppStartup.ArchiveSheet.Protect(password, DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            Else

                AppStartup.ArchiveSheet.Cells(lastRow, 0).SetValue(SrNo) ' SRNO
                AppStartup.ArchiveSheet.Cells(lastRow, 27).SetValue(AddedRowMarker) 'SLno
                AppStartup.ArchiveSheet.Range(maxRangeColumn).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(TotalAmount).Protection.Locked = False
                AppStartup.ArchiveSheet.Range(maxRangeColumn).FillColor = Color.LightGreen

                AppStartup.ArchiveSheet.Protect(password, DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            End If

            AppStartup.SourceWorkbook.EndUpdate()

        End If

    End Sub

End Class
