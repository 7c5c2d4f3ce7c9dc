' Exports an Excel template to an .xls path the user picks, using Excel COM automation. The
' handler refuses to run while any Excel process exists, then starts its own Excel instance. It
' picks a template and sheet from three things: the active source worksheet name,
' AppStartup.DownloadUrl and, for the general template, a year read from AppStartup.DataSheet.
' Most branches open the template, show the save dialog, adjust sheet visibility, save a copy and
' close without saving; the MDBP branch copies the file byte for byte instead. Each branch,
' including the early exits, quits the Excel instance and releases its COM references.
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The Excel application, workbook and worksheet are local to this handler, and each branch
    ''' releases them before returning. No other method shares them.
    ''' </summary>
    Private Sub ExportReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportTemplate.Click

        Dim v_workbook As Excel.Workbook
        Dim v_worksheet As Excel.Worksheet
        Dim v_app As Excel.Application
        Dim dlgSave As SaveFileDialog

        ' Counts every process named Excel, including ones the user opened, so an unrelated open
        ' workbook also blocks the export.
        If Diagnostics.Process.GetProcessesByName("Excel").Count > 0 Then
            MsgBox("Please Close All Running Excel Files ", vbInformation, "Please Close File")
            Exit Sub
        End If

        AppStartup.WriteLog("Connecting to Excel", "Please Wait", "")

        ' Excel is started before the branch is chosen, so every later exit, including a missing
        ' template, has to quit and release this instance.
        v_app = New Excel.Application
        AppStartup.WriteLog("Loading Excel", "Please Wait", "")

        ' Or evaluates both comparisons, and either sheet name leads into the four-mode branch
        ' below.
        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "408AER" Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "408AEP" Then

            ' All four modes read the same Form_408AE_MDB.xls and differ only in the sheet
            ' shown and the suggested name. Any other mode exports nothing.
            If AppStartup.DownloadUrl = "MDB" Then

                ' The existence check uses Application.StartupPath, while the open below builds
                ' its path from My.Application.Info.DirectoryPath.
                If System.IO.File.Exists(Application.StartupPath & "\XLTemplateOutput\" & "Form_408AE_MDB.xls") = False Then
                    MsgBox("Template Does not Exist ", vbInformation, Nothing)
                    v_app.Quit()
                    Marshal.FinalReleaseComObject(v_app)
                    Exit Sub
                End If

                v_workbook = v_app.Workbooks.Open(My.Application.Info.DirectoryPath & "\XLTemplateOutput\" & "Form_408AE_MDB.xls")

                dlgSave = New SaveFileDialog()

                ' The suggested name ends with the current day, month and four-digit year, joined
                ' by underscores.
                dlgSave.FileName = "Form_408AE_MDB" + "_" + Format(Now(), "dd_MM_yyyy")
                dlgSave.Filter = "Excel Sheet (*.xls)|*.xls"
                ' The dialog result is only checked after the sheet changes, so the workbook is
                ' renamed and re-shown in memory even when the user cancels.
                Dim result As DialogResult = dlgSave.ShowDialog()
                ' Sheets is indexed from 1, so this is the fourth sheet in the template.
                v_worksheet = v_workbook.Sheets(4)


                v_worksheet.Name = "WorkSheet"
                v_worksheet.Activate()
                ' The target sheet is made visible before sheet 1 is hidden, because Excel rejects
                ' hiding a workbook's last visible sheet.
                v_worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
                CType(v_workbook.Sheets(1), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                If result = DialogResult.OK AndAlso Trim(dlgSave.FileName) <> "" Then


                    ' Turning alerts off stops Excel prompting when the chosen path already
                    ' exists; alerts are restored straight after SaveAs.
                    v_workbook.Application.DisplayAlerts = False

                    ' Only the file name is passed; every other SaveAs argument is left at Excel's
                    ' default.
                    v_workbook.SaveAs(dlgSave.FileName, , , , , , , , , , , )
                    v_workbook.Application.DisplayAlerts = True

                End If

                MsgBox("Template Exported Successfully ", vbOKOnly, Nothing)


                ' Closing with False discards unsaved edits. When the dialog was cancelled, this
                ' leaves the template file on disk unchanged.
                v_workbook.Close(False)
                v_app.Quit()

                ' Collecting and waiting for finalizers lets the runtime wrappers for temporary
                ' COM objects, such as the Sheets collections read above, release Excel before the
                ' final releases below.
                GC.Collect()
                GC.WaitForPendingFinalizers()

                Marshal.FinalReleaseComObject(v_worksheet)
                Marshal.FinalReleaseComObject(v_workbook)
                Marshal.FinalReleaseComObject(v_app)


            ElseIf AppStartup.DownloadUrl = "MDBP" Then

                ' This mode never opens a workbook, so only the application object needs
                ' releasing.
                AppStartup.WriteLog("Creating File", "Please Wait", "")

                If System.IO.File.Exists(Application.StartupPath & "\XLTemplateOutput\" & "Form_408AE_MDB.xls") = False Then
                    MsgBox("Template Does not Exist ", vbInformation, Nothing)
                    v_app.Quit()
                    Marshal.FinalReleaseComObject(v_app)
                    Exit Sub
                End If
                AppStartup.WriteLog("Finding Template for Form 24Q", "Please Wait", "")
                AppStartup.WriteLog("Found Template for Form 24Q", "Please Wait", "")

                Dim dlgSave1 As SaveFileDialog = New SaveFileDialog()
                dlgSave1.FileName = "Deductee_Form_408AEP_" + Format(Now(), "dd_MM_yyyy")
                dlgSave1.Filter = "Excel Sheet (*.xls)|*.xls"
                Dim result1 As DialogResult = dlgSave1.ShowDialog()
                AppStartup.WriteLog("Copying Deductee File to Target ", "Please Wait", "")
                If result1 = DialogResult.OK AndAlso Trim(dlgSave1.FileName) <> "" Then
                    ' The template is copied as it stands, with no sheet hidden or renamed.
                    FileCopy(Application.StartupPath & "\XLTemplateOutput\" & "Form_408AE_MDB.xls", dlgSave1.FileName)
                End If
                AppStartup.WriteLog("Updating Deductee file Please Wait", "Please Wait", "")
                MsgBox("Template Exported Successfully ", vbOKOnly, Nothing)
                v_app.Quit()
                GC.Collect()
                GC.WaitForPendingFinalizers()
                Marshal.FinalReleaseComObject(v_app)

            ElseIf AppStartup.DownloadUrl = "26QE" Then

                If System.IO.File.Exists(Application.StartupPath & "\XLTemplateOutput\" & "Form_408AE_MDB.xls") = False Then
                    MsgBox("Template Does not Exist ", vbInformation, Nothing)
                    v_app.Quit()
                    Marshal.FinalReleaseComObject(v_app)
                    Exit Sub
                End If
                v_workbook = v_app.Workbooks.Open(My.Application.Info.DirectoryPath & "\XLTemplateOutput\" & "Form_408AE_MDB.xls")

                dlgSave = New SaveFileDialog()

                dlgSave.FileName = "Form_26QE_MDB" + "_" + Format(Now(), "dd_MM_yyyy")

                dlgSave.Filter = "Excel Sheet (*.xls)|*.xls"
                Dim result As DialogResult = dlgSave.ShowDialog()
                ' Same steps as the MDB mode, but the third sheet is shown and the suggested name
                ' differs.
                v_worksheet = v_workbook.Sheets(3)


                v_worksheet.Name = "WorkSheet"
                v_worksheet.Activate()
                v_worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
                CType(v_workbook.Sheets(1), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                If result = DialogResult.OK AndAlso Trim(dlgSave.FileName) <> "" Then


                    v_workbook.Application.DisplayAlerts = False

                    v_workbook.SaveAs(dlgSave.FileName, , , , , , , , , , , )
                    v_workbook.Application.DisplayAlerts = True

                End If

                MsgBox("Template Exported Successfully ", vbOKOnly, Nothing)


                v_workbook.Close(False)
                v_app.Quit()
                GC.Collect()
                GC.WaitForPendingFinalizers()

                Marshal.FinalReleaseComObject(v_worksheet)
                Marshal.FinalReleaseComObject(v_workbook)
                Marshal.FinalReleaseComObject(v_app)

            ElseIf AppStartup.DownloadUrl = "FORM3BB" Then

                If System.IO.File.Exists(Application.StartupPath & "\XLTemplateOutput\" & "Form_408AE_MDB.xls") = False Then
                    MsgBox("Template Does not Exist ", vbInformation, Nothing)
                    v_app.Quit()
                    Marshal.FinalReleaseComObject(v_app)
                    Exit Sub
                End If

                v_workbook = v_app.Workbooks.Open(My.Application.Info.DirectoryPath & "\XLTemplateOutput\" & "Form_408AE_MDB.xls")

                dlgSave = New SaveFileDialog()

                dlgSave.FileName = "Form_FORM3BB_MDB" + "_" + Format(Now(), "dd_MM_yyyy")

                dlgSave.Filter = "Excel Sheet (*.xls)|*.xls"
                Dim result As DialogResult = dlgSave.ShowDialog()
                ' Unlike the other modes, the second sheet is renamed to 408AEP rather than
                ' WorkSheet.
                v_worksheet = v_workbook.Sheets(2)


                v_worksheet.Name = "408AEP"
                v_worksheet.Activate()
                v_worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
                CType(v_workbook.Sheets(1), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                If result = DialogResult.OK AndAlso Trim(dlgSave.FileName) <> "" Then

                    v_workbook.Application.DisplayAlerts = False
                    v_workbook.SaveAs(dlgSave.FileName, , , , , , , , , , , )
                    v_workbook.Application.DisplayAlerts = True

                End If

                MsgBox("Template Exported Successfully ", vbOKOnly, Nothing)


                v_workbook.Close(False)
                v_app.Quit()
                GC.Collect()
                GC.WaitForPendingFinalizers()

                Marshal.FinalReleaseComObject(v_worksheet)
                Marshal.FinalReleaseComObject(v_workbook)
                Marshal.FinalReleaseComObject(v_app)

            Else
                ' For any other DownloadUrl value, no workbook is opened and the Excel instance is
                ' simply shut down.
                v_app.Quit()
                Marshal.FinalReleaseComObject(v_app)
            End If

        Else

            ' Only the two sheet names checked above use the 408AE template; any other active
            ' sheet uses Form.xls.
            If System.IO.File.Exists(Application.StartupPath & "\XLTemplateOutput\" & "Form.xls") = False Then
                MsgBox("Template Does not Exist ", vbInformation, Nothing)
                v_app.Quit()
                Marshal.FinalReleaseComObject(v_app)
                Exit Sub
            End If

            v_workbook = v_app.Workbooks.Open(My.Application.Info.DirectoryPath & "\XLTemplateOutput\" & "Form.xls")

            dlgSave = New SaveFileDialog()
            dlgSave.FileName = "Form_26Q_" + Format(Now(), "dd_MM_yyyy")
            dlgSave.Filter = "Excel Sheet (*.xls)|*.xls"
            Dim result As DialogResult = dlgSave.ShowDialog()
            ' The first four characters of cell (30,1) are read as a year and compared as a
            ' number. For example, "2019-20" gives 2019 and selects sheet "1", "2015-16"
            ' selects sheet "2", and "2012-13" selects sheet "3". Empty text or a non-numeric
            ' prefix gives Val 0, which selects sheet "3".
            If Val(Strings.Left(CType(AppStartup.DataSheet.Cells, DevExpress.Spreadsheet.Range)(30, 1).DisplayText, 4)) >= 2018 Then
                v_worksheet = v_workbook.Sheets("ChallaNo")
                ' Cell A1 of the ChallaNo sheet records which year band was chosen: 2018 here,
                ' 2013 or 2012 in the other bands.
                v_worksheet.Cells(1, 1) = "2018"
                v_worksheet = v_workbook.Sheets("1")
                v_worksheet.Activate()
                v_worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
            ElseIf Val(Strings.Left(CType(AppStartup.DataSheet.Cells, DevExpress.Spreadsheet.Range)(30, 1).DisplayText, 4)) < 2018 And Val(Strings.Left(CType(AppStartup.DataSheet.Cells, DevExpress.Spreadsheet.Range)(30, 1).DisplayText, 4)) > 2012 Then

                v_worksheet = v_workbook.Sheets("ChallaNo")
                v_worksheet.Cells(1, 1) = "2013"
                v_worksheet = v_workbook.Sheets("2")
                v_worksheet.Activate()
                v_worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
                v_worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
            ElseIf Val(Strings.Left(CType(AppStartup.DataSheet.Cells, DevExpress.Spreadsheet.Range)(30, 1).DisplayText, 4)) < 2013 Then
                v_worksheet = v_workbook.Sheets("ChallaNo")
                v_worksheet.Cells(1, 1) = "2012"
                v_worksheet = v_workbook.Sheets("3")
                v_worksheet.Activate()
                v_worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
            End If

            ' Same save rule as the other modes: nothing is written unless the dialog returned OK
            ' with a non-blank name.
            If result = DialogResult.OK AndAlso Trim(dlgSave.FileName) <> "" Then
                v_workbook.Application.DisplayAlerts = False
                v_workbook.SaveAs(dlgSave.FileName, , , , , , , , , , , )
                v_workbook.Application.DisplayAlerts = True
            End If
            MsgBox("Template Exported Successfully ", vbOKOnly, Nothing)


            ' The template is closed without saving, so the ChallaNo marker and sheet changes stay
            ' only in the saved copy.
            v_workbook.Close(False)
            v_app.Quit()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' The worksheet reference is released before the workbook and the application.
            Marshal.FinalReleaseComObject(v_worksheet)
            Marshal.FinalReleaseComObject(v_workbook)
            Marshal.FinalReleaseComObject(v_app)


        End If

    End Sub
End Class
