Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Checks the "Main" sheet of the workbook in SpreadsheetControl1 row by row, over columns
    ''' A to CB (indexes 0 to 79). Failing cells are filled red and reported through
    ''' AddErrorListItem with the one-based row number and the A1 reference. Some cells are
    ''' rewritten in place with trimmed or upper-cased text or with recomputed totals. The
    ''' limits, and every check from column 62 on, depend on the year in AppStartup.VersionText.
    ''' </summary>
    Sub verifySalaryNew_2018_Old()
        ' cntRow and cntCol are Doubles, but they only ever hold whole numbers, since both For
        ' loops start at an integer and step by 1. Select Case therefore matches its integer
        ' constants exactly, and the values reach Cells and AddErrorListItem through implicit
        ' conversion.
        Dim cntRow, cntCol As Double
        ' FirmshipType is declared once for the whole run and is not cleared between rows. Each
        ' row overwrites it at column 62 before any column reads it, so a value from the previous
        ' row never reaches columns 64 to 79.
        Dim FirmshipType As String = ""
        Dim SheetTrim As String = ""
        ' PINstr holds the text of the most recent entry column of the row (65, 67, 69, 71, 75, 77
        ' or 79), read before that cell is rewritten. The column right after each of them reads it
        ' to decide whether its own cell is required.
        Dim PINstr As String = ""
        ' touchPINstr holds the count read from column 64 and later from column 74. Columns 65 to
        ' 72 compare against the first value and columns 75 to 79 against the second. Both
        ' assignments happen before the year test, so the value is set in every year.
        Dim touchPINstr As Integer = 0
        ' valTotalG and valTotalH are scratch values for the two columns written as one total
        ' minus another, 23 and 57. Each is recomputed just before use, so no value from a
        ' previous row reaches the result.
        Dim valTotalG As Double = 0
        Dim valTotalH As Double = 0
        ' The count starts at zero on each call and grows by one for each row checked across all
        ' 80 columns. Its running value appears in the wait message.
        _addedRowCount = 0
        ' One handler covers the setup and both loops. An exception part way through a row skips
        ' the rest of that row's columns, leaves that row out of _addedRowCount and stops all
        ' later rows.
        Try
            ' Resetting RecordIndex first means the array size on the next line does not depend on
            ' any count an earlier run left in RecordIndex.
            RecordIndex = 0
            ' ReDim without Preserve drops the previous contents of _rows. ReDim _rows(0)
            ' leaves a single element at index 0.
            ReDim _rows(CInt(RecordIndex))
            ' InitiateSalaryType runs once per call, before the year is read and before the sheet
            ' is bound. An exception from it reaches the Catch before any row is touched.
            InitiateSalaryType()
            ' The assessment year is the first four characters of the displayed text of
            ' DataSheet at row index 30, column index 1 (B31), or all of it when shorter.
            ' Text that is not a number passes here but throws at the first
            ' CDbl(AppStartup.VersionText) inside the loop, and the Catch below then ends the
            ' whole run.
            AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString(), 4)
            ' Every later SetValue and FillColor call in this method goes through the workbook
            ' obtained here from SpreadsheetControl1.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' Only the worksheet named "Main" is checked, and the same name is passed as the first
            ' argument of every AddErrorListItem call below.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets.Item("Main")
            ' idType is refilled from column 91 at the start of each row, before any column of
            ' that row is checked.
            Dim idType As String
            ' The bottom row of the used range is the last row visited. With BottomRowIndex 101
            ' the loop stops at index 101.
            Dim LastY As Integer = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex
            ' The start is logged before the wait message appears. The matching completion entry
            ' is written only if both loops finish without an exception.
            AppStartup.WriteLog("From", "Increment", StringDecoder.ReadString(69528))
            ' The wait message opened here with empty text is replaced on each row and closed
            ' either after the loops or in the Catch. If LastY is below 2, the row loop body never
            ' runs, and the method goes straight to closing the message and logging completion.
            AppStartup.ShowWaitMessage("")
            ' Rows at index 0 and 1 are never checked, so the first checked row is sheet row
            ' 3.
            For cntRow = 2 To LastY
                ' The first row with both column A and column D blank ends the scan, and
                ' filled rows below it are not checked. And does not short-circuit, so both
                ' cells are read on every row.
                If Trim(AppStartup.ArchiveSheet.Cells(cntRow, 0).DisplayText.ToString()) = "" And Trim(AppStartup.ArchiveSheet.Cells(cntRow, 3).DisplayText.ToString()) = "" Then
                    ' Exit For leaves only the row loop. The code after it still runs, closing the
                    ' wait message and writing the completion log, and the blank row is not added
                    ' to _addedRowCount.
                    Exit For
                Else
                    ' Total is the number of rows before this one: at row index 5 it is 3.
                    AppStartup.Total = cntRow - 2
                    ' The part labelled "Row" shows the last row index the loop may reach. The
                    ' part labelled "Col" shows how many rows have been fully checked so far.
                    AppStartup.ShowWaitMessage("Row = " & CStr(LastY) & " and Col= " & CStr(_addedRowCount))
                    ' Column 91 lies outside the 0 to 79 range that the column loop visits. Its
                    ' text is used only for the flag test below, and this method never colours
                    ' that cell or lists it.
                    idType = AppStartup.ArchiveSheet.Cells(cntRow, 91).DisplayText.ToString
                    ' Once any row has "Appln No" or "Application No" in column 91 (CN),
                    ' HasErrors is True. The match ignores case and surrounding spaces. This
                    ' method never sets HasErrors back, so later rows skip the test.
                    If AppStartup.HasErrors = False Then
                        ' Trim drops only leading and trailing spaces, so a text with extra inner
                        ' spaces does not match. Or evaluates both comparisons even when the first
                        ' one already matched.
                        If UCase(Trim(idType)) = UCase("Appln No") Or UCase(Trim(idType)) = UCase("Application No") Then
                            ' Setting the shared flag is the only effect of column 91. The row
                            ' itself is still checked in full, and no list entry is added for this
                            ' cell.
                            AppStartup.HasErrors = True
                        End If
                    End If
                    ' Columns are visited strictly left to right, and several cases depend on
                    ' that. Case 28 reads column 26 after case 26 has overwritten it with its
                    ' total. Columns 64 to 79 read FirmshipType, touchPINstr and PINstr, which
                    ' earlier columns of the same row set. The order of the Case blocks in the
                    ' source does not matter: 10 is written after 12 but runs before it. The
                    ' column order does matter. Columns 13 to 17, 37, 39, 41, 42, 44, 45, 47
                    ' and 48 have no case and are left untouched.
                    For cntCol = 0 To 79
                        ' A column index with no Case passes through Select Case without any
                        ' action, so that cell keeps both its value and its fill from before the
                        ' run.
                        Select Case cntCol
                            ' Column A. Any non-blank text passes. The blank-only checks on
                            ' columns E, F and G have no white reset like this one, so their fill
                            ' is only ever changed to red.
                            Case 0
                                ' Resetting to white first clears red left by an earlier run
                                ' once the cell has been filled in.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                ' Only an empty result from TextHelper.ToText fails. Any other
                                ' displayed text, including a number, passes this column.
                                If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    ' The row passed is cntRow + 1 because cell indexes start
                                    ' at 0 and sheet rows start at 1. Index 2 is reported as
                                    ' row 3.
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(69557), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If
                            ' Column B. The rewrite applies Trim and ToUpper to the displayed
                            ' text, so " abc123 " is stored as "ABC123" before it is tested.
                            Case 1
                                ' The trimmed, upper-case text is written back before the
                                ' check, so the sheet keeps it whether or not the check
                                ' passes.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Trim(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString()).ToUpper())
                                ' The tested value is read back from the cell after the rewrite,
                                ' so the test sees the trimmed upper-case text and the extra UCase
                                ' changes nothing.
                                If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))) Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    ' Message id 68722 is the same one used by the
                                    ' IsPlaceholderOrSevenDigits tests on columns 65, 67, 69 and
                                    ' 71. Entries from those columns can be told apart only by
                                    ' their cell reference.
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(68722), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If
                                ' CheckHigherRatePan is called on every row, whether or not the
                                ' test above failed. It runs after the rewrite, so it sees the
                                ' trimmed upper-case text.
                                CheckHigherRatePan(cntRow, cntCol)
                            ' Column C. FormatAmountToWidth receives the displayed text and the
                            ' width 10, and its result replaces the cell value.
                            Case 2
                                ' Blank cells stay blank; only non-empty text is reformatted
                                ' to width 10.
                                If Len(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)) > 0 Then AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(AppStartup.FormatAmountToWidth(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText), 10))
                            ' Column D is one of the two columns whose blankness ends the scan.
                            ' That test runs at the start of the row on the text as it was before
                            ' this rewrite, so this rewrite cannot change whether the current row
                            ' is checked.
                            Case 3
                                ' The cell is rewritten with the result of xplaceName on every
                                ' run, including when it is blank.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(xplaceName(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)))
                            ' Column E is compared as it stands, with no trim or rewrite. Both
                            ' failures, a blank cell and a text that is not allowed, use the same
                            ' message id 69614, so a list entry does not show which of the two
                            ' occurred.
                            Case 4
                                If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(69614), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                ' Only the exact texts "Not applicable", "N/A", "NA" and "-"
                                ' pass, and case must match. A blank cell is listed once, by
                                ' the test above.
                                ElseIf TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) <> "Not applicable" And TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) <> "N/A" And TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) <> "NA" And TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) <> "-" Then
                                    ' Example: "n/a" and "Na" both fail here, because each
                                    ' comparison is exact and case-sensitive.
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(69614), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If
                            ' Columns F and G share message id 69668, so their entries differ only
                            ' in the cell reference.
                            Case 5, 6
                                ' Example: a cell holding "  abc  " passes and is written back as
                                ' "abc", while an empty cell is listed and left as it is.
                                If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(69668), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                Else
                                    ' The cell is trimmed only when it is not empty; an empty
                                    ' cell is listed instead.
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Trim(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString()))
                                End If
                            ' Column H. The only checks on this column are CheckAmountSalary and
                            ' the zero test below.
                            Case 7
                                ' CheckAmountSalary sees the value as entered, and the fill
                                ' set below is applied after it.
                                CheckAmountSalary(cntRow, cntCol)
                                ' Val turns blank or non-numeric text into 0, so both are
                                ' listed as missing. A negative amount matches neither branch
                                ' and keeps whatever fill it already had.
                                If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)) = 0 Then
                                    ' Example: "0", "0.00", "" and "abc" all give Val 0 and are
                                    ' listed here, while "12abc" gives 12 and is set white.
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(69757), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                ElseIf Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)) > 0 Then
                                    ' For a positive amount, white is set after CheckAmountSalary
                                    ' has run, so this line decides the final fill of the cell.
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                End If
                            ' Columns I, J and L get only CheckAmountSalary, and their values are
                            ' not rewritten.
                            Case 8, 9, 11
                                CheckAmountSalary(cntRow, cntCol)
                            ' Column M. Column K (case 10) runs before this one because columns
                            ' are visited in index order, whatever the order of the Case blocks.
                            Case 12
                                ' CheckAmount sees the value as entered, before the cell is
                                ' overwritten with the CalculateTotal result.
                                CheckAmount(cntRow, cntCol)
                                ' Once the entered value is replaced by the total, a second run
                                ' checks the computed total rather than what was first typed in.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(CalculateTotal(cntRow, cntCol, "U + V"))
                            ' Column K. The same pattern as column M: the entered value is checked
                            ' first, then replaced by the total for "W + X".
                            Case 10
                                ' CheckAmount sees the value as entered, before the cell is
                                ' overwritten with the CalculateTotal result.
                                CheckAmount(cntRow, cntCol)
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(CalculateTotal(cntRow, cntCol, "W + X"))
                            ' Column S gets only CheckAmountSalary.
                            Case 18
                                CheckAmountSalary(cntRow, cntCol)
                            ' Column T is overwritten with the total for "Q + R + S + T", and the
                            ' value it held before is not checked.
                            Case 19
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(CalculateTotal(cntRow, cntCol, "Q + R + S + T"))
                            ' Column U. Example: with VersionText "2017" neither branch is taken,
                            ' so 90000 passes unchecked. With "2018", 90000 fails, while 40000
                            ' itself passes because the test is strictly greater.
                            Case 20
                                ' The limit depends on the year. Above 40000 fails in 2018,
                                ' and above 50000 fails from 2019 on. Years before 2018 get no
                                ' check on this column at all, not even CheckAmountSalary. The
                                ' amount comes from the display text through Val, which stops
                                ' at the first comma, so a cell showing "45,000" is read as
                                ' 45.
                                If CDbl(AppStartup.VersionText) = 2018 Then
                                    ' The limit test reads the cell after CheckAmountSalary has
                                    ' run on it.
                                    CheckAmountSalary(cntRow, cntCol)
                                    If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)) > 40000 Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                        ' Both year branches use message id 69855, so a list entry
                                        ' does not say which limit applied.
                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(69855), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                    End If
                                ElseIf CDbl(AppStartup.VersionText) >= 2019 Then
                                    ' Example: with VersionText "2020", 50000 passes and 50001
                                    ' fails.
                                    CheckAmountSalary(cntRow, cntCol)
                                    If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)) > 50000 Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(69855), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                    End If
                                End If
                            ' Column V gets only CheckAmountSalary.
                            Case 21
                                CheckAmountSalary(cntRow, cntCol)
                            ' Column X is overwritten with the first total minus the second.
                            ' Example: if CalculateTotal gives 5000 for the first expression and
                            ' 1200 for the second, the cell becomes 3800. A larger second total
                            ' gives a negative value.
                            Case 23
                                ' Both totals are cleared first because case 57 reuses the
                                ' same variables later in the row.
                                valTotalG = 0
                                valTotalH = 0
                                valTotalG = CalculateTotal(cntRow, cntCol, "U + V")
                                valTotalH = CalculateTotal(cntRow, cntCol, "W + X ")
                                ' No check is applied to column X; only its value is replaced.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Val(valTotalG - valTotalH))
                            ' Column W gets only CheckAmountSalary. It is visited before column X
                            ' even though its Case is written after it.
                            Case 22
                                CheckAmountSalary(cntRow, cntCol)
                            ' Column Y is checked against a lower bound only; there is no upper
                            ' limit on it.
                            Case 24
                                ' Only values below -200000 fail; -200000 itself and any
                                ' positive value pass.
                                If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)) < (-200000) Then
                                    ' Example: -200000 passes, -200000.01 fails, and a blank cell
                                    ' reads as 0 through Val and passes.
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(69931), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If
                            ' Column Z gets only CheckAmountSalary.
                            Case 25
                                CheckAmountSalary(cntRow, cntCol)
                            ' Column AA.
                            Case 26
                                ' CheckAmountSalary sees the entered value, and the total
                                ' written after it is what case 28 later compares.
                                CheckAmountSalary(cntRow, cntCol)
                                ' As with column M, the entered value is gone after this line, so
                                ' the comparison in case 28 and any later run use the computed
                                ' total.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(CalculateTotal(cntRow, cntCol, "Y + Z + AA"))
                            ' Column AB. CheckAmountSalary runs in every year, before the
                            ' year-dependent limit.
                            Case 27
                                CheckAmountSalary(cntRow, cntCol)
                                ' Above 2013 the limit is 150000, otherwise it is 100000, and
                                ' each has its own message. A value equal to the limit passes.
                                If CDbl(AppStartup.VersionText) > 2013 Then
                                    ' Example: with VersionText "2014", 150000 passes and 150001
                                    ' fails. With "2013" the limit is 100000, so 120000 fails
                                    ' there.
                                    If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)) > 150000 Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                        ' Years after 2013 report with message id 70059 and other
                                        ' years with 70108, so the list entry shows which limit
                                        ' applied.
                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70059), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                    End If
                                Else
                                    If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)) > 100000 Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70108), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                    End If
                                End If
                            ' Column AC.
                            Case 28
                                ' CheckAmountSalary runs on column AC's entered value before the
                                ' comparison below sets the fill.
                                CheckAmountSalary(cntRow, cntCol)
                                ' CMP: column 26, just recomputed by case 26, must be at least
                                ' column 27. Equal values pass, and two blank cells pass as 0
                                ' >= 0. The result colours this column (28), not either of the
                                ' compared cells. Any fill left by CheckAmountSalary above is
                                ' replaced here.
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 26).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 27).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    ' Example: column 26 shows 80000 and column 27 shows 95000.
                                    ' 80000 >= 95000 is False, so column AC turns red, and the
                                    ' value listed is column AC's own text, not either compared
                                    ' value.
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70169), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If ' CMP
                            ' Columns AD, AF, AH and AJ get only CheckAmountSalary. Each is the
                            ' right-hand value of the comparison made on the next column, so each
                            ' is checked before it is compared.
                            Case 29, 31, 33, 35
                                CheckAmountSalary(cntRow, cntCol)
                            Case 30
                                ' CMP: this is the same rule as case 28, applied to the next
                                ' pair: column 28 against 29, marked on 30. Cases 32 to 40
                                ' continue the pattern, comparing column n - 2 against n - 1.
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 28).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 29).DisplayText))) = True Then
                                    ' Example: column 28 holds 500 and column 29 holds 800. 500 >=
                                    ' 800 is False, so column AE turns red. Column AE is also the
                                    ' left-hand value for case 32, and this case changes only its
                                    ' fill, not its value.
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70240), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            ' Column AG compares column 30 against 31. Column 30 gets no amount
                            ' check of its own, only the comparison made in case 30.
                            Case 32
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 30).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 31).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70315), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            ' Column AI compares column 32 against 33.
                            Case 34
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 32).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 33).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70396), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            ' Column AK compares column 34 against 35.
                            Case 36
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 34).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 35).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    ' Columns 34 and 36 share one message id, so their list
                                    ' entries differ only by cell reference.
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70396), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            ' Column AM compares column 36 against 37. Column 37 has no Case, so
                            ' it is compared here but never checked on its own.
                            Case 38
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 36).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 37).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70479), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            ' Column AO compares column 38 against 39, and column 39 likewise has
                            ' no Case of its own.
                            Case 40
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 38).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 39).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70550), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            Case 43
                                ' CMP: from here the pair skips a column: 40 against 42 on 43,
                                ' 43 against 45 on 46, and 46 against 48 on 49. Columns 40,
                                ' 43, 46 and 49 share one message id, so their list entries
                                ' differ only by cell reference.
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 40).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 42).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70550), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            ' Column AU compares column 43 against 45. Case 43 changed only column
                            ' 43's fill, so its value here is the one that was entered.
                            Case 46
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 43).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 45).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70550), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            ' Column AX compares column 46 against 48, and this is the last of the
                            ' paired comparisons.
                            Case 49
                                If (Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 46).DisplayText)) >= Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, 48).DisplayText))) = True Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                Else
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70550), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                End If  ' CMP
                            ' Column AY.
                            Case 50
                                ' CheckAmountSalary sees the entered value before the cell is
                                ' overwritten with the total.
                                CheckAmountSalary(cntRow, cntCol)
                                ' As with the other totals, the entered value is replaced, so a
                                ' second run checks the computed total.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(CalculateTotal(cntRow, cntCol, "Z + AA + AB + AC + AD  + AE + AF + AG + AH +AI + AJ + AK + AL + AM"))
                            ' Column AZ is overwritten with the CalculateSubstract result for "AN
                            ' - AO", and its earlier value is not checked.
                            Case 51
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(CalculateSubstract(cntRow, cntCol, "AN - AO"))
                            ' Columns BA to BE get only CheckAmountSalary.
                            Case 52, 53, 54, 55, 56
                                CheckAmountSalary(cntRow, cntCol)
                            ' Column BF is written the same way as column X: the first total minus
                            ' the second.
                            Case 57
                                ' valTotalG and valTotalH still hold the results from case 23
                                ' until they are cleared here.
                                valTotalG = 0
                                valTotalH = 0
                                valTotalG = CalculateTotal(cntRow, cntCol, "AQ + AP")
                                valTotalH = CalculateTotal(cntRow, cntCol, "AR+AS ")
                                ' Example: totals of 9000 and 2500 write 6500 into column BF.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Val(valTotalG - valTotalH))
                            ' Columns BG and BH get only CheckAmountSalary.
                            Case 58, 59
                                CheckAmountSalary(cntRow, cntCol)
                            ' Column BI is overwritten with the total for "AT + AU", and its
                            ' earlier value is not checked.
                            Case 60
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(CalculateTotal(cntRow, cntCol, "AT + AU"))
                            ' Column BJ is overwritten with the CalculateSubstract result for "BW
                            ' - BY".
                            Case 61
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(CalculateSubstract(cntRow, cntCol, "BW - BY"))
                            Case 62
                                ' Column 63 replaces FirmshipType before any later column uses
                                ' this value. From 2016 on, column 73 replaces it again for
                                ' columns 74 to 79. The status test runs only for years after
                                ' 2015 and ignores case.
                                FirmshipType = AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText
                                ' Example: with VersionText "2016", "non-resident individual" in
                                ' column BK passes because both sides are upper-cased, while
                                ' "Resident" alone fails. With "2015" the cell is neither tested
                                ' nor recoloured.
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    If UCase(FirmshipType) = UCase("Resident Individual") Or UCase(FirmshipType) = UCase("Non-Resident Individual") Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    Else
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70763), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                    End If
                                End If
                            ' Column BL repeats the column BK test with its own message id, 70850.
                            Case 63
                                FirmshipType = AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    If UCase(FirmshipType) = UCase("Resident Individual") Or UCase(FirmshipType) = UCase("Non-Resident Individual") Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    Else
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70850), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                    End If
                                End If
                            ' Column BM. Example for a resident individual with VersionText
                            ' "2016": "3" passes, while "0", "5" and a blank cell fail. For a
                            ' non-resident the cell is not checked at all.
                            Case 64
                                ' touchPINstr is read before the year test, so later columns
                                ' receive it in every year. Val returns a Double, and
                                ' assigning it to an Integer rounds: "2.5" becomes 2 and "3.6"
                                ' becomes 4. For a resident individual only 1 to 4 pass; other
                                ' statuses are not checked.
                                touchPINstr = Val(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        ' Val of an Integer returns the same number, so this test
                                        ' is the 1 to 4 range on the rounded count.
                                        If Val(touchPINstr) > 0 And Val(touchPINstr) < 5 Then
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                        Else
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                            AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70967), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                        End If
                                    End If
                                End If
                            ' Column BN.
                            Case 65
                                ' PINstr keeps this value for case 66, which requires column
                                ' 66 whenever column 65 was not blank. Comparisons against the
                                ' listed texts are exact and case-sensitive.
                                PINstr = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                ' The white reset happens before the year test, so in years up to
                                ' 2015 this cell is set white on every run even though nothing is
                                ' checked.
                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        ' With a count of 0 nothing below runs, so any text in
                                        ' column BN then passes.
                                        If Val(touchPINstr) > 0 Then
                                            ' With a count above 0 the cell must not be blank
                                            ' and must not be one of the three marital status
                                            ' texts. A non-blank value that is not one of the
                                            ' three relief types must also pass
                                            ' IsPlaceholderOrSevenDigits.
                                            If PINstr = "SINGLE" Or PINstr = "MARRIED - Spouse NOT working" Or PINstr = "MARRIED - Spouse working" Then
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70967), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            ElseIf PINstr <> "" Then
                                                ' Non-blank text that is not a marital status is set
                                                ' white here, but the test below can still turn it
                                                ' red.
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                            Else
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(70967), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            End If
                                            If PINstr <> "" Then
                                                ' These comparisons are case-sensitive, so "SPOUSE
                                                ' INDIVIDUAL" is not exempt and goes on to the
                                                ' IsPlaceholderOrSevenDigits test, while "Spouse
                                                ' Individual" is exempt.
                                                If PINstr <> "Single Individual claiming Personal Relief ONLY" Then
                                                    If PINstr <> "Spouse Individual" Then
                                                        If PINstr <> "Disabled Individual" Then
                                                            ' Column BN is not rewritten, so the test receives
                                                            ' UCase of the text as it stands in the cell.
                                                            If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))) Then
                                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(68722), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column BO. Unlike column BN, its white reset happens only inside the
                            ' year test.
                            Case 66
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        If PINstr <> "" Then
                                            ' Column 66 is required only when column 65 held
                                            ' text.
                                            If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71113), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            Else
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column BP, the first entry column that depends on the count from
                            ' column BM being above 1.
                            Case 67
                                PINstr = ""
                                ' PINstr is read before the cell is trimmed and upper-cased
                                ' below. The comparisons therefore use the text as entered,
                                ' while the sheet keeps the upper-case form. A blank cell
                                ' fails once the count from column 64 is above 1; column 69
                                ' needs above 2 and column 71 above 3.
                                PINstr = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        ' The rewrite runs for every resident individual before
                                        ' the count test, so the cell is rewritten even when the
                                        ' count is 0 or 1.
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Trim(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString()).ToUpper())
                                        If Val(touchPINstr) > 1 Then
                                            ' A marital text is never blank, so this block lists
                                            ' the cell only when it is blank. Unlike column BN, a
                                            ' marital text is not itself listed here.
                                            If Not (PINstr = "SINGLE" Or PINstr = "MARRIED - Spouse NOT working" Or PINstr = "MARRIED - Spouse working") Then
                                                If PINstr = "" Then
                                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71168), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                End If
                                            End If
                                            If PINstr <> "" Then
                                                ' Example: an entered "spouse individual" does not
                                                ' equal "Spouse Individual", so it goes on to the
                                                ' IsPlaceholderOrSevenDigits test.
                                                If PINstr <> "Single Individual claiming Personal Relief ONLY" And PINstr <> "Spouse Individual" And PINstr <> "Disabled Individual" Then
                                                    ' The test reads the cell after its rewrite, so it
                                                    ' sees trimmed upper-case text, while PINstr still
                                                    ' holds the text as entered.
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(68722), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                    End If
                                                End If
                                            End If
                                        ElseIf Val(touchPINstr) < 2 And PINstr <> "" Then
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                            AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71168), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                        End If
                                    End If
                                End If
                            ' Column BQ.
                            Case 68
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        ' Column 68 is required only when column 67 held text
                                        ' and the count is above 1.
                                        If PINstr <> "" And Val(touchPINstr) > 1 Then
                                            ' Example: count 2, column BP holding "ABC" and column
                                            ' BQ blank give a 71221 entry. With a count of 1,
                                            ' column BQ is never required.
                                            If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71221), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            Else
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column BR is the third entry column for the column BM count. It
                            ' takes the same steps as column BP, with threshold 2 and message id
                            ' 71276.
                            Case 69
                                PINstr = ""
                                PINstr = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Trim(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString()).ToUpper())
                                        ' Example: a count of 3 requires this column to be filled,
                                        ' while a count of 2 with text here falls to the ElseIf
                                        ' below and is listed.
                                        If Val(touchPINstr) > 2 Then
                                            If Not (PINstr = "SINGLE" Or PINstr = "MARRIED - Spouse NOT working" Or PINstr = "MARRIED - Spouse working") Then
                                                If PINstr = "" Then
                                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71276), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                End If
                                            End If
                                            If PINstr <> "" Then
                                                If PINstr <> "Single Individual claiming Personal Relief ONLY" And PINstr <> "Spouse Individual" And PINstr <> "Disabled Individual" Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(68722), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                    End If
                                                End If
                                            End If
                                        ElseIf Val(touchPINstr) < 3 And PINstr <> "" Then
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                            AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71276), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                        End If
                                    End If
                                End If
                            ' Column BS.
                            Case 70
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        ' Column 70 is required only when column 69 held text
                                        ' and the count is above 2.
                                        If PINstr <> "" And Val(touchPINstr) > 2 Then
                                            If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71329), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            Else
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column BT is the fourth entry column, and it is required only when
                            ' the count is above 3.
                            Case 71
                                PINstr = ""
                                PINstr = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Trim(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString()).ToUpper())
                                        ' With a count of 5 or more, column BM is already red, and
                                        ' this branch still runs and requires column BT.
                                        If Val(touchPINstr) > 3 Then
                                            If Not (PINstr = "SINGLE" Or PINstr = "MARRIED - Spouse NOT working" Or PINstr = "MARRIED - Spouse working") Then
                                                If PINstr = "" Then
                                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                    AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71384), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                End If
                                            End If
                                            If PINstr <> "" Then
                                                If PINstr <> "Single Individual claiming Personal Relief ONLY" And PINstr <> "Spouse Individual" And PINstr <> "Disabled Individual" Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(68722), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                    End If
                                                End If
                                            End If
                                        ElseIf Val(touchPINstr) < 4 And PINstr <> "" Then
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                            AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71384), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                        End If
                                    End If
                                End If
                            ' Column BU.
                            Case 72
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        ' Column 72 is required only when column 71 held text
                                        ' and the count is above 3.
                                        If PINstr <> "" And Val(touchPINstr) > 3 Then
                                            If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71437), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            Else
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column BV. The whole case, including the new value of FirmshipType,
                            ' sits inside the year test, so in years up to 2015 FirmshipType keeps
                            ' column BL's text. No later column uses it in those years.
                            Case 73
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    FirmshipType = ""
                                    ' FirmshipType is read again here, and columns 74 to 79
                                    ' use this value instead of the one from column 63. Like
                                    ' 62 and 63, this test ignores case. Later columns compare
                                    ' UCase(FirmshipType), so they accept any case.
                                    FirmshipType = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                    ' A blank cell and an invalid text share message id 71492.
                                    If (FirmshipType = "") Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71492), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                    ElseIf (UCase(FirmshipType) <> UCase("Resident Individual") And UCase(FirmshipType) <> UCase("Non-Resident Individual")) Then
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71492), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                    Else
                                        ' White is set only when the test passes. In years up to
                                        ' 2015 the cell's fill is not touched.
                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    End If
                                    SheetTrim = ""
                                End If
                            ' Column BW. Example for a resident individual: "0" fails with 71656,
                            ' while "2" passes and makes columns BX and BZ required.
                            Case 74
                                ' Column 74 replaces touchPINstr for columns 75 to 79. The
                                ' same 1-to-4 rule and the same rounding apply as for column
                                ' 64.
                                touchPINstr = Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        If Val(touchPINstr) > 0 And Val(touchPINstr) < 5 Then
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                        Else
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                            AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71656), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                        End If
                                    End If
                                End If
                            ' Column BX.
                            Case 75
                                PINstr = ""
                                ' Column 75 must be filled when the count from column 74 is
                                ' above 0; column 77 needs above 1 and column 79 above 2.
                                ' PINstr is read before the cell is upper-cased, so the
                                ' relief-type comparisons use the text as entered.
                                PINstr = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        ' A count of 0 skips this block, so any text in column BX
                                        ' passes and is neither rewritten nor listed. Unlike
                                        ' columns BZ and CB, there is no branch here for text
                                        ' present with a count that is too low.
                                        If Val(touchPINstr) > 0 Then
                                            If PINstr <> "" Then
                                                ' Unlike columns BP, BR and BT, the rewrite here
                                                ' happens only for non-blank cells that are
                                                ' required.
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Trim(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString()).ToUpper())
                                                If PINstr <> "Single Individual claiming Personal Relief ONLY" And PINstr <> "Spouse Individual" And PINstr <> "Disabled Individual" Then
                                                    ' The test reads the rewritten cell, while the
                                                    ' exemption texts above are compared with the text
                                                    ' as entered.
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71735), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                    End If
                                                End If
                                            Else
                                                ' A required but blank cell is listed with the same
                                                ' message id, 71735, as a format failure. Column BZ
                                                ' also uses 71735 for all its failures.
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71735), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column BY.
                            Case 76
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    ' Column 76 is required whenever column 75 was filled,
                                    ' with no count condition. Column 78 also needs a count
                                    ' above 1.
                                    If UCase(FirmshipType) = UCase("Resident Individual") AndAlso PINstr <> "" Then
                                        ' Example: column BX holds text and the count is 0. Column
                                        ' BY is still required here, because only column BX's text
                                        ' is tested.
                                        If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                            AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71784), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                        Else
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            ' Column BZ is the second entry column for the column BW count.
                            Case 77
                                PINstr = ""
                                PINstr = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        If Val(touchPINstr) > 1 Then
                                            If PINstr <> "" Then
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Trim(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString()).ToUpper())
                                                If PINstr <> "Single Individual claiming Personal Relief ONLY" And PINstr <> "Spouse Individual" And PINstr <> "Disabled Individual" Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71735), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                    End If
                                                End If
                                            Else
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71735), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            End If
                                        ElseIf Val(touchPINstr) < 2 And PINstr <> "" Then
                                            ' Example: a count of 1 and any text in column BZ give
                                            ' a 71735 entry here.
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                            AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71735), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                        End If
                                    End If
                                End If
                            ' Column CA is required only when column BZ held text and the count is
                            ' at least 2.
                            Case 78
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        If PINstr <> "" And Val(touchPINstr) > 1 Then
                                            If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText) = "" Then
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71837), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            Else
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column CB, the last column checked, is the third entry column for
                            ' the column BW count. Every failure path uses message id 71890.
                            Case 79
                                PINstr = ""
                                PINstr = TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText)
                                If CDbl(AppStartup.VersionText) > 2015 Then
                                    AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.White
                                    If UCase(FirmshipType) = UCase("Resident Individual") Then
                                        If Val(touchPINstr) > 2 Then
                                            If PINstr <> "" Then
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).SetValue(Trim(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString()).ToUpper())
                                                If PINstr <> "Single Individual claiming Personal Relief ONLY" And PINstr <> "Spouse Individual" And PINstr <> "Disabled Individual" Then
                                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText))) Then
                                                        AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                        AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, cntCol).DisplayText.ToString(), StringDecoder.ReadString(71890), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                                    End If
                                                End If
                                            Else
                                                AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                                ' Cells(cntRow, 79) is the same cell as
                                                ' Cells(cntRow, cntCol) here, because this case runs
                                                ' only for column 79.
                                                AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, 79).DisplayText.ToString(), StringDecoder.ReadString(71890), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                            End If
                                        ElseIf Val(touchPINstr) < 3 And PINstr <> "" Then
                                            AppStartup.ArchiveSheet.Cells(cntRow, cntCol).FillColor = Color.Red
                                            AddErrorListItem("Main", cntRow + 1, AppStartup.ArchiveSheet.Cells(cntRow, 79).DisplayText.ToString(), StringDecoder.ReadString(71890), AppStartup.ArchiveSheet.Cells(cntRow, cntCol).GetReferenceA1().ToString(), "No data")
                                        End If
                                    End If
                                End If
                        End Select
                    Next
                    ' This counts only rows checked through the last column; the row that ends
                    ' the scan is not counted.
                    _addedRowCount += 1
                End If
            Next
            ' This is reached both after the last row and after a blank row ends the scan.
            AppStartup.CloseWaitMessage()
            ' The completion entry is written only when no exception occurred. A failed run logs
            ' through the Catch instead.
            AppStartup.WriteLog("Verification completed", "Verification Ended", StringDecoder.ReadString(72957))

        Catch ex As Exception
            ' Any exception ends the whole run. Rows already checked keep their colours and
            ' list entries, and later rows are not checked. The wait message is closed on this
            ' path too, so it does not stay open after a failure.
            AppStartup.CloseWaitMessage()
            ' WriteLog receives the exception together with the form's name and this method's
            ' name.
            AppStartup.WriteLog(ex, Me.Name, "verifySalaryNew_2018_Old")
            ' Only the exception message is shown. The method then returns normally to its caller.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

End Class
