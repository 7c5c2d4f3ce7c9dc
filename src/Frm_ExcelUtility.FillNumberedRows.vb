' Adds a number of editable entry rows, chosen by the user, to a summary worksheet in the form's
' spreadsheet control when the menu item is clicked. The handler uses the shared
' AppStartup.DownloadUrl value to pick the worksheet and a row layout, then finds the first row
' whose fifth column is blank and starts filling there. For each new row it writes the text "54"
' into a column that depends on the layout, and unlocks and shades one or two cell ranges in that
' row. Afterwards it protects the sheet again with a password. AppStartup.SourceWorkbook and
' AppStartup.SummarySheet are set here and stay pointing at the document and sheet used.
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Sub FillNumberedRows(sender As Object, e As EventArgs) Handles AddDeducteeMenu.Click
        ' The workbook and sheet are stored on AppStartup rather than in locals, so other code
        ' that reads those shared fields sees the document this handler last worked on.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        ' One DownloadUrl value selects a different worksheet name. Every other value uses the
        ' default sheet, including values that match none of the layout branches further down.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
        Else
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        End If
        Dim Rng As Range
        ' GetDataRange gives the used block of the sheet. Its BottomRowIndex bounds the scan below
        ' and also locates the row whose column A supplies the next ID.
        Rng = AppStartup.SummarySheet.GetDataRange()
        Dim Newcount As Integer = 0
        ' Counts rows from the top (zero-based index 0) whose column E, index 4, has non-blank
        ' trimmed display text, and stops at the first blank one. Example: if rows 0 to 9 are
        ' filled and row 10 is blank, Newcount ends at 10, which is both the count and the
        ' zero-based index of the first free row. If no blank is found, Newcount ends at
        ' BottomRowIndex + 1. The shared LicenseValidator.RetryCount field is the loop counter, so
        ' its value changes here.
        For LicenseValidator.RetryCount = 0 To Rng.BottomRowIndex
            If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.ToString) = "" Then
                Exit For
            Else

            End If
            Newcount = Newcount + 1
        Next
        ' Currcount holds the same number in A1 terms. With Newcount 10, "A10" is zero-based row
        ' 9, the last filled row, and the view is moved there after filling.
        Dim Currcount As Integer = Newcount
        Dim RowMove As String = "A" & Currcount
        ' New IDs continue from the numeric value shown in column A on the bottom row of the data
        ' range, not on the first blank row. Example: "25" there gives 26, 27 and so on. Val
        ' yields 0 for non-numeric text, so IDs then start at 1. Only the first layout branch
        ' writes these IDs.
        Dim newRowIDCount As Double = Val(AppStartup.SummarySheet.Cells(Rng.BottomRowIndex, 0).DisplayText) + 1
        Dim MsgInput As String = ""
        Dim Row As Integer = 0
        Dim NewRow As Integer = 0
        Dim WorkbookUpdating As Boolean = False
        Try
            ' InputBox returns an empty string when cancelled. Both that and the untouched
            ' placeholder are rejected below before anything is changed.
            MsgInput = InputBox("Enter Number Of Rows To Be Added", "Add Rows", "ENTER NUMBER")
            If MsgInput <> "" And Not MsgInput.ToUpper = "ENTER NUMBER" Then
                If IsNumeric(MsgInput) Then
                    ' Val returns a Double that is converted to Integer on assignment. A value too
                    ' large for Integer throws, and the outer Catch reports it as a message.
                    Row = Val(MsgInput)
                Else
                    MessageBox.Show("Please Enter A Valid Input!")
                    Exit Sub
                End If

            Else
                MessageBox.Show("Please Enter A Valid Input!")
                Exit Sub
            End If
            ' The loop runs from Newcount to NewRow inclusive, so one is subtracted to make it run
            ' exactly Row times. Entering 3 with Newcount 10 gives NewRow 12 and fills rows 10, 11
            ' and 12. An entry of 0 leaves Row at 0 and still fills one row. A negative entry
            ' makes NewRow smaller than Newcount, so no row is filled.
            If Row > 0 Then Row -= 1
            NewRow = Newcount + Row
            ' BeginUpdate on the control is paired with EndUpdate in the Finally block, so the
            ' control resumes drawing even if filling fails.
            SpreadsheetControl1.BeginUpdate()
            Try
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                ' Before the loop this value is only a starting placeholder; each pass rebuilds it
                ' after incrementing Currcount.
                Dim CoslIndex As String = "A" & Currcount & StringDecoder.ReadString(36335) & Currcount
                AppStartup.SourceWorkbook.BeginUpdate()
                ' WorkbookUpdating records that the workbook's BeginUpdate is open. The Finally
                ' block uses it to close the update only once, and the Catch uses it to decide
                ' whether to re-protect.
                WorkbookUpdating = True
                If AppStartup.SummarySheet.IsProtected Then
                    ' The sheet must be unprotected before its locking and fill can be changed.
                    ' The Boolean result is not checked, so a failed unprotect does not stop the
                    ' loop.
                    Dim [Protected] As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                    ' Newcount is the zero-based row written through Cells. Currcount, incremented
                    ' first, is the same row in the A1 numbering used in the address strings. With
                    ' Newcount 10, Currcount becomes 11, and A1 row 11 is index 10, so both point
                    ' at the same row on every pass.
                    For Newcount = Newcount To NewRow
                        Currcount = Currcount + 1
                        CoslIndex = "A" & Currcount & StringDecoder.ReadString(36335) & Currcount
                        AppStartup.SummarySheet.Cells(Newcount, 21).SetValue("54")
                        AppStartup.SummarySheet.Cells(Newcount, 0).SetValue(newRowIDCount)
                        ' Unlocked cells stay editable once the sheet is protected again, so among
                        ' the new rows only the shaded cells can be typed into.
                        AppStartup.SummarySheet.Range(CoslIndex).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex).FillColor = Color.LightGreen
                        newRowIDCount += 1
                    Next Newcount
                    ' The protected and unprotected paths both end by protecting the sheet with
                    ' the same password, so the sheet is protected after a successful run either
                    ' way.
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                Else
                    For Newcount = Newcount To NewRow
                        Currcount = Currcount + 1
                        CoslIndex = "A" & Currcount & StringDecoder.ReadString(36335) & Currcount
                        AppStartup.SummarySheet.Cells(Newcount, 21).SetValue("54")
                        AppStartup.SummarySheet.Cells(Newcount, 0).SetValue(newRowIDCount)
                        AppStartup.SummarySheet.Range(CoslIndex).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex).FillColor = Color.LightGreen
                        newRowIDCount += 1
                    Next Newcount
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                End If
                ' RowMove points at the last row that was filled before this run, which sits
                ' immediately above the new rows.
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(RowMove)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ' Cleared before EndUpdate so the Finally block does not call EndUpdate a second
                ' time.
                WorkbookUpdating = False
                AppStartup.SourceWorkbook.EndUpdate()
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                Dim CoslIndex1 As String = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                Dim CoslIndex2 As String = StringDecoder.ReadString(49213) & Currcount & StringDecoder.ReadString(49218) & Currcount

                AppStartup.SourceWorkbook.BeginUpdate()
                WorkbookUpdating = True
                If AppStartup.SummarySheet.IsProtected Then
                    Dim [Protected] As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                    For Newcount = Newcount To NewRow
                        Currcount = Currcount + 1
                        CoslIndex1 = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                        CoslIndex2 = StringDecoder.ReadString(49213) & Currcount & StringDecoder.ReadString(49218) & Currcount
                        AppStartup.SummarySheet.Cells(Newcount, 27).SetValue("54")
                        AppStartup.SummarySheet.Range(CoslIndex1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex1).FillColor = Color.LightGreen
                        AppStartup.SummarySheet.Range(CoslIndex2).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex2).FillColor = Color.LightGreen
                    Next Newcount
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                Else
                    For Newcount = Newcount To NewRow
                        Currcount = Currcount + 1
                        CoslIndex1 = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                        CoslIndex2 = StringDecoder.ReadString(49213) & Currcount & StringDecoder.ReadString(49218) & Currcount
                        AppStartup.SummarySheet.Cells(Newcount, 27).SetValue("54")
                        AppStartup.SummarySheet.Range(CoslIndex1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex1).FillColor = Color.LightGreen
                        AppStartup.SummarySheet.Range(CoslIndex2).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex2).FillColor = Color.LightGreen
                    Next Newcount
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                End If
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(RowMove)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                WorkbookUpdating = False
                AppStartup.SourceWorkbook.EndUpdate()
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                Dim CoslIndex1 As String = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                Dim CoslIndex2 As String = StringDecoder.ReadString(49225) & Currcount & StringDecoder.ReadString(49230) & Currcount

                AppStartup.SourceWorkbook.BeginUpdate()
                WorkbookUpdating = True
                If AppStartup.SummarySheet.IsProtected Then
                    Dim [Protected] As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                    For Newcount = Newcount To NewRow
                        Currcount = Currcount + 1
                        CoslIndex1 = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                        CoslIndex2 = StringDecoder.ReadString(49225) & Currcount & StringDecoder.ReadString(49230) & Currcount
                        AppStartup.SummarySheet.Cells(Newcount, 27).SetValue("54")
                        AppStartup.SummarySheet.Range(CoslIndex1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex2).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex1).FillColor = Color.LightGreen
                        AppStartup.SummarySheet.Range(CoslIndex2).FillColor = Color.LightGreen
                    Next Newcount
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                Else
                    For Newcount = Newcount To NewRow
                        Currcount = Currcount + 1
                        CoslIndex1 = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                        CoslIndex2 = StringDecoder.ReadString(49225) & Currcount & StringDecoder.ReadString(49230) & Currcount
                        AppStartup.SummarySheet.Cells(Newcount, 27).SetValue("54")
                        AppStartup.SummarySheet.Range(CoslIndex1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex2).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex1).FillColor = Color.LightGreen
                        AppStartup.SummarySheet.Range(CoslIndex2).FillColor = Color.LightGreen
                    Next Newcount
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                End If
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(RowMove)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                WorkbookUpdating = False
                AppStartup.SourceWorkbook.EndUpdate()
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                Dim CoslIndex1 As String = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                Dim CoslIndex2 As String = StringDecoder.ReadString(49213) & Currcount & StringDecoder.ReadString(49237) & Currcount

                AppStartup.SourceWorkbook.BeginUpdate()
                WorkbookUpdating = True
                If AppStartup.SummarySheet.IsProtected Then
                    Dim [Protected] As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                    For Newcount = Newcount To NewRow
                        Currcount = Currcount + 1
                        CoslIndex1 = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                        CoslIndex2 = StringDecoder.ReadString(49213) & Currcount & StringDecoder.ReadString(49237) & Currcount
                        AppStartup.SummarySheet.Cells(Newcount, 28).SetValue("54")
                        AppStartup.SummarySheet.Range(CoslIndex1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex2).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex1).FillColor = Color.LightGreen
                        AppStartup.SummarySheet.Range(CoslIndex2).FillColor = Color.LightGreen
                    Next Newcount
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                Else
                    For Newcount = Newcount To NewRow
                        Currcount = Currcount + 1
                        CoslIndex1 = "A" & Currcount & StringDecoder.ReadString(36612) & Currcount
                        CoslIndex2 = StringDecoder.ReadString(49213) & Currcount & StringDecoder.ReadString(49237) & Currcount
                        AppStartup.SummarySheet.Cells(Newcount, 28).SetValue("54")
                        AppStartup.SummarySheet.Range(CoslIndex1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex2).Protection.Locked = False
                        AppStartup.SummarySheet.Range(CoslIndex1).FillColor = Color.LightGreen
                        AppStartup.SummarySheet.Range(CoslIndex2).FillColor = Color.LightGreen
                    Next Newcount
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                End If
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(RowMove)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                WorkbookUpdating = False
                AppStartup.SourceWorkbook.EndUpdate()
            End If
            Finally
                ' If an exception left the workbook update open, it is closed here, before the
                ' outer Catch runs.
                If WorkbookUpdating Then AppStartup.SourceWorkbook.EndUpdate()
            SpreadsheetControl1.EndUpdate()
            End Try
        Catch ex As Exception
            ' Runs after the inner Finally, so the workbook update is already closed by then. If
            ' WorkbookUpdating is still True, the failure happened between BeginUpdate and the end
            ' of a branch, and the sheet is protected again if it was left unprotected.
            If WorkbookUpdating AndAlso Not AppStartup.SummarySheet.IsProtected Then
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
            End If
            ' Any failure, including a conversion overflow from the input, ends with its message
            ' shown. Rows already written before the failure are kept.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

End Class
