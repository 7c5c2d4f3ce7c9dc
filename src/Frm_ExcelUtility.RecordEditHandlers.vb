' Handles three form events that edit the workbook in SpreadsheetControl1 through worksheet
' references kept on AppStartup. One button reads a four-digit year from AppStartup.DataSheet and
' picks an archive sheet by it. It then checks a marker cell on the active row and, on a match,
' pastes formulas into a row range, unlocks and colours it, and re-protects the sheet. Another
' button overwrites every summary-sheet cell whose whole value equals the txtPAN text. A timer
' advances _currentPageIndex on each tick, passing each value to SendStepKeys until it reaches 14.
' Sheet names, range pieces, markers and messages all come from StringDecoder.ReadString keys.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Chooses one of three year bands, each with its own sheet key, range-end key, source-range
    ''' key and marker column (92, 59 or 27); apart from those values the three branches run the
    ''' same steps.
    ''' </summary>
    Private Sub FillNextRowFromTemplate(sender As Object, e As EventArgs) Handles ModifyAddedrecord.Click
        ' The return year is the first four characters of that cell's displayed text. Shorter
        ' text ends the command without changes. Val returns 0 for non-numeric text, which sends
        ' the row to the last branch.
        If Len(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString) < 4 Then Exit Sub
        ' Only the prefix is kept, so "2019-20" yields "2019"; the same cell is read twice, once
        ' for the length check and once here.
        Dim ITRYear As String = AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
        ' Reassigns the shared AppStartup.SourceWorkbook to the control's current document before
        ' any sheet is looked up in it.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        ' Val("2019") is 2019 and takes this branch, "2015" falls to the 2013 to 2017 branch, and
        ' "2012" or text such as "ab12" (Val gives 0) takes the last branch.
        If Val(ITRYear) >= 2018 Then
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630))
            ' The row index comes from the control's active cell but is applied to ArchiveSheet,
            ' so the marker is checked on that sheet at the same row index.
            Dim ActiveRow = SpreadsheetControl1.ActiveCell.RowIndex
            ' RowIndex is zero-based while A1-style references are one-based, so RowIndex 9
            ' becomes the string "10"; the integer sum is converted to String on assignment.
            Dim DestRowIndex As String = ActiveRow + 1
            ' The address is built as prefix, row number, range-end piece and row number again, so
            ' it covers part of a single row.
            Dim DestRange As String = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(48843) & DestRowIndex
            Dim SourceRange As String = StringDecoder.ReadString(48955)
            Dim SourceRangeUsingActiveRow = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(48843) & DestRowIndex

            ' The row is edited only when its marker cell in column index 92 shows the string from
            ' key 28087; any other text only shows a message.
            If AppStartup.ArchiveSheet.Cells(ActiveRow, 92).DisplayText = StringDecoder.ReadString(28087) Then
                DestRange = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(48843) & DestRowIndex
                SourceRange = StringDecoder.ReadString(48955)
                ' BeginUpdate batches the edits below until the EndUpdate after the protection
                ' block, so the control redraws once.
                AppStartup.SourceWorkbook.BeginUpdate()
                ' Unprotect is called only when the sheet is already protected; either way, the
                ' sheet ends protected because both branches call Protect last.
                If AppStartup.ArchiveSheet.IsProtected Then
                    AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                    AppStartup.ArchiveSheet.Range(DestRange).CopyFrom(AppStartup.ArchiveSheet.Range(SourceRangeUsingActiveRow), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    ' Writes back the same marker string that the condition compared against.
                    AppStartup.ArchiveSheet.Cells(ActiveRow, 92).SetValue(StringDecoder.ReadString(28087))
                    ' Unlocking both the destination row and the source range lets users edit
                    ' these cells after the sheet is protected again.
                    AppStartup.ArchiveSheet.Range(DestRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(SourceRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(DestRange).FillColor = Color.LightGreen
                    ' Protection is restored with the same password key used for Unprotect and
                    ' with default permissions, so later runs can unprotect it again.
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    AppStartup.ArchiveSheet.Range(DestRange).CopyFrom(AppStartup.ArchiveSheet.Range(SourceRangeUsingActiveRow), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(ActiveRow, 92).SetValue(StringDecoder.ReadString(28087))
                    AppStartup.ArchiveSheet.Range(DestRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(SourceRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(DestRange).FillColor = Color.LightGreen
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                AppStartup.SourceWorkbook.EndUpdate()
            Else
                ' The message shows when the marker cell does not match, and nothing is changed.
                MessageBox.Show(StringDecoder.ReadString(48966))
            End If

        ElseIf Val(ITRYear) < 2018 And Val(ITRYear) >= 2013 Then
            ' The 2013 to 2017 band uses its own sheet key and range-end key 37012, with the
            ' marker checked in column index 59.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663))
            Dim ActiveRow = SpreadsheetControl1.ActiveCell.RowIndex
            Dim DestRowIndex As String = ActiveRow + 1
            Dim DestRange As String = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(37012) & DestRowIndex
            Dim SourceRange As String = StringDecoder.ReadString(48944)
            Dim SourceRangeUsingActiveRow = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(37012) & DestRowIndex

            ' The marker string is the same as in the other bands; only the column differs.
            If AppStartup.ArchiveSheet.Cells(ActiveRow, 59).DisplayText = StringDecoder.ReadString(28087) Then
                DestRange = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(37012) & DestRowIndex
                SourceRange = StringDecoder.ReadString(48944)
                AppStartup.SourceWorkbook.BeginUpdate()
                If AppStartup.ArchiveSheet.IsProtected Then
                    AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                    AppStartup.ArchiveSheet.Range(DestRange).CopyFrom(AppStartup.ArchiveSheet.Range(SourceRangeUsingActiveRow), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(ActiveRow, 59).SetValue(StringDecoder.ReadString(28087))
                    AppStartup.ArchiveSheet.Range(DestRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(SourceRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(DestRange).FillColor = Color.LightGreen
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    AppStartup.ArchiveSheet.Range(DestRange).CopyFrom(AppStartup.ArchiveSheet.Range(SourceRangeUsingActiveRow), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(ActiveRow, 59).SetValue(StringDecoder.ReadString(28087))
                    AppStartup.ArchiveSheet.Range(DestRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(SourceRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(DestRange).FillColor = Color.LightGreen
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                AppStartup.SourceWorkbook.EndUpdate()
            Else
                Dim Result = MessageBox.Show(StringDecoder.ReadString(48966))
            End If

        Else

            ' Years before 2013, blank or non-numeric prefixes land here, with the marker in
            ' column index 27 and range-end key 48827.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700))
            Dim ActiveRow = SpreadsheetControl1.ActiveCell.RowIndex
            Dim DestRowIndex As String = ActiveRow + 1
            Dim DestRange As String = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(48827) & DestRowIndex
            Dim SourceRange As String = StringDecoder.ReadString(48832)
            Dim SourceRangeUsingActiveRow = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(48827) & DestRowIndex
            If AppStartup.ArchiveSheet.Cells(ActiveRow, 27).DisplayText = StringDecoder.ReadString(28087) Then
                DestRange = StringDecoder.ReadString(34644) & DestRowIndex & StringDecoder.ReadString(48827) & DestRowIndex
                SourceRange = StringDecoder.ReadString(48832)
                AppStartup.SourceWorkbook.BeginUpdate()
                If AppStartup.ArchiveSheet.IsProtected Then
                    AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                    AppStartup.ArchiveSheet.Range(DestRange).CopyFrom(AppStartup.ArchiveSheet.Range(SourceRangeUsingActiveRow), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(ActiveRow, 27).SetValue(StringDecoder.ReadString(28087))
                    AppStartup.ArchiveSheet.Range(DestRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(SourceRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(DestRange).FillColor = Color.LightGreen
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    AppStartup.ArchiveSheet.Range(DestRange).CopyFrom(AppStartup.ArchiveSheet.Range(SourceRangeUsingActiveRow), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(ActiveRow, 27).SetValue(StringDecoder.ReadString(28087))
                    AppStartup.ArchiveSheet.Range(DestRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(SourceRange).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(DestRange).FillColor = Color.LightGreen
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                AppStartup.SourceWorkbook.EndUpdate()
            Else
                MessageBox.Show(StringDecoder.ReadString(48966))
            End If
        End If

    End Sub


    ''' <summary>
    ''' Overwrites values in the summary sheet: every cell whose whole value equals txtPAN.Text
    ''' receives TextBox1.Text.
    ''' </summary>
    Private Sub ReplaceMatchingCells(sender As Object, e As EventArgs) Handles Button1.Click
        AppStartup.SummarySheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29541))
        Dim PANNumber As String = txtPAN.Text
        Dim Options As DevExpress.Spreadsheet.SearchOptions = New DevExpress.Spreadsheet.SearchOptions()
        ' Searching by columns walks down each column before moving right, which sets the order in
        ' which matches are replaced.
        Options.SearchBy = DevExpress.Spreadsheet.SearchBy.Columns
        Options.SearchIn = DevExpress.Spreadsheet.SearchIn.Values
        ' Only exact whole-cell matches are replaced, so a cell holding the PAN inside longer text
        ' stays unchanged; the search looks at cell values, not formulas.
        Options.MatchEntireCellContents = True
        Dim SearchResult As IEnumerable(Of DevExpress.Spreadsheet.Cell) = AppStartup.SummarySheet.Search(PANNumber, Options)
        For Each Cell As DevExpress.Spreadsheet.Cell In SearchResult
            ' Every match gets the same replacement text, so duplicates of the PAN across the
            ' sheet are all changed in one click.
            Cell.SetValue(TextBox1.Text)
        Next Cell
    End Sub

    ''' <summary>
    ''' Sends one step per tick, and the counter is kept between ticks.
    ''' </summary>
    Private Sub OnTimerTick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' The interval is reset to 500 ms on every tick, so only the first tick uses whatever
        ' interval the timer started with.
        Timer2.Interval = 500
        ' The counter is raised before SendStepKeys runs, so starting from 0 the values passed are
        ' 1 through 14.
        _currentPageIndex = _currentPageIndex + 1
        SendStepKeys(_currentPageIndex)
        ' At 14 the timer stops and the counter returns to 0, so the next time the timer is
        ' enabled the sequence starts again at 1.
        If _currentPageIndex = 14 Then
            Timer2.Enabled = False
            _currentPageIndex = 0
        End If
    End Sub

End Class
