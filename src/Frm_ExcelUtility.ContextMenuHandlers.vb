' Routes the spreadsheet's right-click menu items to per-sheet actions by comparing the active
' worksheet's name with fixed sheet names, so one menu item does different work on the challan,
' deductee, salary and Form 3BA sheets. Most routers read AppStartup.SourceWorkbook without
' assigning it, and only RouteSheetClick and DeleteRowOnSheet refresh it from
' SpreadsheetControl1.Document. After some dispatches a form-level flag is set to record that the
' click was handled. DeleteRowOnSheet picks the target sheet and mark column from a year read off
' the data sheet, then deletes the marked row inside an update batch and leaves the sheet
' protected. Two items open the video form with a chosen tutorial file.
Imports BrasatiaDownload.Ext
Imports RegistrationCommn

Imports System.Security

Imports System.Collections.Generic
Imports System.Data.OleDb

Imports System.Data.SqlClient
Imports System.Security.Permissions
Imports Microsoft.Win32.SafeHandles
Imports System.Security.AccessControl
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraEditors
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraSpreadsheet.Commands

Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraSpreadsheet.Export
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Empty handler, reached from its own menu item and from RouteSheetEdit on the challan sheet,
    ''' so the delete item does nothing there.
    ''' </summary>
    Private Sub HandleNoOpEvent(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteAddedChallanMenuItem1.Click

    End Sub

#Region " Demo code for making right click menu"

    ''' <summary>
    ''' Refreshes the shared workbook reference from the control before dispatching, and the routers
    ''' below rely on that reference already being set.
    ''' </summary>
    Private Sub RouteSheetClick(ByVal sender As Object, ByVal e As EventArgs) Handles AddEditMenuItem.Click
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Challan List" Then
            AddChallanRow(sender, e)
        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Deductee List" Then
            UpdateWorksheetByYear(sender, e)
            ' Set only on the deductee and salary branches, so the challan branch leaves the flag
            ' unchanged.
            _handledClearFlag = True


        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Salary List" Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Form 3BA" Then
            FillNumberedRows(sender, e)
            _handledClearFlag = True
        End If

    End Sub

    ''' <summary>
    ''' Reads AppStartup.SourceWorkbook without reassigning it, so it must already reference the
    ''' control's document, as RouteSheetClick or DeleteRowOnSheet leave it.
    ''' </summary>
    Private Sub RouteSheetMenu(ByVal sender As Object, ByVal e As EventArgs) Handles ModifyEditMenuItem.Click

        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Challan List" Then
            UpdateRowLockState(sender, e)
        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Deductee List" Then
            FillNextRowFromTemplate(sender, e)
        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Salary List" Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Form 3BA" Then
            HighlightEditableCells(sender, e)
        End If

    End Sub
    ''' <summary>
    ''' On the salary side a row is deleted and _handledCopyFlag is set; on the challan side the
    ''' empty handler runs and no flag changes.
    ''' </summary>
    Private Sub RouteSheetEdit(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteEditMenuItem.Click
        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Challan List" Then
            HandleNoOpEvent(sender, e)
        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Deductee List" Then
            ApplyProtectionByVersion(sender, e)
        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Salary List" Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Form 3BA" Then
            DeleteRowOnClick(sender, e)
            _handledCopyFlag = True
        End If
    End Sub


    ''' <summary>
    ''' Challan List is excluded up front, so on that sheet the click runs no action and leaves
    ''' _handledRemoveFlag as it was.
    ''' </summary>
    Private Sub RouteSheetRowDelete(ByVal sender As Object, ByVal e As EventArgs) Handles MarkDeducteeAndDeleteaddSalaryMenuItem.Click
        If Not (AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Challan List") Then
            If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Deductee List" Then
                AppendDataRowByYear(sender, e)
                _handledRemoveFlag = True
            ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Salary List" Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Form 3BA" Then
                HighlightSelectedInputCells(sender, e)
                _handledRemoveFlag = True
            End If
        End If


    End Sub
    Private Sub DeleteRowOnSheet(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteAddedRecord_Salary_MenuItem.Click
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document

        ' The first four characters of this cell are read as a year. For example, "2019-20" gives
        ' 2019. Text shorter than four characters is padded with spaces first, and non-numeric or
        ' empty text gives Val = 0, which falls into the last branch.
        Dim conChkArray As String = AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString.PadRight(4).Substring(0, 4)
        ' The row index comes from the control's active cell and is applied to whichever sheet the
        ' year selects. With the cursor on row index 5, that sheet's row index 5 is checked and
        ' deleted.
        Dim temp As Integer = SpreadsheetControl1.ActiveCell.RowIndex
        Dim tempCountUpdater As String = temp + 1
        ' Years 2018 and later use the deductee sheet with the mark in column index 92. Years 2013
        ' to 2017 use another sheet with column 59. Anything lower, including 0 from unreadable
        ' text, uses a third sheet with column 27.
        If Val(conChkArray) >= 2018 Then
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets("Deductee List")

            ' Only a row whose mark cell displays exactly TRUE is deleted. Any other display text
            ' shows the prompt and leaves the sheet untouched.
            If AppStartup.ArchiveSheet.Cells(temp, 92).DisplayText = "TRUE" Then
                ' Batches the unprotect, delete and protect steps into one update, and EndUpdate
                ' in Finally ends the batch even if deletion throws.
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    If AppStartup.ArchiveSheet.IsProtected = True Then
                        Dim vbok As Boolean
                        vbok = AppStartup.ArchiveSheet.Unprotect("vb")

                        AppStartup.ArchiveSheet.Rows(temp).Delete()
                        ' The sheet is protected again in both branches, so a sheet that started
                        ' unprotected ends up protected, with only the objects and scenarios
                        ' permissions granted.
                        AppStartup.ArchiveSheet.Protect("vb", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    Else

                        AppStartup.ArchiveSheet.Rows(temp).Delete()
                        AppStartup.ArchiveSheet.Protect("vb", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    End If


                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            Else
                Dim dr As System.Windows.Forms.DialogResult
                dr = System.Windows.Forms.MessageBox.Show("Please first mark deductee Entry and then Delete the Entry.")
            End If
        ElseIf Val(conChkArray) >= 2013 Then
            ' Same steps as the branch above, with the sheet name taken from StringDecoder and the
            ' mark read from column index 59.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663))

            If AppStartup.ArchiveSheet.Cells(temp, 59).DisplayText = "TRUE" Then
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    If AppStartup.ArchiveSheet.IsProtected = True Then
                        AppStartup.ArchiveSheet.Unprotect("vb")
                        AppStartup.ArchiveSheet.Rows(temp).Delete()
                        AppStartup.ArchiveSheet.Protect("vb", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    Else

                        AppStartup.ArchiveSheet.Rows(temp).Delete()
                        AppStartup.ArchiveSheet.Protect("vb", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    End If


                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            Else
                System.Windows.Forms.MessageBox.Show("Please first mark deductee Entry and then Delete the Entry.")
            End If

        Else
            ' Fallback for years below 2013 or no readable year: a third sheet named through
            ' StringDecoder, with the mark in column index 27.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700))

            If AppStartup.ArchiveSheet.Cells(temp, 27).DisplayText = "TRUE" Then
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    If AppStartup.ArchiveSheet.IsProtected = True Then
                        Dim vbok As Boolean
                        vbok = AppStartup.ArchiveSheet.Unprotect("vb")

                        AppStartup.ArchiveSheet.Rows(temp).Delete()
                        AppStartup.ArchiveSheet.Protect("vb", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    Else

                        AppStartup.ArchiveSheet.Rows(temp).Delete()
                        AppStartup.ArchiveSheet.Protect("vb", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                    End If


                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            Else
                Dim dr As System.Windows.Forms.DialogResult
                dr = System.Windows.Forms.MessageBox.Show("Please first mark deductee Entry and then Delete the Entry.")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Each click creates a new video form and replaces the shared reference. Any exception while
    ''' loading or showing it is swallowed, so a failure shows nothing.
    ''' </summary>
    Private Sub OpenVideoForm(ByVal sender As Object, ByVal e As EventArgs) Handles HindiDemoMenuItem.Click
        Try
            AppStartup.VideoForm = New FrmVideo
            AppStartup.VideoForm.SetOption("VideoTutorial.mp4")
            AppStartup.VideoForm.Show()


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same steps as the previous handler, with a different video file.
    ''' </summary>
    Private Sub OpenTutorialVideoForm(ByVal sender As Object, ByVal e As EventArgs) Handles EnglishDemoMenuItem.Click
        Try
            AppStartup.VideoForm = New FrmVideo
            AppStartup.VideoForm.SetOption("englishdemoofweb-e-kool_for_12BBrevised.mp4")
            AppStartup.VideoForm.Show()


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' On the salary sheets these menu items load the deductee list. On the deductee sheets they
    ''' delete the marked row of the sheet chosen by year.
    ''' </summary>
    Private Sub RouteSheetDelete(ByVal sender As Object, ByVal e As EventArgs) Handles PANModifyDeducteeMenuItem.Click, PanModifyDeducteeMenuItem1.Click

        ' Only these two sheets load the deductee list. The branch below accepts the deductee
        ' sheet and both StringDecoder sheet names, which are the three sheets DeleteRowOnSheet
        ' can target.
        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Salary List" Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Form 3BA" Then
            LoadDeducteeList(sender, e)
            _handledInsertFlag = True
        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Deductee List" Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Or AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
            ' DeleteRowOnSheet refreshes SourceWorkbook itself, so the flag is set after the
            ' workbook reference is current.
            DeleteRowOnSheet(sender, e)
            _handledInsertFlag = True
        End If

    End Sub
#End Region
End Class
