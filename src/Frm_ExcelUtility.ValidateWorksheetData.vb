' Checks and normalises the salary rows on the workbook's "Sheet2" inside the form's spreadsheet
' control, marking bad cells red and logging each one through AddErrorListItem. It first reads a
' row-to-number map from column A of "Sheet10", counts the leading filled rows of Sheet2, and may
' call the license check for very large sheets. It then walks each data row column by column,
' recomputes derived amount cells, and collects selected amounts into a DataTable held in
' _deducteeTable. Several AppStartup flags and totals, plus the form fields _differenceAmount,
' _addedRowCount, _lookupMap and _cellText, are written here for use by other code. Sheet2 is
' unprotected for the run and re-protected on every exit path.
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.IO
Imports System.Drawing.Text
Imports DevExpress.Spreadsheet
Imports DevExpress.Data
Imports DevExpress.XtraSpreadsheet
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ValidateWorksheetData()
        Dim strExcelFormula2 As String = ""
        Dim strSalaryType As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim blnSheetOpened As Boolean = False
        Try
            ' Per-run totals are reset so a repeated validation does not add to the previous run.
            ' IsAutoMode, IsVerbose and IsDebugMode are not reset here, so once set by an earlier
            ' run they stay set.
            AppStartup.SheetIndex = 0
            AppStartup.Threshold = 0
            _differenceAmount = 0
            _addedRowCount = 0
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' If this lookup throws, blnSheetOpened is still False, so the Finally block does not
            ' touch the sheet.
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("Sheet2")
            ' Sheet2 is unprotected before any cell is written. It is protected again at the end
            ' of the Else branch below, and in the Finally for the early exits and the Catch.
            blnSheetOpened = True
            If AppStartup.SummarySheet.IsProtected = True Then
                AppStartup.SummarySheet.Unprotect("wbt")
            End If

            Dim xlRange As DevExpress.Spreadsheet.Range
            Dim count As Integer = 0
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets("Sheet10")
            xlRange = AppStartup.ReportSheet.GetDataRange()
            ' The scan bound is the last used row plus 100 rows of slack, but the loop below
            ' normally ends earlier at the first blank cell in column A.
            Dim intMaxRow As Integer = xlRange.BottomRowIndex + 100

            ' _lookupMap is rebuilt on every run. Keys are zero-based row indexes of Sheet10
            ' starting at 3, and values are the integer in column A of that row. Keys cannot
            ' repeat because each row index is added once. A non-numeric column A value makes CInt
            ' throw, which lands in the Catch.
            _lookupMap = New Dictionary(Of Integer, Integer)()
            For xlRow10 As Integer = 3 To intMaxRow
                If AppStartup.ReportSheet.Cells.Item(xlRow10, 0).DisplayText = "" Then Exit For
                _lookupMap.Add(xlRow10, CInt(AppStartup.ReportSheet.Cells.Item(xlRow10, 0).DisplayText))
            Next xlRow10

            xlRange = AppStartup.SummarySheet.GetDataRange()
            AppStartup.ShowWaitMessage("****************Error log for  Quarter Date Format*********************")
            ' The count runs from zero-based row 2 and stops at the first row whose columns 0, 2
            ' and 3 are all blank. For example, data in rows 2 to 9 with row 10 empty gives count
            ' = 8, even if rows further down still have data.
            For i = 2 To xlRange.BottomRowIndex
                If Trim(AppStartup.SummarySheet.Cells.Item(i, 0).DisplayText.ToString) = "" And Trim(AppStartup.SummarySheet.Cells.Item(i, 2).DisplayText.ToString) = "" And Trim(AppStartup.SummarySheet.Cells.Item(i, 3).DisplayText.ToString) = "" Then
                    Exit For
                Else
                    count = count + 1
                End If
            Next

            AppStartup.Total = count 'Excel Contains Data
            intMaxRow = 0
            ' From here intMaxRow is Sheet2's zero-based bottom index, not the counted row total,
            ' so the later loops are bounded by the used range.
            intMaxRow = xlRange.BottomRowIndex
            ' Between 50000 and 100000 rows, processing continues whatever SubmitTdsReturn
            ' returns. Above 100000 with a False result, the method returns here, before any
            ' validation.
            If intMaxRow > 50000 Then
                ' The last character of _exportFilePath and the bottom row index are passed along
                ' with the assessee label and download URL. The result is stored in
                ' AppStartup.IsReady and logged.
                AppStartup.IsReady = LicenseValidator.SubmitTdsReturn(lblAssessName.Text, Strings.Right(_exportFilePath, 1), AppStartup.DownloadUrl, intMaxRow)
                AppStartup.WriteLog("Frm_ExcelUtility", "Check Added Row to Excel : " & AppStartup.IsReady, CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_INCORRECT)
                If AppStartup.IsReady = False Then
                    If intMaxRow > 100000 Then
                        MessageBox.Show("Please add more than 100000 row by manually and refill excel from Re-Fill Excel Button !", "Information")
                        Exit Sub
                    End If
                End If
            End If
            ' Zero-based row 3 is A1 row 4. When column B of that row is blank but the next row
            ' has a value, the cell gets the text "Text" and columns B to F of that row are filled
            ' red. The whole validation branch is then skipped, and the Finally re-protects the
            ' sheet.
            If Trim(AppStartup.SummarySheet.Cells.Item(3, 1).DisplayText.ToString) = "" And Trim(AppStartup.SummarySheet.Cells.Item(4, 1).DisplayText.ToString) <> "" Then
                AppStartup.SummarySheet.Cells.Item(3, 1).Value = "Text"
                For P As Integer = 1 To 5
                    AppStartup.SummarySheet.Cells.Item(3, P).FillColor = System.Drawing.Color.Red
                Next
            Else
                AppStartup.WriteLog("Frm_ExcelUtility", "Start Add Additional Row to Excel  -------------", "ReviseTDSExcel")
                AppStartup.ShowWaitMessage("Adding Default Sample")
                ' The DataTable is only created when the sheet has rows past index 0. When
                ' intMaxRow is 0, the row loop (2 To 0) does not run, so _deducteeTable is never
                ' touched in that case.
                If intMaxRow > 0 Then
                    ' Only some of these columns are filled below: "Arrear amount(Old Regime)"
                    ' from sheet column 7, "Old Deductee" from 8, "Current Salary amount old
                    ' regime" from 9, "New Deductee" from 10, "Salary Type" from 11 and "New
                    ' Regime(T-BT)not paid" from 12. "S.No." and "Old Regime(T-BT)not paid" stay
                    ' DBNull.
                    _deducteeTable = New DataTable
                    Dim dtcSnoPh As DataColumn = _deducteeTable.Columns.Add("S.No.", GetType(Integer))
                    Dim dtcSalaryTypePh As DataColumn = _deducteeTable.Columns.Add("Salary Type", GetType(String))
                    Dim dtcArrearOldRegime As DataColumn = _deducteeTable.Columns.Add("Arrear amount(Old Regime)", GetType(Decimal))
                    Dim dtcOldDeductee As DataColumn = _deducteeTable.Columns.Add("Old Deductee", GetType(Decimal))
                    _deducteeTable.Columns.Add("Current Salary amount old regime", GetType(Decimal))
                    Dim dtcInifileOld As DataColumn = _deducteeTable.Columns.Add("Old Regime(T-BT)not paid", GetType(Decimal))
                    _deducteeTable.Columns.Add("Arrear as per New Regime", GetType(Decimal))
                    Dim dtcNewDeductee As DataColumn = _deducteeTable.Columns.Add("New Deductee", GetType(Decimal))
                    Dim dtcinifileNew As DataColumn = _deducteeTable.Columns.Add("New Regime(T-BT)not paid", GetType(Decimal))
                    ' The quarter-from cell is used as a scratch cell. A formula is written into
                    ' it, copied as a formula into the quarter-to and first-month-end cells
                    ' (relative references shift to each target), then cleared. The A1 row number
                    ' is the row after the zero-based BottomRowIndex, so a bottom index of 120
                    ' addresses A1 row 122, which is zero-based row 121.
                    AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_SALARY_QUARTER_FROM & CStr(intMaxRow + 2)).Formula = "=" & CommonConfig.COL_NAME_SALARY_FIRST_MONTH_END_DATE
                    AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_SALARY_QUARTER_TO & CStr(intMaxRow + 2)).CopyFrom(AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_SALARY_QUARTER_FROM & CStr(intMaxRow + 2)), PasteSpecial.Formulas)
                    AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_SALARY_FIRST_MONTH_END_DATE & CStr(intMaxRow + 2)).CopyFrom(AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_SALARY_QUARTER_FROM & CStr(intMaxRow + 2)), PasteSpecial.Formulas)
                    AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_SALARY_QUARTER_FROM & CStr(intMaxRow + 2)).Clear()
                End If
                ' The three-part format shows positives with thousands separators, negatives with
                ' a leading minus, and zero as a dash. For example, 1234567 shows as 1,234,567,
                ' -500 shows as -500, and 0 shows as "-". DisplayText read from these columns
                ' reflects this format.
                AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_CTC_AMOUNT).NumberFormat = "#,##0;-#,##0;-"
                AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_TDS_DEDUCTED_ARREAR_OLD_REGIME).NumberFormat = "#,##0;-#,##0;-"
                AppStartup.SummarySheet.Range(CommonConfig.COL_NAME_TDS_CURRENT_SALARY_DEDUCTED).NumberFormat = "#,##0;-#,##0;-"
                ' Rows are walked from zero-based index 2 and the loop stops at the first blank
                ' cell in column A. A new DataRow is made for every row, but it is added to the
                ' table only for the three salary types tested below.
                For i = 2 To intMaxRow
                    If Trim(AppStartup.SummarySheet.Cells.Item(i, 0).DisplayText.ToString) = "" Then Exit For
                    Dim row As System.Data.DataRow = _deducteeTable.NewRow
                    AppStartup.ShowWaitMessage("Addition of row in Sample Worksheet row no -" & CStr(intMaxRow) & " - " & CStr(_addedRowCount))
                    ' Column 21 holds the row's salary type. It decides which checks run and which
                    ' fill colours are applied in case 21.
                    strSalaryType = AppStartup.SummarySheet.Cells.Item(i, 21).DisplayText.ToString()
                    ' These three flags are sticky: each turns on at the first matching row and is
                    ' never turned off in this method. A row of the quarter new-regime type also
                    ' forces IsVerbose on.
                    If AppStartup.IsAutoMode = False Then
                        If UCase(Trim(strSalaryType)) = UCase(CommonConfig.PH_SALARY_TYPE_ARREARS_PAID) Then
                            AppStartup.IsAutoMode = True
                        End If
                    End If
                    If AppStartup.IsVerbose = False Then
                        If UCase(Trim(strSalaryType)) = UCase(CommonConfig.MONTHLY_SALARY_TYPE_ARREARS_OLD_REGIME_OPTED) Then
                            AppStartup.IsVerbose = True
                        End If
                    End If
                    If AppStartup.IsDebugMode = False Then
                        If UCase(Trim(strSalaryType)) = UCase(CommonConfig.QUARTER_SALARY_TYPE_ARREARS_NEW_REGIME_OPTED) Then
                            AppStartup.IsDebugMode = True
                            AppStartup.IsVerbose = True
                        End If
                    End If

                    ' Rows whose type matches none of the three constants skip all column checks.
                    ' They are not counted in _addedRowCount and not added to the table. The two
                    ' non-PH constants are compared to the upper-cased, trimmed cell text without
                    ' upper-casing the constants themselves.
                    If UCase(Trim(strSalaryType)) = CommonConfig.QUARTER_SALARY_TYPE_ARREARS_NEW_REGIME_OPTED Or UCase(Trim(strSalaryType)) = CommonConfig.MONTHLY_SALARY_TYPE_ARREARS_OLD_REGIME_OPTED Or UCase(Trim(strSalaryType)) = UCase(CommonConfig.PH_SALARY_TYPE_ARREARS_PAID) Then
                        ' Order matters: cases 7 to 9 default blanks to "0" before cases 10 and 12
                        ' sum those columns, and case 13 reads column 10 after case 10 has
                        ' rewritten it. Columns 0, 1 and 16 to 20 have no checks.
                        For j = 0 To 21
                            Select Case j
                                Case 2
                                    If UCase(Trim(strSalaryType)) = CommonConfig.MONTHLY_SALARY_TYPE_ARREARS_OLD_REGIME_OPTED Or UCase(Trim(strSalaryType)) = UCase(CommonConfig.PH_SALARY_TYPE_ARREARS_PAID) Then
                                        ' CheckPanRefSalary runs only for the monthly old-regime
                                        ' and PH arrears-paid types, not for the quarter
                                        ' new-regime type.
                                        CheckPanRefSalary(i, j)
                                    End If
                                Case 3
                                    ' When the current fill's known-colour name equals the
                                    ' configured white name, the fill is set to White again before
                                    ' the check below may turn it red.
                                    If AppStartup.SummarySheet.Cells.Item(i, j).FillColor.ToKnownColor.ToString.ToUpper = CommonConfig.EXCEL_COLOR_WHITE Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.White
                                    End If
                                    ' The upper-cased cell text must pass
                                    ' IsPlaceholderOrSevenDigits. Otherwise the cell is marked red
                                    ' and logged with the one-based row number (i + 1) and its A1
                                    ' reference.
                                    If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText))) Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                        Call AddErrorListItem("Sheet2" _
                                                              , i + 1 _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString _
                                                              , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_INCORRECT _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                              , CommonConfig.COL_NAME_PAN)
                                    End If
                                    If UCase(Trim(strSalaryType)) = UCase(CommonConfig.PH_SALARY_TYPE_ARREARS_PAID) Then
                                        ' For PH arrears-paid rows, a value above 1 in column 50
                                        ' sets flgExceedPAN and marks this column-3 cell red again
                                        ' with a second log entry. So one cell can produce two log
                                        ' entries in the same pass.
                                        If Val(Trim(AppStartup.SummarySheet.Cells.Item(i, 50).DisplayText.ToString)) > 1 Then
                                            flgExceedPAN = True
                                            AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                            Call AddErrorListItem("Sheet2" _
                                                                  , i + 1 _
                                                                  , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString _
                                                                  , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_INCORRECT _
                                                                  , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                                  , CommonConfig.COL_NAME_PAN)
                                        End If
                                    End If
                                Case 4
                                    ' The text is flagged when it is empty or longer than 75
                                    ' characters. A 75-character value passes, and a 76-character
                                    ' value fails.
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText) = "" Or TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText).Length > 75 Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                        Call AddErrorListItem("Sheet2" _
                                                              , i + 1 _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString _
                                                              , "Incorrect length" _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                              , CommonConfig.COL_NAME_PAN)
                                    End If
                                Case 5
                                    If AppStartup.SummarySheet.Cells.Item(i, j).FillColor.ToKnownColor.ToString.ToUpper = CommonConfig.EXCEL_COLOR_WHITE Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.White
                                    End If
                                    ' The white-fill reset runs first, so CheckQuarterDate sees
                                    ' the normalised fill.
                                    Call CheckQuarterDate(i, j)
                                Case 6
                                    ' An empty cell is logged as empty, and CheckAmount still runs
                                    ' on it afterwards.
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText) = "" Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                        Call AddErrorListItem("Sheet2" _
                                                              , i + 1 _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString _
                                                              , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_EMPTY _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                              , CommonConfig.COL_NAME_PAN)
                                    End If
                                    ' Only non-negative parsed amounts are added to
                                    ' AppStartup.Threshold. For example, rows with 1000, -200 and
                                    ' 300 give a Threshold of 1300.
                                    If TextHelper.ParseAmount(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText) >= 0 Then
                                        AppStartup.Threshold = AppStartup.Threshold + TextHelper.ParseAmount(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText)
                                    End If
                                    Call CheckAmount(i, j)
                                Case 7
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText) = "" Then
                                        ' Blank amounts become "0" before CheckAmount runs and
                                        ' before the value is stored in the DataRow, so DataRow
                                        ' conversion never sees an empty string from these three
                                        ' columns. Case 10 and case 12 also rely on these
                                        ' defaults.
                                        AppStartup.SummarySheet.Cells.Item(i, j).SetValue("0")
                                    End If
                                    Call CheckAmount(i, j)
                                    row.Item("Arrear amount(Old Regime)") = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText)
                                Case 8
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText) = "" Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).SetValue("0")
                                    End If
                                    Call CheckAmount(i, j)
                                    row.Item("Old Deductee") = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText)
                                Case 9
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText) = "" Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).SetValue("0")
                                    End If
                                    Call CheckAmount(i, j)
                                    row.Item("Current Salary amount old regime") = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText)
                                Case 10
                                    If TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText) = "" Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).SetValue("0")
                                    End If
                                    ' Any existing content of column 10 is replaced by the sum of
                                    ' columns 7, 8 and 9. For example, 100, 50 and a blank (now
                                    ' "0") give 150, and _differenceAmount grows by 150. Val reads
                                    ' only the leading numeric part of each string.
                                    AppStartup.SummarySheet.Cells.Item(i, j).SetValue(Val(TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, 7).DisplayText)) + Val(TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, 8).DisplayText)) + Val(TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, 9).DisplayText)))
                                    _differenceAmount = _differenceAmount + Val(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString)
                                    row.Item("New Deductee") = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText)
                                Case 11
                                    If AppStartup.SummarySheet.Cells.Item(i, j).FillColor.ToKnownColor.ToString.ToUpper = CommonConfig.EXCEL_COLOR_WHITE Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.White
                                    End If
                                    If IsFlaggedCell(i, j) = False Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                        Call AddErrorListItem("Sheet2" _
                                                              , i + 1 _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString _
                                                              , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_INCORRECT _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                              , CommonConfig.COL_NAME_PAN)

                                    End If
                                    ' The row's "Salary Type" field gets the numeric value of
                                    ' column 11, converted back to text, not the salary type from
                                    ' column 21.
                                    row.Item("Salary Type") = TextHelper.ToText(Val(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText))
                                Case 12
                                    Call CheckAmount(i, j)
                                    ' CheckAmount runs on the old content before column 12 is
                                    ' overwritten with the same 7+8+9 sum used for column 10.
                                    ' ColorCellsByValue then runs on the new value.
                                    AppStartup.SummarySheet.Cells.Item(i, j).SetValue(Val(TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, 7).DisplayText)) + Val(TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, 8).DisplayText)) + Val(TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, 9).DisplayText)))
                                    Call ColorCellsByValue(i, j)
                                    row.Item("New Regime(T-BT)not paid") = TextHelper.NormalizeValue(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText)
                                Case 13
                                    If AppStartup.SummarySheet.Cells.Item(i, j).FillColor.ToKnownColor.ToString.ToUpper = CommonConfig.EXCEL_COLOR_WHITE Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.White
                                    End If
                                    ' Val returns 0 for blank or non-numeric text. So when column
                                    ' 10 is positive, an empty column 13 is flagged here. When
                                    ' column 10 is 0 and the type is not the monthly old-regime
                                    ' type, column 13 is cleared. When column 10 is positive and
                                    ' the type differs from PH_SALARY_PAID, CheckQTRDateDeductee
                                    ' runs. Because this is an If/ElseIf chain, a positive column
                                    ' 10 with a zero column 13 is reported here and does not reach
                                    ' CheckQTRDateDeductee.
                                    If Val(AppStartup.SummarySheet.Cells.Item(i, 10).DisplayText.ToString) > 0 And Val(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString) = 0 Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                        Call AddErrorListItem("Sheet2" _
                                                              , i + 1 _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString _
                                                              , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_INCORRECT _
                                                              , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                              , CommonConfig.COL_NAME_PAN)

                                    ElseIf Val(AppStartup.SummarySheet.Cells.Item(i, 10).DisplayText.ToString) = 0 And UCase(Trim(strSalaryType)) <> CommonConfig.MONTHLY_SALARY_TYPE_ARREARS_OLD_REGIME_OPTED Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).SetValue("")
                                    ElseIf Val(AppStartup.SummarySheet.Cells.Item(i, 10).DisplayText.ToString) > 0 And UCase(Trim(strSalaryType)) <> CommonConfig.PH_SALARY_TYPE_SALARY_PAID Then
                                        CheckQTRDateDeductee(i, j)
                                    End If
                                Case 14
                                    If AppStartup.SummarySheet.Cells.Item(i, j).FillColor.ToKnownColor.ToString.ToUpper = CommonConfig.EXCEL_COLOR_WHITE Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.White
                                    End If
                                    ' When column 7 is positive, an empty column 14 is flagged.
                                    ' When column 7 is zero or blank, an empty column 14 on a
                                    ' monthly old-regime row is filled from LookupRelatedValue
                                    ' instead. The result is stored as the cell value, not as a
                                    ' formula.
                                    If Val(AppStartup.SummarySheet.Cells.Item(i, 7).DisplayText.ToString) > 0 Then
                                        If AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString = "" Then
                                            AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                            Call AddErrorListItem("Sheet2" _
                                                                  , i + 1 _
                                                                  , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString _
                                                                  , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_EMPTY _
                                                                  , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                                  , CommonConfig.COL_NAME_PAN)

                                        End If
                                    ElseIf AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString = "" And UCase(Trim(strSalaryType)) = CommonConfig.MONTHLY_SALARY_TYPE_ARREARS_OLD_REGIME_OPTED Then
                                        strExcelFormula2 = LookupRelatedValue(i, j)
                                        AppStartup.SummarySheet.Cells.Item(i, j).SetValue(strExcelFormula2)
                                    End If
                                Case 15
                                    Dim strPanRefSalary As String = TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, 0).DisplayText)
                                    Dim strPANData As String = TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, 3).DisplayText)
                                    ' _cellText is a form-level field and is overwritten on each
                                    ' row before it is compared below.
                                    _cellText = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(i, j).DisplayText))
                                    ' For quarter new-regime rows, column 49 is cleared on every
                                    ' pass, whatever column 15 holds.
                                    If UCase(Trim(strSalaryType)) = CommonConfig.QUARTER_SALARY_TYPE_ARREARS_NEW_REGIME_OPTED Then
                                        AppStartup.SummarySheet.Cells.Item(i, 49).SetValue("")
                                    End If
                                    If AppStartup.SummarySheet.Cells.Item(i, j).FillColor.ToKnownColor.ToString.ToUpper = CommonConfig.EXCEL_COLOR_WHITE Then
                                        AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.White
                                    End If
                                    ' CDbl throws if VersionText is not numeric, and the Catch
                                    ' handles it. Above the threshold, the allowed column-15
                                    ' values depend on column 3. Rows whose column 3 matches one
                                    ' of the three section constants must hold exactly
                                    ' ER_SECTION_RECOVERY_CTC. Other rows may leave column 15
                                    ' empty or use one of two other constants. At or below the
                                    ' threshold, an empty value or any of three constants is
                                    ' accepted.
                                    If CDbl(AppStartup.VersionText) > 2009 Then
                                        If strPANData = CommonConfig.ER_SECTION_ARREAR_PAID_AGAINST_F_Y Or strPANData = CommonConfig.ER_SECTION_SALARY_PAID_AGAINST_F_Y Or strPANData = CommonConfig.ER_SECTION_MONTHLY_ARREARS Then
                                            ' An empty cell is flagged here. The next check only
                                            ' looks at non-empty text, so each cell gets at most
                                            ' one log entry in this branch.
                                            If _cellText = "" Then
                                                AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                                Call AddErrorListItem("Sheet2" _
                                                                      , i + 1 _
                                                    , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString() _
                                                    , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_EMPTY_CIT_DECL _
                                                    , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                                      , CommonConfig.COL_NAME_PAN)
                                            End If
                                            If Not _cellText = "" Then
                                                If Not _cellText = CommonConfig.ER_SECTION_RECOVERY_CTC Then
                                                    AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                                    Call AddErrorListItem("Sheet2" _
                                                                          , i + 1 _
                                                        , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString _
                                                        , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_EMPTY_CIT_DECL _
                                                        , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                        , CommonConfig.COL_NAME_PAN)
                                                End If
                                            End If
                                        ElseIf Not _cellText = "" Then
                                            If Not (_cellText = CommonConfig.ER_SECTION_INCOME_SUBMITTED_BY_EMPLOYEE Or _cellText = CommonConfig.ER_SECTION_SALARY_PAID_AGAINST_F_Y) Then
                                                AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                                Call AddErrorListItem("Sheet2" _
                                                                      , i + 1 _
                                                    , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString() _
                                                    , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_EMPTY_CIT_DECL _
                                                    , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                                      , CommonConfig.COL_NAME_PAN)
                                            End If
                                        End If
                                    ElseIf Not _cellText = "" Then
                                        If Not (_cellText = CommonConfig.ER_SECTION_INCOME_SUBMITTED_BY_EMPLOYEE Or _cellText = CommonConfig.ER_SECTION_SALARY_PAID_AGAINST_F_Y Or _cellText = CommonConfig.ER_SECTION_RECOVERY_CTC) Then
                                            AppStartup.SummarySheet.Cells.Item(i, j).FillColor = Color.Red
                                            Call AddErrorListItem("Sheet2" _
                                                                  , i + 1 _
                                                , AppStartup.SummarySheet.Cells.Item(i, j).DisplayText.ToString() _
                                                , CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_EMPTY_CIT_DECL _
                                                , AppStartup.SummarySheet.Cells.Item(i, j).GetReferenceA1.ToString _
                                                                  , CommonConfig.COL_NAME_PAN)
                                        End If
                                    End If
                                Case 21
                                    strSalaryType = AppStartup.SummarySheet.Cells.Item(i, 21).DisplayText.ToString()
                                    ' The A1 row is i + 1. For example, i = 5 gives "M6:P6" for
                                    ' strRange2. strRange1 starts at the column named by the
                                    ' ER_SECTION_INCOME_SUBMITTED_BY_EMPLOYEE constant and ends at
                                    ' K, or at P for the "Salary" type.
                                    Dim strRange1 As String = CommonConfig.ER_SECTION_INCOME_SUBMITTED_BY_EMPLOYEE & CStr(i + 1) & ":K" & CStr(i + 1)
                                    Dim strRange2 As String = "M" & CStr(i + 1) & ":P" & CStr(i + 1)
                                    ' The type is re-read from column 21 and compared trimmed and
                                    ' case-insensitively. "Arrears" colours two ranges yellow,
                                    ' "Salary" colours one wider range light green, and
                                    ' "Installment" colours Q to T yellow. Any other text leaves
                                    ' the colours as they are.
                                    If strSalaryType.Trim.ToUpper = "Arrears".ToUpper Then
                                        AppStartup.SummarySheet.Range(strRange1).FillColor = Color.Yellow
                                        AppStartup.SummarySheet.Range(strRange2).FillColor = Color.Yellow
                                    ElseIf strSalaryType.Trim.ToUpper = "Salary".ToUpper Then
                                        strRange1 = CommonConfig.ER_SECTION_INCOME_SUBMITTED_BY_EMPLOYEE & CStr(i + 1) & ":P" & CStr(i + 1)
                                        AppStartup.SummarySheet.Range(strRange1).FillColor = Color.LightGreen
                                    ElseIf strSalaryType.Trim.ToUpper = "Installment".ToUpper Then
                                        Dim strRange3 As String = "Q" & CStr(i + 1) & ":T" & CStr(i + 1)
                                        AppStartup.SummarySheet.Range(strRange3).FillColor = Color.Yellow
                                    End If
                                Case 0
                                Case 1
                            End Select
                        Next j

                        ' _addedRowCount counts only rows of the three processed types. It also
                        ' feeds the progress message shown at the start of each row.
                        _addedRowCount = _addedRowCount + 1
                        _deducteeTable.Rows.Add(row)
                    End If
                Next
                'Commit Added Row
                If intMaxRow > 0 Then _deducteeTable.AcceptChanges()

                ' On the normal path the sheet is re-protected here, with only objects and
                ' scenarios left editable, so the Finally check finds it protected and does
                ' nothing more.
                If AppStartup.SummarySheet.IsProtected = False Then
                    AppStartup.SummarySheet.Protect("wbt", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                End If
                AppStartup.WriteLog("Completed Revising excel file for Salary Sheet. ", "Start Add Additional Row to Excel  -------------", CommonConfig.STR_ERROR_LOG_FILE_DESCRIPTION_INCORRECT)
            End If
        Catch ex As Exception
            ' The wait message is closed before the message box so the box is not covered. The
            ' exception is logged under the form name before its message is shown.
            AppStartup.CloseWaitMessage()
            Call AppStartup.WriteLog(ex, Me.Name, "ReviseTDSExcel")
            MsgBox(ex.Message.ToString)
        Finally
            ' The AndAlso short-circuit means the sheet is only read when the Sheet2 lookup
            ' succeeded, so a failure before that point leaves protection alone. This block also
            ' runs after the Exit Sub in the row-limit check.
            If blnSheetOpened AndAlso AppStartup.SummarySheet.IsProtected = False Then
                AppStartup.SummarySheet.Protect("wbt", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
            End If
        End Try
    End Sub
End Class
