' Handles key presses in the spreadsheet control by first choosing a mode from
' AppStartup.DownloadUrl and then a branch from the name of the active worksheet in
' AppStartup.SourceWorkbook. Each sheet branch turns the active cell's row into a 1-based row
' number x and raises it to a minimum of 3 or 4. A Tab character can move the selection to a fixed
' column on that row and scroll it into view. Other keys are either blocked, by replacing the
' character with the null character, or they trigger a step that locks one cell and protects the
' worksheet again; which one happens depends on whether a status column in ReportSheet or
' SummarySheet is empty. Every protection change sits between BeginUpdate and EndUpdate on the
' source workbook, and all shared state is read from AppStartup.
Imports DevExpress.Spreadsheet.Commands
Imports ExcelTestVB.XtraMsgBoxChk
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Functions.ExcelFunctionNames
Imports DevExpress
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every KeyPress of SpreadsheetControl1; if no mode or sheet name matches, the key
    ''' passes through unchanged.
    ''' </summary>
    Private Sub SpreadsheetKeyPress(sender As Object, e As KeyPressEventArgs) Handles SpreadsheetControl1.KeyPress

        ' Mode sal handles five worksheets by name; only its TDS-Tax and Residential branches
        ' change sheet protection, while the other three just redirect Tab or block the letter n.
        If AppStartup.DownloadUrl = "sal" Then

            ' The sheet name is read from SourceWorkbook's active worksheet, but selection and
            ' scrolling use SpreadsheetControl1.ActiveWorksheet, and the cell checks read
            ' ReportSheet or SummarySheet.
            If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Data" Then

                ' RowIndex is zero-based, so adding one gives the 1-based row number used in A1
                ' references; an active cell on row 5 has RowIndex 4, which makes x equal 5.
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                ' This keeps Tab out of the first two rows; with the cursor on row 1, x is raised
                ' to 3 and Tab selects B3.
                If x < 3 Then
                    x = 3
                End If
                ' Character code 9 is Tab; instead of the control's own move, the selection jumps
                ' to column B of row x and the view scrolls to show it.
                If e.KeyChar = Convert.ToChar(9) Then
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("B" & x)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf e.KeyChar = "n"c Then
                    ' Only a lowercase n is blocked, by swapping it for the null character;
                    ' uppercase N and all other keys pass through as typed.
                    e.KeyChar = Convert.ToChar(0)
                End If

            ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "TDS-Tax" Then
                ' BottomRowIndex is zero-based but is joined below as a 1-based A1 row number, so
                ' when the data ends on row 20 (index 19) the cell that gets locked is D19.
                Dim Fr As Integer = AppStartup.ReportSheet.GetDataRange.BottomRowIndex
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                ' This sheet's minimum is 4 rather than 3, so Tab never lands above row 4.
                If x < 4 Then
                    x = 4
                End If


                If e.KeyChar = Convert.ToChar(9) Then

                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A" & x)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf AppStartup.ReportSheet.Cells(x, 29).DisplayText = "" Then
                    ' Cells takes zero-based indexes, so Cells(x, 29) is column AD of the row
                    ' below the active cell; when that cell shows nothing, the typed character is
                    ' blocked.
                    e.KeyChar = Convert.ToChar(0)
                Else
                    ' BeginUpdate batches the protection changes until EndUpdate, so the two calls
                    ' must stay paired on every path through this block.
                    AppStartup.SourceWorkbook.BeginUpdate()


                    ' Both paths end with the sheet protected; when it is already protected it is
                    ' first unprotected with the same password so the Locked flag can be changed,
                    ' and Locked only takes effect once Protect runs again.
                    If AppStartup.ReportSheet.IsProtected Then
                        AppStartup.ReportSheet.Unprotect("SHEET_PASSWORD")
                        AppStartup.ReportSheet.Range("D" & Fr).Protection.Locked = True
                        AppStartup.ReportSheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.ReportSheet.Range("D" & Fr).Protection.Locked = True
                        AppStartup.ReportSheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    End If

                    AppStartup.SourceWorkbook.EndUpdate()
                End If
            ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Residential" Then
                ' Fr follows the same zero-based-index-as-A1-row rule as in TDS-Tax, here for
                ' column P of SummarySheet.
                Dim Fr As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If x < 3 Then
                    x = 3
                End If


                ' Columns V and W (indexes 21 and 22) of the row below the active cell are
                ' compared to P through ToUpper; if either holds p or P, every key passes through,
                ' Tab included.
                If Not (AppStartup.SummarySheet.Cells(x, 22).DisplayText.ToUpper = "P" Or AppStartup.SummarySheet.Cells(x, 21).DisplayText.ToUpper = "P") Then
                    If e.KeyChar = Convert.ToChar(9) Then
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("B" & x)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                    Else
                        If Not (AppStartup.SummarySheet.Cells(x, 22).DisplayText.ToUpper = "P" Or AppStartup.SummarySheet.Cells(x, 21).DisplayText.ToUpper = "P") Then
                            ' An empty column W in that row blocks the key; otherwise the key is
                            ' kept as typed, column P at row Fr is locked, and protection is
                            ' applied again.
                            If (AppStartup.SummarySheet(x, 22).DisplayText = "") Then
                                e.KeyChar = Convert.ToChar(0)
                            Else
                                AppStartup.SourceWorkbook.BeginUpdate()
                                If AppStartup.SummarySheet.IsProtected Then
                                    AppStartup.SummarySheet.Unprotect("SHEET_PASSWORD")
                                    AppStartup.SummarySheet.Range("P" & Fr).Protection.Locked = True
                                    AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                                Else
                                    AppStartup.SummarySheet.Range("P" & Fr).Protection.Locked = True
                                    AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                                End If
                                AppStartup.SourceWorkbook.EndUpdate()
                            End If

                        End If
                    End If
                End If
            ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Then
                ' The last two sal sheets follow the Data pattern: minimum row 3, Tab to a fixed
                ' column, lowercase n blocked, and no change to protection.
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If x < 3 Then
                    x = 3
                End If


                If e.KeyChar = Convert.ToChar(9) Then
                    ' The decoded column letter is joined to the 1-based row x in the same way as
                    ' the literal letters in the other branches.
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range(StringDecoder.ReadString(234) & x)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf e.KeyChar = "n"c Then
                    e.KeyChar = Convert.ToChar(0)
                End If
            ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If x < 3 Then
                    x = 3
                End If


                If e.KeyChar = Convert.ToChar(9) Then
                    ' Here Tab goes to column A of row x instead of column B.
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A" & x)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf e.KeyChar = "n"c Then
                    e.KeyChar = Convert.ToChar(0)
                End If
            End If
        ElseIf AppStartup.DownloadUrl = "pur" Then

            ' The pur TDS-Tax branch works like the sal one, except that the locked column comes
            ' from StringDecoder.ReadString(92569) instead of the literal D.
            If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "TDS-Tax" Then
                Dim Fr As Integer = AppStartup.ReportSheet.GetDataRange.BottomRowIndex
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If x < 4 Then
                    x = 4
                End If
                If e.KeyChar = Convert.ToChar(9) Then


                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A" & x)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf AppStartup.ReportSheet.Cells(x, 29).DisplayText = "" Then
                    e.KeyChar = Convert.ToChar(0)
                Else
                    AppStartup.SourceWorkbook.BeginUpdate()
                    If AppStartup.ReportSheet.IsProtected Then
                        AppStartup.ReportSheet.Unprotect("SHEET_PASSWORD")
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(92569) & Fr).Protection.Locked = True
                        AppStartup.ReportSheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(92569) & Fr).Protection.Locked = True
                        AppStartup.ReportSheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    End If
                    AppStartup.SourceWorkbook.EndUpdate()
                End If
            ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Residential" Then
                ' In the pur Residential branch nothing happens unless column AB (index 27) of the
                ' row below the active cell is empty; when that cell holds a value, every key
                ' passes through.
                Dim Fr As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If x < 3 Then
                    x = 3
                End If
                If AppStartup.SummarySheet.Cells(x, 27).DisplayText = "" Then
                    If e.KeyChar = Convert.ToChar(9) Then
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A" & x)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                    ElseIf AppStartup.SummarySheet.Cells(x, 27).DisplayText = "" And AppStartup.SummarySheet.Cells(x - 1, 27).DisplayText = "" Then
                        ' Because indexes are zero-based, Cells(x - 1, 27) is the active cell's
                        ' own row; the key is blocked when AB is empty in both rows, and otherwise
                        ' column A at row Fr is locked and protection is applied again.
                        e.KeyChar = Convert.ToChar(0)
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect("SHEET_PASSWORD")
                            ' Unlike the TDS-Tax branches, the cell locked here is in column A of
                            ' SummarySheet at row Fr.
                            AppStartup.SummarySheet.Range("A" & Fr).Protection.Locked = True
                            AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range("A" & Fr).Protection.Locked = True
                            AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            End If
        ElseIf AppStartup.DownloadUrl = "sav" Then
            ' Mode sav repeats the pur logic for both sheets, including the decoded column for the
            ' TDS-Tax lock, so a change to one of these modes usually needs the same change in the
            ' other.
            If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "TDS-Tax" Then
                Dim Fr As Integer = AppStartup.ReportSheet.GetDataRange.BottomRowIndex
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1

                If x < 4 Then
                    x = 4
                End If
                If e.KeyChar = Convert.ToChar(9) Then

                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A" & x)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf AppStartup.ReportSheet.Cells(x, 29).DisplayText = "" Then
                    e.KeyChar = Convert.ToChar(0)
                Else
                    AppStartup.SourceWorkbook.BeginUpdate()

                    If AppStartup.ReportSheet.IsProtected Then
                        AppStartup.ReportSheet.Unprotect("SHEET_PASSWORD")
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(92569) & Fr).Protection.Locked = True
                        AppStartup.ReportSheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(92569) & Fr).Protection.Locked = True
                        AppStartup.ReportSheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    End If

                    AppStartup.SourceWorkbook.EndUpdate()
                End If
            ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "Residential" Then
                Dim Fr As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If x < 3 Then
                    x = 3
                End If
                If AppStartup.SummarySheet.Cells(x, 27).DisplayText = "" Then
                    If e.KeyChar = Convert.ToChar(9) Then
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A" & x)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                    ElseIf AppStartup.SummarySheet.Cells(x, 27).DisplayText = "" And AppStartup.SummarySheet.Cells(x - 1, 27).DisplayText = "" Then
                        e.KeyChar = Convert.ToChar(0)
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect("SHEET_PASSWORD")
                            AppStartup.SummarySheet.Range("A" & Fr).Protection.Locked = True
                            AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range("A" & Fr).Protection.Locked = True
                            AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            End If
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            ' The fourth mode is chosen by a decoded string; its TDS-Tax branch sends Tab to a
            ' decoded column and checks column AE (index 30) instead of AD.
            If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = "TDS-Tax" Then
                Dim Fr As Integer = AppStartup.ReportSheet.GetDataRange.BottomRowIndex
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1

                If x < 4 Then
                    x = 4
                End If
                If e.KeyChar = Convert.ToChar(9) Then

                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range(StringDecoder.ReadString(92589) & x)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf AppStartup.ReportSheet.Cells(x, 30).DisplayText = "" Then
                    ' With the cursor on row 2, x is raised to 4 and the check reads AE at
                    ' zero-based row 4, which is sheet row 5.
                    e.KeyChar = Convert.ToChar(0)
                Else
                    AppStartup.SourceWorkbook.BeginUpdate()

                    If AppStartup.ReportSheet.IsProtected Then
                        AppStartup.ReportSheet.Unprotect("SHEET_PASSWORD")
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(92569) & Fr).Protection.Locked = True
                        AppStartup.ReportSheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(92569) & Fr).Protection.Locked = True
                        AppStartup.ReportSheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    End If

                    AppStartup.SourceWorkbook.EndUpdate()
                End If
            ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
                ' This is the only branch that can leave SummarySheet unprotected, and it tests
                ' cell contents before it looks at the key, so Tab is redirected only when the
                ' first two tests fail.
                Dim Fr As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
                Dim x As Integer = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If x < 3 Then
                    x = 3
                End If
                ' Cells(x - 1, 28) is column AC of the active row; if it equals the decoded marker
                ' or P, ignoring case, protection is removed and not applied again, and the key
                ' passes through as typed.
                If AppStartup.SummarySheet.Cells(x - 1, 28).DisplayText.ToUpper = StringDecoder.ReadString(28448).ToUpper Or AppStartup.SummarySheet.Cells(x - 1, 28).DisplayText.ToUpper = "P" Then
                    AppStartup.SourceWorkbook.BeginUpdate()
                    If AppStartup.SummarySheet.IsProtected Then
                        AppStartup.SummarySheet.Unprotect("SHEET_PASSWORD")
                    End If
                    AppStartup.SourceWorkbook.EndUpdate()
                ElseIf AppStartup.SummarySheet.Cells(x, 28).DisplayText <> "" Then
                    ' When AC of the row below already holds a value, the key is blocked and
                    ' protection is restored if an earlier key press removed it.
                    e.KeyChar = Convert.ToChar(0)
                    If AppStartup.SummarySheet.IsProtected = False Then
                        AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                    End If
                Else
                    ' This is reached only when the active row's AC holds no marker and the next
                    ' row's AC is empty; Tab then jumps to a decoded column on row x.
                    If e.KeyChar = Convert.ToChar(9) Then
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range(StringDecoder.ReadString(49225) & x)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                    ElseIf AppStartup.SummarySheet.Cells(x, 28).DisplayText = "" Then
                        ' Any other key is blocked and the sheet is protected again, inside the
                        ' same BeginUpdate/EndUpdate pairing as the other protection changes.
                        e.KeyChar = Convert.ToChar(0)
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.SummarySheet.IsProtected = False Then
                            AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    Else
                        AppStartup.SourceWorkbook.BeginUpdate()

                        If AppStartup.SummarySheet.IsProtected Then
                            AppStartup.SummarySheet.Unprotect("SHEET_PASSWORD")
                            AppStartup.SummarySheet.Range("A" & Fr).Protection.Locked = True
                            AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.SummarySheet.Range("A" & Fr).Protection.Locked = True
                            AppStartup.SummarySheet.Protect("SHEET_PASSWORD", WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    End If
                End If
            End If
        End If
    End Sub


End Class
