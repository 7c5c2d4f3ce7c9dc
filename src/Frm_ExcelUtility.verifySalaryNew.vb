Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks every employee row on the "Details" sheet, starting at row index 2. Only rows whose
    ''' column 59 reads exactly "Verify Salary Calculate" are checked. For those rows, columns 0 to
    ''' 58 are checked and some totals are recalculated. A faulty cell is filled red and listed
    ''' through AddErrorListItem. A cell that passes loses its yellow fill.
    ''' </summary>
    Public Sub verifySalaryNew()
        ' row and col are Double, yet they only ever hold the whole numbers that the For loops
        ' give them. Each use as a Cells index, as a Select Case selector or in row + 1 relies on
        ' Visual Basic converting the Double implicitly.
        Dim row As Double
        ' col runs from 0 to 60 on every visited row. Through the copy made inside the loop, it is
        ' both the Cells column index and the value that picks the Case.
        Dim col As Double
        ' cellsValues, salaryCell and ValueChk carry a value from one column to later columns of
        ' the same row, so the checks depend on visiting the columns in ascending order. They are
        ' declared outside the row loop and change only when a column that sets them is reached.
        Dim cellsValues As String = ""
        Dim salaryCell As String = ""
        ' MonthFormulaValue holds the upper-cased text of the month column being checked. It is
        ' declared outside the loops, but every column that reads it assigns it first, so no value
        ' read from it comes from an earlier column or an earlier row.
        Dim MonthFormulaValue As String = ""
        ' ValueChk starts at 0 and is replaced only at columns 32 and 42. Both are visited on
        ' every checked row before any column that reads the count, so no row uses a count left
        ' over from the row above.
        Dim ValueChk As Integer = 0
        ' gross and Salary are scratch values reset before each use in columns 12, 24, 25 and 27.
        Dim gross As Double = 0
        ' Salary is read back from another cell: column 8 for column 12, column 23 for column 24
        ' and column 24 for column 25. The values gross and Salary hold after one column are not
        ' read by any later column.
        Dim Salary As Double = 0
        ' _addedRowCount is cleared here so the progress text counts only the rows of this run. It
        ' rises once per visited row at the bottom of the row loop.
        _addedRowCount = 0
        ' dataCells comes from AppStartup.DataSheet and is read only once, for the version cell
        ' below. Every other read and write in this method goes through AppStartup.ArchiveSheet.
        Dim dataCells As CellCollection = AppStartup.DataSheet.Cells
        ' VersionText is the first four characters of that cell. The checks compare it with 2013
        ' and 2015 through CDbl; shorter text is taken as it is. Empty or non-numeric text makes
        ' CDbl throw inside the loop, which is caught below and ends the run.
        AppStartup.VersionText = Strings.Left(dataCells(30, 1).DisplayText.ToString, 4)
        ' EachSheetName is refilled from column 59 at the start of each row, so the mode text of
        ' one row never decides how the next row is checked.
        Dim EachSheetName As String
        ' workbook is the document of the spreadsheet control on this form. The BeginUpdate and
        ' EndUpdate calls below act on this document, and the Details sheet is taken from it.
        Dim workbook As IWorkbook = SpreadsheetControl1.Document
        ' This lookup, the version read above and the endRow calculation below all run before the
        ' Try. An exception from any of them is not caught by the handler at the end: it reaches
        ' the caller with no message box and no wait message to close.
        AppStartup.ArchiveSheet = workbook.Worksheets.Item("Details")
        ' Example: if the data range ends at row index 101, endRow is 100. The loop then covers
        ' row indexes 2 to 102, one beyond the range, and a blank row ends it through the test
        ' below.
        Dim endRow As Integer = AppStartup.ArchiveSheet.GetDataRange.BottomRowIndex - 1
        ' From here to the end of the row loop, any exception goes to the Catch. Nothing is rolled
        ' back, so cells already marked red, cleared to white or rewritten with totals before the
        ' failure keep those changes.
        Try
            ' WriteLog is called with three empty arguments here. It is called again, with
            ' "Details" as its third argument, only after a finished run. The error path makes no
            ' second call.
            AppStartup.WriteLog("", "", "")
            ' The wait message opens with empty text. Each visited row then replaces it with the
            ' progress text built below, and CloseWaitMessage ends it on both the normal path and
            ' the error path.
            AppStartup.ShowWaitMessage("")
            ' This batches the many fill and value changes into one update that ends at EndUpdate
            ' below, or at the one in the Catch.
            workbook.BeginUpdate()
            ' The upper bound is evaluated once on entry, so rows added to the sheet while the
            ' loop runs are not picked up. Row indexes 0 and 1 are never read or changed by this
            ' method.
            For row = 2 To endRow + 2

                ' The loop stops at the first row where columns A and D are both blank after
                ' trimming. Rows below it are not visited, even if data resumes.
                If (Trim(AppStartup.ArchiveSheet.Cells(row, 0).DisplayText.ToString) = "" And Trim(AppStartup.ArchiveSheet.Cells(row, 3).DisplayText.ToString) = "") Then
                    ' Exit For jumps past the counter update at the bottom of the loop, so the
                    ' blank row that ends the run is not counted in _addedRowCount.
                    Exit For
                End If
                ' The value is written only while Total is 0, so a nonzero value set earlier is
                ' kept.
                If AppStartup.Total = 0 Then
                    AppStartup.Total = row - 2
                End If

                ' Column 59 (BH) holds the mode text that decides whether this row's columns are
                ' checked.
                Dim modeCell As Cell = AppStartup.ArchiveSheet.Cells(row, 59)

                ' The text is used exactly as it stands. The test that selects rows for checking
                ' compares it case-sensitively and without trimming, while the HasErrors test
                ' below trims and upper-cases it. Example: " verify salary calculate" sets
                ' HasErrors but gets no column checks.
                EachSheetName = modeCell.DisplayText.ToString
                ' str4 is the fixed first part of the progress text shown for each row.
                Dim str4 As String = "A"
                ' Progress text. Example: with endRow 100 and five rows done it reads "A100+59=5".
                Dim str5 As String = str4 & CStr(endRow) & "+59=" & CStr(_addedRowCount)

                ' The message is refreshed once per visited row, before any column of that row is
                ' checked. The count it shows is therefore the number of rows already finished,
                ' not including the current one.
                AppStartup.ShowWaitMessage(str5)
                ' HasErrors is only ever set to True in this method and never reset. Once it is
                ' True, this test is skipped on all later rows of the run.
                If (AppStartup.HasErrors = False) Then
                    ' HasErrors is raised by the mode text, not by a failed cell. A row marked No
                    ' Data Available or Verify Salary Calculate, in any letter case and with
                    ' surrounding spaces, sets it even when every cell of that row passes its
                    ' checks.
                    If UCase(Trim(EachSheetName)) = UCase("No Data Available") Or UCase(Trim(EachSheetName)) = UCase("Verify Salary Calculate") Then
                        AppStartup.HasErrors = True
                    End If
                End If

                ' Columns 59 and 60 are visited but have no Case, so nothing is done for them.
                For col = 0 To 60
                    ' This test sits inside the column loop, so it is evaluated again for each of
                    ' the 61 columns. A row with any other mode text still runs through the whole
                    ' column loop, but nothing in it is read or changed.
                    If EachSheetName = "Verify Salary Calculate" Then
                        ' The Double copy is compared with whole-number Case values. Because col
                        ' only takes whole values, each column matches at most one Case.
                        Dim EachCellCordinate As Double = col
                        ' CellColor is declared anew for each column. Every Case that uses it
                        ' assigns it before reading it.
                        Dim CellColor As System.Drawing.Color

                        ' Columns 6 to 28 go through CheckAmountSalary or CheckAmount, and some of
                        ' them are then rewritten with a computed value. Columns 11 and 13 have
                        ' empty Cases. Columns 29 to 58, except column 30, act only when
                        ' VersionText is above 2015, and they are driven by the remark text in
                        ' columns 29, 31, 41 and 51.
                        Select Case EachCellCordinate
                            '''''''''Name Column Check''''''''''''''
                            Case 0
                                ' Each step reads the cell again through ArchiveSheet.Cells(row,
                                ' col) rather than holding a reference. Every test therefore sees
                                ' the latest fill and value, including values that earlier Cases
                                ' wrote during this same pass.
                                CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                ' This matches only a fill that reads back as the known color
                                ' Yellow. ToKnownColor returns 0 for a color built from ARGB
                                ' values, so that fill keeps its color. The yellow is cleared
                                ' before the empty test, so a red mark set next stays. The same
                                ' clear-then-test pattern repeats in most columns below.
                                If (CellColor.ToKnownColor().ToString().ToUpper() = "YELLOW") Then
                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White

                                End If
                                ' Only yellow is ever turned white before this test. A cell still
                                ' red from an earlier run stays red here even when a name has
                                ' since been entered. The same holds in every column except 36,
                                ' which sets white on any filled cell.
                                If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "" Then
                                    ' Every failure in this method is recorded in the same two
                                    ' steps. First the fill turns red, then AddErrorListItem
                                    ' receives the sheet name, the row, the display text, a label,
                                    ' the A1 reference and "Monthly", in that order.
                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                    ' row + 1 turns the zero-based index into the sheet row
                                    ' number. Row index 2 is reported as row 3, which matches an
                                    ' A1 reference such as "A3".
                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Name", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                End If

                            ' Column 1 has no yellow clearing, so a passing entry keeps whatever
                            ' fill it already had. The text is upper-cased before
                            ' IsPlaceholderOrSevenDigits sees it, so entries that differ only in
                            ' letter case get the same result.
                            Case 1
                                If (Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)))) Then
                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                    ' The label OPD/Hospitalisation is passed as given. The same
                                    ' label is used for the second test in columns 33 to 39, while
                                    ' columns 43 to 49 report under Additions.
                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "OPD/Hospitalisation", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                End If
                                ' CheckHigherRatePan runs whether or not the column 1 text passed.
                                CheckHigherRatePan(row, col)
                            ' Column 2 is rewritten through xplaceName on every checked row.
                            ' Running the check again passes the already rewritten text through
                            ' xplaceName a second time.
                            Case 2
                                ' The cell is overwritten on every run with xplaceName's result.
                                ' No check is made and no error is listed.
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(xplaceName(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)))
                            ' An accepted code keeps its current fill, yellow included, because
                            ' the branch for the four accepted codes is empty.
                            Case 3
                                '''''Head Office Code Check''''''''
                                If (TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "") Then
                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Head Office Code", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                ' Only these four codes are accepted, as exact text. An empty cell
                                ' is listed once, by the test above.
                                ElseIf (TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "64004" Or TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "64008" Or TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "64010") Or TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "64002" Then

                                Else

                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red
                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Head Office Code", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                End If

                            ' Columns 4 and 5 share one Case, and both report under the label
                            ' Gross. A filled cell goes to IsValidDate in its ToText form. A valid
                            ' entry keeps its current fill, since this Case clears no yellow.
                            Case 4, 5
                                If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "" Then
                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Gross", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                Else
                                    ' An empty cell is reported by the branch above and skips the
                                    ' date check, so it is listed only once.
                                    If Not IsValidDate(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)) Then
                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Gross", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                    End If
                                End If
                            ' These four columns get only CheckAmountSalary. Any mark or error
                            ' entry for them comes from that method, and their values are not
                            ' rewritten here.
                            Case 6, 7, 9, 10
                                CheckAmountSalary(row, col)
                            ' Column 8 is checked with CheckAmount, not with the CheckAmountSalary
                            ' used by most amount columns. It is then replaced with a total, which
                            ' column 12 reads later in this same pass.
                            Case 8

                                CheckAmount(row, col)
                                ' CheckAmount sees the value as entered. The cell is then replaced
                                ' by CalculateTotal, so a later run checks the computed total.
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(CalculateTotal(row, col, ""))

                            ' Column 11 has no check and no recalculation.
                            Case 11
                            Case 12
                                CheckAmountSalary(row, col)
                                gross = 0
                                Salary = 0
                                ' CalculateTotal receives the row, this column's own index and an
                                ' empty string. Every CalculateTotal and CalculateSubstract call
                                ' in this method passes that same empty third argument.
                                gross = CalculateTotal(row, col, "")
                                Dim gross8 As Cell = AppStartup.ArchiveSheet.Cells(row, 8)
                                ' Column 8 is read with TextHelper.ParseAmount. Columns 23 and 24
                                ' below are read with Val.
                                Salary = TextHelper.ParseAmount(gross8.DisplayText)
                                ' Column 8 was recomputed earlier in this same pass, so this uses
                                ' the new total. Example: column 8 shows 50,000 and CalculateTotal
                                ' returns 12,000, so 38,000 is written here.
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(Salary - gross)
                            ' Column 13 has no check and no recalculation.
                            Case 13
                            ' Column 14 follows the same order as column 8. The entered value is
                            ' checked first and then overwritten with CalculateTotal, so the check
                            ' never sees the total computed in this run.
                            Case 14
                                CheckAmountSalary(row, col)
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(CalculateTotal(row, col, ""))

                            Case 15
                                CheckAmountSalary(row, col)
                                ' CDbl(VersionText) is evaluated on every row that reaches this
                                ' column. The same conversion guards every column from 29 on,
                                ' where 2015 is the threshold.
                                If CDbl(AppStartup.VersionText) > 2013 Then

                                    ' The limit is strict, so 150,000 passes and 150,001 is
                                    ' flagged. For version 2013 and below the limit is 100,000.
                                    ' Val reads only the leading number and stops at the first
                                    ' character it cannot use.
                                    If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)) > 150000 Then
                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Monthly Supperssionally Compensation", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                    End If
                                Else

                                    ' Only one of the two limits applies to a row, and the version
                                    ' chooses it. For 2013 itself the 100,000 limit is used,
                                    ' because the test above is strict. Example: VersionText 2014
                                    ' with 120,000 passes, while 2013 with the same amount is
                                    ' flagged.
                                    If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)) > 100000 Then
                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Monthly Supperssionally Compensation", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                    End If
                                End If
                            Case 16
                                CheckAmountSalary(row, col)
                                ' This limit includes its bound, so 25,000 itself is flagged,
                                ' unlike the strict limit in column 15.
                                If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)) >= 25000 Then
                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Income Tax Limit", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                End If

                            ' Column 17 gets only CheckAmountSalary. It is neither capped nor
                            ' recomputed here.
                            Case 17
                                CheckAmountSalary(row, col)
                            Case 18

                                ' Column 18 is checked as entered and then overwritten with
                                ' CalculateTotal, the same pattern as columns 8 and 14.
                                CheckAmountSalary(row, col)
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(CalculateTotal(row, col, ""))
                            Case 19
                                CheckAmountSalary(row, col)
                                ' Column 19 is overwritten with the CalculateSubstract result
                                ' after its entered value has been checked.
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(CalculateSubstract(row, col, ""))

                            ' Columns 20 to 23 are only checked. Column 23 keeps its entered
                            ' value, which column 24 then subtracts from its own total.
                            Case 20, 21, 22, 23

                                CheckAmountSalary(row, col)
                            Case 24
                                ' CheckAmountSalary sees column 24 as entered, before the
                                ' difference computed below replaces it.
                                CheckAmountSalary(row, col)
                                gross = 0
                                Salary = 0
                                gross = CalculateTotal(row, col, "")
                                ' Val reads the display text of column 23 from its first
                                ' character. An empty cell gives 0, so the full CalculateTotal
                                ' result is written to column 24. Example: a displayed 4500.00
                                ' reads as 4500.
                                Salary = Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, 23).DisplayText))
                                ' Example: CalculateTotal returns 30,000 and column 23 holds
                                ' 4,500, so 25,500 is written. Column 25 reads this result next.
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(gross - Salary)

                            Case 25

                                CheckAmountSalary(row, col)
                                Salary = 0
                                Dim sal As Cell = AppStartup.ArchiveSheet.Cells(row, 24)
                                ' Column 24 is read here after the difference has already been
                                ' written to it, so the cap uses the new value. An empty or
                                ' non-numeric display reads as 0 through Val, and the cap is then
                                ' skipped.
                                Salary = Val(TextHelper.ToText(sal.DisplayText))
                                ' The column 25 value is capped at column 24 only when column 24
                                ' is positive. Example: 8,000 in column 24 and 9,500 here gives
                                ' 8,000. When column 24 is 0 or negative, the entry is left as it
                                ' is.
                                If Salary > 0 Then
                                    Dim Pf As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                    ' The comparison is strict. An entry equal to the column 24
                                    ' value is left unchanged, and only a larger one is replaced.
                                    If Val(TextHelper.ToText(Pf.DisplayText)) > Salary Then
                                        ' The number taken from column 24 replaces the typed
                                        ' entry. No red mark and no error entry are made for a
                                        ' capped cell.
                                        AppStartup.ArchiveSheet.Cells(row, col).SetValue(Salary)
                                    End If
                                End If

                            ' Column 26 gets only CheckAmountSalary.
                            Case 26
                                CheckAmountSalary(row, col)
                            Case 27
                                Dim c26 As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                If (c26.DisplayText = "0.00") Then
                                    gross = 0
                                End If
                                ' The entered column 27 value is checked before CalculateTotal
                                ' replaces it, as in columns 8, 14 and 18.
                                CheckAmountSalary(row, col)
                                gross = 0
                                ' cols holds the row index, not a column, and it is passed as
                                ' CalculateTotal's first argument.
                                Dim cols As Double = row
                                gross = CalculateTotal(cols, col, "")
                                ' Column 27 is overwritten with CalculateTotal for its own
                                ' position.
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(gross)
                            ' Column 28 is checked and then replaced by CalculateSubstract, in the
                            ' same order as column 19.
                            Case 28
                                CheckAmountSalary(row, col)
                                AppStartup.ArchiveSheet.Cells(row, col).SetValue(CalculateSubstract(row, col, ""))
                            Case 29
                                Dim pancards As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                ' cellsValues is set from column 29 on every row, whatever the
                                ' version, and column 31 replaces it shortly after.
                                cellsValues = pancards.DisplayText
                                ' The test is strict. For VersionText 2015 and below, column 29 is
                                ' neither checked nor cleared, although cellsValues is still set
                                ' from it above.
                                If (CDbl(AppStartup.VersionText) > 2015) Then


                                    ' UCase makes this test accept any case of ADDITION or
                                    ' DEDUCTION.
                                    If (UCase(cellsValues) = "ADDITION" Or UCase(cellsValues) = "DEDUCTION") Then
                                        Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor.ToString
                                        If (colorName.ToUpper = "YELLOW") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                        End If
                                    Else
                                        ' This Else also catches an empty cell, since empty text
                                        ' is neither ADDITION nor DEDUCTION. A blank column 29 is
                                        ' therefore flagged.
                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "TDS/TDSR Amt +/-", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                    End If
                                End If
                            ' Column 30 gets CheckAmountSalary for every version, unlike columns
                            ' 29 and 31 on either side of it.
                            Case 30
                                CheckAmountSalary(row, col)

                            Case 31
                                Dim testCellPath As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                ' cellsValues is replaced here with the raw text of column 31. The
                                ' ADDITION tests in columns 32 to 40 therefore read this column,
                                ' not column 29.
                                cellsValues = testCellPath.DisplayText
                                ' The same rules as column 29 apply: a strict version test, any
                                ' letter case, and a blank cell is flagged through the Else.
                                If (CDbl(AppStartup.VersionText) > 2015) Then

                                    If (UCase(cellsValues) = "ADDITION" Or UCase(cellsValues) = "DEDUCTION") Then

                                        Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor.ToString.ToUpper

                                        If (colorName = "YELLOW") Then

                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                        End If
                                    Else
                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Insurance Amount +/-", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                    End If

                                End If

                            Case 32
                                Dim CellDatas As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                ' ValueChk is read before the version test, so it is refreshed on
                                ' every row. With ADDITION, columns 33, 35, 37 and 39 become
                                ' required once ValueChk is above 0, 1, 2 and 3 in turn. Example:
                                ' 2 makes columns 33 and 35 required. CInt rounds half to even, so
                                ' "2.5" gives 2 and "3.5" gives 4. Val("") is 0.
                                ValueChk = CInt(Val(CellDatas.DisplayText))
                                ' For 2015 and below, ValueChk is still set above, but columns 32
                                ' to 50 make no marks at all, because each of them sits under this
                                ' same version test.
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        ' The accepted range is 1 to 4. An empty cell, 0 or 5 is
                                        ' flagged. The check runs only for ADDITION, so a
                                        ' DEDUCTION row leaves column 32 unmarked and its yellow
                                        ' fill unchanged.
                                        If (Val(ValueChk) > 0 And Val(ValueChk) < 5) Then

                                            Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor.ToString
                                            If (colorName.ToUpper = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        Else
                                            ' Val(ValueChk) works on the count after CInt has
                                            ' rounded it. Example: a typed 4.6 becomes 5 and is
                                            ' flagged here, while 0.4 becomes 0 and is flagged
                                            ' too.
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "No of Days", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        End If

                                    End If
                                End If

                            Case 33
                                ' salaryCell is read before the version test and is used by column
                                ' 34. Columns 35, 37 and 39 each replace it in turn, so each
                                ' amount column (34, 36, 38, 40) checks against the entry just to
                                ' its left. Columns 43 to 50 follow the same pairing.
                                salaryCell = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    ' With a count of 0, column 33 is not checked at all, so a
                                    ' filled column 33 with an empty or zero count raises nothing
                                    ' here. Columns 35, 37 and 39 each have an extra branch that
                                    ' flags that case for their own cell.
                                    If (UCase(cellsValues) = "ADDITION" AndAlso Val(ValueChk) > 0) Then
                                        ' These names are matched exactly and case-sensitively. A
                                        ' listed name is flagged here whatever
                                        ' IsPlaceholderOrSevenDigits later returns.
                                        If (salaryCell = "OPD" Or salaryCell = "Hospitalisation" Or salaryCell = "Maternity") Then

                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "No of Days", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        ElseIf (salaryCell <> "") Then
                                            Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor.ToString
                                            If (colorName.ToUpper = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        Else
                                            ' This branch is reached only for an empty cell. The
                                            ' second test below needs text, so it adds nothing for
                                            ' that cell.
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "No of Days", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        End If

                                        ' This second test runs after the one above, so the same
                                        ' cell can receive a second error entry. Provident Fund,
                                        ' Superannuation and Gratuity are exempt from it.
                                        If (salaryCell <> "") Then
                                            ' Names are matched exactly. Example: "provident fund"
                                            ' in lower case is not exempt and goes on to
                                            ' IsPlaceholderOrSevenDigits.
                                            If (salaryCell <> "Provident Fund" And salaryCell <> "Superannuation" And salaryCell <> "Gratuity") Then

                                                If (IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)))) = False Then

                                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "OPD/Hospitalisation", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                                End If
                                            End If

                                        End If

                                    End If

                                End If

                            Case 34

                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    ' Column 34 must be filled only when column 33 had text. An
                                    ' empty column 33 already produced its own error above.
                                    If UCase(cellsValues) = "ADDITION" AndAlso salaryCell <> "" Then
                                        Dim CellDatas As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                        ' salaryCell here still holds the column 33 text, because
                                        ' column 34 does not change it.
                                        If (TextHelper.ToText(CellDatas.DisplayText) = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Amount", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            If (CellColor.ToKnownColor().ToString().ToUpper() = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If

                            Case 35
                                ' salaryCell now holds column 35, which column 36 reads next.
                                salaryCell = ""
                                Dim CellDatas As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                salaryCell = TextHelper.ToText(CellDatas.DisplayText)
                                ' salaryCell is set before the version test, so column 36 reads
                                ' the column 35 text whatever the version. Column 36 itself makes
                                ' no marks for 2015 and below.
                                If (CDbl(AppStartup.VersionText) > 2015) Then

                                    If (UCase(cellsValues) = "ADDITION") Then
                                        ' Column 35 becomes required only when the count is above
                                        ' 1. Example: a count of 3 requires columns 35 and 37, and
                                        ' column 39 must then be left empty or it is flagged
                                        ' through its own ElseIf.
                                        If (Val(ValueChk) > 1) Then
                                            ' Unlike column 33, a listed name such as OPD is not
                                            ' flagged in this column. Only an empty cell is.
                                            If Not (salaryCell = "OPD" Or salaryCell = "Hospitalisation" Or salaryCell = "Maternity") Then
                                                ' With a count above 1, an empty column 35 is
                                                ' flagged here. A filled cell, including one of the
                                                ' three listed names, passes this test and goes on
                                                ' to the second test.
                                                If (salaryCell = "") Then
                                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")

                                                End If
                                            End If


                                            ' The second test runs for any filled entry that is
                                            ' not one of the three exempt names. This includes
                                            ' OPD, Hospitalisation and Maternity, whose result
                                            ' then rests on IsPlaceholderOrSevenDigits alone.
                                            If (salaryCell <> "") Then
                                                If (salaryCell <> "Provident Fund" And salaryCell <> "Superannuation" And salaryCell <> "Gratuity") Then
                                                    If (IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText))) = False) Then
                                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red


                                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "OPD/Hospitalisation", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")

                                                    End If
                                                End If


                                            End If

                                        ElseIf (Val(ValueChk) < 2 And salaryCell <> "") Then

                                            ' Reached when fewer than 2 entries are declared but
                                            ' column 35 is still filled.
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red


                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        End If
                                    End If
                                End If
                            Case 36
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    ' Column 36 is required only when column 35 has text. When the
                                    ' count left column 35 optional and it was left blank, column
                                    ' 36 is not checked.
                                    If (UCase(cellsValues) = "ADDITION" AndAlso salaryCell <> "") Then
                                        If (TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Amount", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            ' A filled cell gets a white fill whatever its current
                                            ' fill is, not only when it is yellow as in the other
                                            ' amount columns.
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White


                                        End If
                                    End If
                                End If
                            ' Column 37 repeats the column 35 rules one step on. It is required
                            ' above a count of 2 and flagged when it is filled at a count below 3.
                            Case 37
                                salaryCell = ""
                                Dim CellDatas As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                salaryCell = TextHelper.ToText(CellDatas.DisplayText)
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (Val(ValueChk) > 2) Then
                                            If Not (salaryCell = "OPD" Or salaryCell = "Hospitalisation" Or salaryCell = "Maternity") Then
                                                If (salaryCell = "") Then
                                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                                End If
                                            End If

                                            If (salaryCell <> "") Then
                                                If (salaryCell <> "Provident Fund" And salaryCell <> "Superannuation" And salaryCell <> "Gratuity") Then
                                                    Dim bens As String = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText)
                                                    If (IsPlaceholderOrSevenDigits(UCase(bens)) = False) Then
                                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "OPD/Hospitalisation", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                                    End If
                                                End If

                                            End If
                                        ElseIf (Val(ValueChk) < 3 And salaryCell <> "") Then
                                            ' Example: a count of 2 with text in column 37 reaches
                                            ' this branch and is listed under Additions.
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        End If

                                    End If
                                End If
                            ' These nested tests give the same result as the combined AndAlso test
                            ' used in columns 34, 36 and 40.
                            Case 38
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (salaryCell <> "") Then
                                            If (TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Amount", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                            Else
                                                Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor().ToString()
                                                If (colorName.ToUpper() = "YELLOW") Then
                                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column 39 is the last of the four entries. It is required only at a
                            ' count of 4, and a filled cell at any smaller count is flagged.
                            Case 39
                                salaryCell = ""
                                Dim CellDatas As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                salaryCell = TextHelper.ToText(CellDatas.DisplayText)
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (Val(ValueChk) > 3) Then
                                            If Not (salaryCell = "OPD" Or salaryCell = "Hospitalisation" Or salaryCell = "Maternity") Then
                                                If (salaryCell = "") Then
                                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                    AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                                End If
                                            End If

                                            If (salaryCell <> "") Then
                                                If (salaryCell <> "Provident Fund" And salaryCell <> "Superannuation" And salaryCell <> "Gratuity") Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "OPD/Hospitalisation", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                                    End If
                                                End If


                                            End If

                                        ElseIf (Val(ValueChk) < 4 And salaryCell <> "") Then
                                            ' Example: a count of 1 with text in column 39 lands
                                            ' here. Columns 35 and 37 would each be flagged the
                                            ' same way if they were also filled.
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        End If

                                    End If
                                End If
                            ' Column 40 reads salaryCell as column 39 left it, and it is required
                            ' only when that entry has text.
                            Case 40
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION" AndAlso salaryCell <> "") Then
                                        If (TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Amount", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor

                                            If (CellColor.ToKnownColor().ToString().ToUpper() = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            Case 41
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    cellsValues = ""
                                    ' From here cellsValues holds the column 41 remark, which
                                    ' governs the ADDITION tests in columns 42 to 50. When the
                                    ' version is 2015 or lower it keeps the column 31 text, but
                                    ' every later use sits under the same version test.
                                    Dim testCellsA As String = AppStartup.ArchiveSheet.Cells(row, col).DisplayText
                                    cellsValues = TextHelper.ToText(testCellsA)
                                    ' A blank remark is listed once here. The Else below is not
                                    ' reached for it, and cellsValues stays empty, so columns 42
                                    ' to 50 take no ADDITION path for this row.
                                    If (cellsValues = "") Then
                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Remarks", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                    Else

                                        ' This comparison uses no UCase, so only upper-case
                                        ' ADDITION or DEDUCTION clears the mark here. Columns 42
                                        ' to 50 test UCase(cellsValues), so they treat a
                                        ' lower-case "addition" as ADDITION.
                                        If (cellsValues <> "ADDITION" And cellsValues <> "DEDUCTION") Then

                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Remarks", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")

                                        Else
                                            Dim formatCheck As Color = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim formatString As String = formatCheck.ToKnownColor.ToString()


                                            If (formatString.ToUpper = "YELLOW") Then

                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    End If

                                    MonthFormulaValue = ""
                                End If
                            Case 42
                                Dim cellData As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                ' ValueChk is replaced with the column 42 count, which columns 43
                                ' to 49 read. Column 43 is required when the count is above 0.
                                ValueChk = CInt(Val(TextHelper.ToText(cellData.DisplayText)))
                                ' The count is read before the version test, as in column 32, so
                                ' it replaces the column 32 count on every checked row.
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        ' Same 1 to 4 range as column 32. An empty cell reads as 0
                                        ' through Val and is flagged.
                                        If (Val(ValueChk) > 0 And Val(ValueChk) < 5) Then
                                            Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor.ToString
                                            If (colorName.ToUpper = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        Else
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "No of Days", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        End If
                                    End If
                                End If


                            ' Column 43 differs from column 33 in three ways. OPD, Hospitalisation
                            ' and Maternity are not flagged on their own, the label is Additions,
                            ' and an empty cell is flagged inside the same count test instead of
                            ' through a separate branch.
                            Case 43
                                salaryCell = ""
                                Dim cellData As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                salaryCell = TextHelper.ToText(cellData.DisplayText)
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        ' At a count of 0, a filled column 43 raises nothing, as
                                        ' with column 33. Columns 45, 47 and 49 flag a filled
                                        ' entry when the count is too low.
                                        If (Val(ValueChk) > 0) Then
                                            If (salaryCell <> "") Then
                                                If (salaryCell <> "Provident Fund" And salaryCell <> "Superannuation" And salaryCell <> "Gratuity") Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")

                                                    End If
                                                End If
                                            Else
                                                ' When column 42 is above 0, an empty column 43 is
                                                ' flagged.
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                            End If

                                        End If
                                    End If
                                End If
                            ' Column 44 needs a value only when column 43 has text, whatever the
                            ' count.
                            Case 44
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION" AndAlso salaryCell <> "") Then
                                        If (TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Amount", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor().ToString()
                                            If (colorName.ToUpper() = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If

                                    End If
                                End If
                            ' Column 45 is required above a count of 1. When the count is 1 or
                            ' less and the cell is filled, the ElseIf below flags it.
                            Case 45
                                salaryCell = ""
                                Dim CellDatas As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                salaryCell = TextHelper.ToText(CellDatas.DisplayText)
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (Val((ValueChk)) > 1) Then
                                            If (salaryCell <> "") Then
                                                If (salaryCell <> "Provident Fund" And salaryCell <> "Superannuation" And salaryCell <> "Gratuity") Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                                    End If
                                                End If
                                            Else
                                                ' With the count above 1, an empty column 45 is
                                                ' flagged here once. The exempt-name test is not
                                                ' reached for it, because that test needs text.
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                            End If
                                        ElseIf (Val(ValueChk) < 2 And salaryCell <> "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")

                                        End If
                                    End If
                                End If
                            ' Column 46 is required when column 45 holds text, reading salaryCell
                            ' as column 45 left it.
                            Case 46
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (salaryCell <> "") Then
                                            If (TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText) = "") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Amount", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                            Else
                                                Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor().ToString()
                                                If (colorName.ToUpper() = "YELLOW") Then
                                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column 47 follows column 45 one step on. It is required above a
                            ' count of 2 and flagged when it is filled at a lower count.
                            Case 47
                                salaryCell = ""
                                Dim CellDatas As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                salaryCell = TextHelper.ToText(CellDatas.DisplayText)
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (Val(ValueChk) > 2) Then
                                            If (salaryCell <> "") Then
                                                If (salaryCell <> "Provident Fund" And salaryCell <> "Superannuation" And salaryCell <> "Gratuity") Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                                    End If
                                                End If
                                            Else
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                            End If
                                        ElseIf (Val(ValueChk) < 3 And salaryCell <> "") Then
                                            ' Example: a count of 2 with text in column 47 reaches
                                            ' this branch and is listed under Additions.
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        End If

                                    End If
                                End If
                            ' Column 48 pairs with column 47 through salaryCell and is required
                            ' only when column 47 has text.
                            Case 48
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION" AndAlso salaryCell <> "") Then
                                        Dim lowerdayCell As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                        If (TextHelper.ToText(lowerdayCell.DisplayText) = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Amount", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim colorName As String = CellColor.ToKnownColor().ToString()

                                            If (colorName.ToUpper() = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If

                                    End If
                                End If
                            ' Column 49 is the fourth entry of the second group and is required
                            ' only at a count of 4. CellDatas here holds text, not a Cell.
                            Case 49
                                salaryCell = ""
                                Dim CellDatas As String
                                CellDatas = AppStartup.ArchiveSheet.Cells(row, col).DisplayText
                                salaryCell = TextHelper.ToText(CellDatas)
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (Val(ValueChk) > 3) Then
                                            If (salaryCell <> "") Then
                                                If (salaryCell <> "Provident Fund" And salaryCell <> "Superannuation" And salaryCell <> "Gratuity") Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(row, col).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                                    End If
                                                End If
                                            Else
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                            End If
                                        ElseIf (Val(ValueChk) < 4 And salaryCell <> "") Then
                                            ' Example: a count of 3 with text in column 49 is
                                            ' flagged here.
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Additions", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        End If

                                    End If
                                End If
                            ' Column 50 pairs with column 49 and is the last column that reads
                            ' salaryCell.
                            Case 50
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (salaryCell <> "") Then
                                            Dim lowerdayCell As String = AppStartup.ArchiveSheet.Cells(row, col).DisplayText
                                            If (TextHelper.ToText(lowerdayCell) = "") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                                AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Amount", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                            Else
                                                Dim formatColor As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor.ToString.ToUpper

                                                If (formatColor = "YELLOW") Then
                                                    AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White


                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Case 51

                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    cellsValues = ""

                                    Dim AmountCell As Cell = AppStartup.ArchiveSheet.Cells(row, col)


                                    ' The remark is upper-cased before it is stored, so "addition"
                                    ' in any case passes here and drives columns 52 to 58 as
                                    ' ADDITION.
                                    cellsValues = UCase(TextHelper.ToText(AmountCell.DisplayText))
                                    ' A blank remark is flagged and stored as empty text. Columns
                                    ' 52 to 57 then take the non-ADDITION path for this row.
                                    If (cellsValues = "") Then
                                        AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                        AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Remarks", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                    Else

                                        ' The text was upper-cased when it was stored, so a
                                        ' lower-case deduction also passes here, unlike in column
                                        ' 41.
                                        If (cellsValues <> "ADDITION" And cellsValues <> "DEDUCTION") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Remarks", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")

                                        Else
                                            Dim formatString As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor.ToString
                                            If (formatString.ToUpper = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    End If

                                    MonthFormulaValue = ""

                                End If

                            Case 52

                                MonthFormulaValue = ""

                                If (CDbl(AppStartup.VersionText) > 2015) Then

                                    Dim AmountChk1 As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                    ' The month text is upper-cased, so monthly in any letter case
                                    ' counts as MONTHLY in the tests below.
                                    MonthFormulaValue = UCase(TextHelper.ToText(AmountChk1.DisplayText))


                                    ' With ADDITION in column 51, each month column 52 to 57 must
                                    ' be filled. MonthFormulaValue is cleared at the start of each
                                    ' of these columns, so no value carries between them.
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        ' For ADDITION rows any non-empty text passes. The month
                                        ' text itself is not checked against a list.
                                        If (MonthFormulaValue = "") Then

                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            If (CellColor.ToKnownColor().ToString().ToUpper() = "YELLOW") Then

                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White

                                            End If
                                        End If

                                    Else
                                        ' For DEDUCTION or any other remark, a cell reading
                                        ' MONTHLY is emptied. The test below still reads the saved
                                        ' text, not the emptied cell, so this cell counts as
                                        ' passing and only loses yellow.
                                        If (MonthFormulaValue = "MONTHLY") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).SetValue("")
                                        End If

                                        ' Outside ADDITION rows an empty cell also passes, and any
                                        ' text other than MONTHLY is flagged. Example: Jan in a
                                        ' DEDUCTION row is listed under Month.
                                        If ((MonthFormulaValue <> "") And (MonthFormulaValue <> "MONTHLY")) Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            Dim cellFormat2 As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor().ToString().ToUpper()

                                            If (cellFormat2 = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If


                                        End If

                                    End If

                                End If

                            ' Columns 53 to 57 repeat the column 52 rules unchanged, each for its
                            ' own cell. MonthFormulaValue is cleared first, so for 2015 and below
                            ' it stays empty and the cell is not read.
                            Case 53

                                MonthFormulaValue = ""
                                If (CDbl(AppStartup.VersionText) > 2015) Then

                                    Dim AmountChk As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                    MonthFormulaValue = UCase(TextHelper.ToText(AmountChk.DisplayText))

                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (MonthFormulaValue = "") Then

                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim FormatColor As String = CellColor.ToKnownColor().ToString().ToUpper
                                            If (FormatColor = "YELLOW") Then

                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White

                                            End If
                                        End If
                                    Else
                                        ' Example: a DEDUCTION row with Monthly here has the cell
                                        ' emptied, and no error is listed for it.
                                        If (MonthFormulaValue = "MONTHLY") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).SetValue("")
                                        End If

                                        If ((MonthFormulaValue <> "") And (MonthFormulaValue <> "MONTHLY")) Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            Dim cellformat As Color = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim cellFormat2 As String = cellformat.ToKnownColor().ToString()

                                            If (cellFormat2.ToUpper = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If

                                    End If

                                End If
                            Case 54

                                MonthFormulaValue = ""
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    Dim AmourntChk As Cell = AppStartup.ArchiveSheet.Cells(row, col)

                                    MonthFormulaValue = UCase(TextHelper.ToText(AmourntChk.DisplayText))
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (MonthFormulaValue = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim colorName As String = CellColor.ToKnownColor().ToString()
                                            If (colorName.ToUpper() = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    Else
                                        If (MonthFormulaValue = "MONTHLY") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).SetValue("")
                                        End If

                                        If ((MonthFormulaValue <> "") And (MonthFormulaValue <> "MONTHLY")) Then

                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else

                                            Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor().ToString()
                                            If (colorName.ToUpper() = "YELLOW") Then

                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White

                                            End If
                                        End If

                                    End If
                                End If

                            Case 55

                                MonthFormulaValue = ""
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    Dim AmountChk As Cell = AppStartup.ArchiveSheet.Cells(row, col)

                                    MonthFormulaValue = UCase(TextHelper.ToText(AmountChk.DisplayText))

                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (MonthFormulaValue = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            If (CellColor.ToKnownColor().ToString().ToUpper() = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    Else

                                        ' As in column 52, the erase happens before the pass or
                                        ' fail test, which then judges the text that was read
                                        ' before the erase.
                                        If (MonthFormulaValue = "MONTHLY") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).SetValue("")
                                        End If

                                        If ((MonthFormulaValue <> "") And (MonthFormulaValue <> "MONTHLY")) Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            Dim color51 As Color = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim format51 As String = color51.ToKnownColor().ToString()
                                            If (format51.ToUpper = "YELLOW") Then

                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White

                                            End If
                                        End If
                                    End If
                                End If

                            Case 56

                                MonthFormulaValue = ""
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    Dim CheckMonth As Cell = AppStartup.ArchiveSheet.Cells(row, col)

                                    MonthFormulaValue = UCase(TextHelper.ToText(CheckMonth.DisplayText))
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (MonthFormulaValue = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor().ToString()
                                            If (colorName.ToUpper() = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    Else

                                        ' Only the exact upper-cased text MONTHLY is erased. Text
                                        ' such as MONTHLY PAY is kept and then flagged below.
                                        If (MonthFormulaValue = "MONTHLY") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).SetValue("")
                                        End If

                                        If ((MonthFormulaValue <> "") And (MonthFormulaValue <> "MONTHLY")) Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            Dim colorName As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor().ToString()
                                            If (colorName.ToUpper() = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If

                            Case 57

                                MonthFormulaValue = ""
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    Dim AmountChk As Cell = AppStartup.ArchiveSheet.Cells((row), col)
                                    MonthFormulaValue = UCase(TextHelper.ToText(AmountChk.DisplayText))

                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (MonthFormulaValue = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            Dim cellFormat2 As String = AppStartup.ArchiveSheet.Cells(row, col).FillColor.ToKnownColor().ToString().ToUpper()

                                            If (cellFormat2 = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    Else
                                        If (MonthFormulaValue = "MONTHLY") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).SetValue("")
                                        End If

                                        If (MonthFormulaValue <> "") And (MonthFormulaValue <> "MONTHLY") Then

                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red


                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else

                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim format57 As String = CellColor.ToKnownColor().ToString().ToUpper()

                                            If (format57 = "YELLOW") Then

                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White

                                            End If
                                        End If
                                    End If
                                End If

                            Case 58

                                MonthFormulaValue = ""
                                If (CDbl(AppStartup.VersionText) > 2015) Then
                                    ' Only ADDITION rows get a recomputed total. For any other
                                    ' remark, column 58 is handled as a month column like 52 to
                                    ' 57: MONTHLY is cleared and other text is flagged.
                                    If (UCase(cellsValues) = "ADDITION") Then
                                        ' The total is written before the emptiness test below.
                                        ' For ADDITION rows, that test reads the computed total,
                                        ' not what was typed.
                                        Dim TotalCells As Cell = AppStartup.ArchiveSheet.Cells(row, col)

                                        ' CalculateTotal receives this column's own position, as
                                        ' in the other columns that are recomputed.
                                        Dim Checktotal As Double = CalculateTotal(row, col, "")
                                        ' The stored number replaces whatever was typed in column
                                        ' 58 on ADDITION rows, whether or not it matched.
                                        TotalCells.SetValue(Checktotal)
                                    End If

                                    ' This reads the cell again, so for ADDITION rows it sees the
                                    ' value just written above.
                                    Dim AmountChk As Cell = AppStartup.ArchiveSheet.Cells(row, col)
                                    MonthFormulaValue = UCase(TextHelper.ToText(AmountChk.DisplayText))

                                    If (UCase(cellsValues) = "ADDITION") Then
                                        If (MonthFormulaValue = "") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            CellColor = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim cellFormat2 As String = CellColor.ToKnownColor().ToString().ToUpper
                                            If (cellFormat2 = "YELLOW") Then
                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White
                                            End If
                                        End If
                                    Else

                                        ' This erase applies only to non-ADDITION rows. On
                                        ' ADDITION rows the cell was just overwritten with the
                                        ' total and is never erased here.
                                        If (MonthFormulaValue = "MONTHLY") Then
                                            AppStartup.ArchiveSheet.Cells(row, col).SetValue("")
                                        End If

                                        If ((MonthFormulaValue <> "") And (MonthFormulaValue <> "MONTHLY")) Then
                                            AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.Red

                                            AddErrorListItem("Details", row + 1, AppStartup.ArchiveSheet.Cells(row, col).DisplayText.ToString, "Month", AppStartup.ArchiveSheet.Cells(row, col).GetReferenceA1.ToString, "Monthly")
                                        Else
                                            Dim color58 As Color

                                            color58 = AppStartup.ArchiveSheet.Cells(row, col).FillColor
                                            Dim format58 As String = color58.ToKnownColor().ToString.ToUpper

                                            If (format58 = "YELLOW") Then

                                                AppStartup.ArchiveSheet.Cells(row, col).FillColor = Color.White

                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                Next
                ' This counts every visited row, including rows whose column 59 holds other text.
                ' It feeds only the progress message.
                _addedRowCount += 1
            Next
            ' The loop ends either by passing endRow + 2 or through Exit For at a blank row. Both
            ' paths arrive here, where the update begun before the loop is closed.
            workbook.EndUpdate()
            ' The wait message is closed before the final log call, so it is already gone while
            ' WriteLog runs.
            AppStartup.CloseWaitMessage()
            ' This closing log call passes "Details" as its third argument. A run ended by an
            ' exception skips it.
            AppStartup.WriteLog("", "", "Details")
        Catch ex As Exception
            ' The Catch repeats the EndUpdate and CloseWaitMessage of the normal path, so both are
            ' also ended when a cell check throws.
            workbook.EndUpdate()
            AppStartup.CloseWaitMessage()
            ' Any exception ends the whole run at the failing cell. Its message is shown and the
            ' rows after it are left unchecked.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
End Class
