' Builds the form's in-memory salary list from an archive worksheet. ImportSalaryRows resets the
' _rows array and the RecordIndex counter, looks up the archive sheet into the shared
' AppStartup.ArchiveSheet and records its last row in LastRow. It then walks the sheet row by row
' and copies each accepted row into one array entry, reading cells by fixed column index and
' adding a few totals with Val. Rows stop at the first blank value in column 3, and rows are
' accepted by the text in column 92. The wait message is closed on both the success and the
' failure path.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills _rows from the archive sheet, one entry per accepted data row, reading cells by fixed
    ''' zero-based column index. Any exception stops the import at the failing row, leaves the
    ''' entries already read in _rows and is passed on to the caller.
    ''' </summary>
    Private Sub ImportSalaryRows()
        ' The Try covers the reset as well as the loop, so a failure at any step reaches the same
        ' Catch, which closes the wait message.
        Try

            ' RecordIndex serves as both the next free slot in _rows and the count of filled
            ' entries. After N accepted rows it equals N.
            RecordIndex = 0.0
            ' This resets _rows to a single empty element, so earlier imports leave nothing
            ' behind. If no row is accepted, the array still holds this one default entry while
            ' RecordIndex stays 0, so callers should treat RecordIndex as the count rather than
            ' the array length.
            ReDim _rows(CInt(RecordIndex))

            ' Runs before the sheet is opened, so it happens on every import, including one that
            ' later fails.
            InitiateSalaryType()

            ' Every cell read below goes through the shared AppStartup.ArchiveSheet, so this
            ' lookup must come before the loop. The sheet name is a decoded string.
            AppStartup.ArchiveSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29630))


            Dim rowCount As Integer
            ' BottomRowIndex is the zero-based index of the last row in the sheet's data range.
            ' The loop below includes it as its upper bound.
            rowCount = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex
            ' The bottom index is copied to the form-level LastRow so it is still available after
            ' this method returns.
            LastRow = rowCount

            ' The log entry is written once, before any row is read.
            AppStartup.WriteLog(StringDecoder.ReadString(69328), StringDecoder.ReadString(51845), StringDecoder.ReadString(69403))

            Dim sheetRow As Integer
            ' Starting at 2 skips the first two sheet rows.
            For sheetRow = 2 To rowCount
                ' The import ends at the first row whose column 3 (read into Pan below) is blank
                ' after trimming. Filled rows further down are never read, and the rows before it
                ' stay imported.
                If Trim(AppStartup.ArchiveSheet.Cells(sheetRow, 3).DisplayText.ToString) = "" Then Exit For

                ' A row is accepted only when the text in column 92 matches one of three decoded
                ' values. Rejected rows use no slot and do not advance RecordIndex.
                If AppStartup.ArchiveSheet.Cells(sheetRow, 92).DisplayText.ToUpper = StringDecoder.ReadString(28199).ToUpper Or AppStartup.ArchiveSheet.Cells(sheetRow, 92).DisplayText.ToUpper = StringDecoder.ReadString(50190) Or AppStartup.ArchiveSheet.Cells(sheetRow, 92).DisplayText.ToUpper = StringDecoder.ReadString(60194).ToUpper Then

                    ' This grows the array to RecordIndex + 1 elements and keeps the earlier
                    ' entries. On the first accepted row RecordIndex is 0, so the single element
                    ' from the reset is reused.
                    ReDim Preserve _rows(CInt(RecordIndex))
                    ' Columns 0 to 6 hold the identity fields and are copied as display text,
                    ' without conversion.
                    _rows(RecordIndex).SrlNoEmpl = AppStartup.ArchiveSheet.Cells(sheetRow, 0).DisplayText.ToString
                    _rows(RecordIndex).CustID = AppStartup.ArchiveSheet.Cells(sheetRow, 1).DisplayText.ToString
                    _rows(RecordIndex).Empl_Name = AppStartup.ArchiveSheet.Cells(sheetRow, 2).DisplayText.ToString
                    _rows(RecordIndex).Pan = AppStartup.ArchiveSheet.Cells(sheetRow, 3).DisplayText.ToString
                    _rows(RecordIndex).EmpID = AppStartup.ArchiveSheet.Cells(sheetRow, 4).DisplayText.ToString
                    _rows(RecordIndex).ActiveDate = AppStartup.ArchiveSheet.Cells(sheetRow, 5).DisplayText.ToString
                    _rows(RecordIndex).BankCode = AppStartup.ArchiveSheet.Cells(sheetRow, 6).DisplayText.ToString

                    _rows(RecordIndex).Oth_Ded_1 = AppStartup.ArchiveSheet.Cells(sheetRow, 7).DisplayText.ToString
                    _rows(RecordIndex).Oth_Ded_2 = AppStartup.ArchiveSheet.Cells(sheetRow, 8).DisplayText.ToString
                    _rows(RecordIndex).Oth_Ded_3 = AppStartup.ArchiveSheet.Cells(sheetRow, 9).DisplayText.ToString

                    ' Val turns each text into a number: blank or non-numeric text gives 0, and
                    ' parsing stops at the first character that is not part of a number. For
                    ' example "100", "" and "25.5" give 125.5, while "1,200" counts only as 1.
                    _rows(RecordIndex).Total_Oth_Ded = Val(_rows(RecordIndex).Oth_Ded_1) + Val(_rows(RecordIndex).Oth_Ded_2) + Val(_rows(RecordIndex).Oth_Ded_3) 'Total_Oth_Ded

                    ' OT_Bonus is read from column 10, and Total_Bonus below adds it to Bonus.
                    _rows(RecordIndex).OT_Bonus = AppStartup.ArchiveSheet.Cells(sheetRow, 10).DisplayText.ToString

                    ' Column 12 is not read.
                    _rows(RecordIndex).Bonus = AppStartup.ArchiveSheet.Cells(sheetRow, 11).DisplayText.ToString
                    ' This follows the same Val rule. For example, an OT_Bonus of "500" and a
                    ' Bonus of "1500" give 2000.
                    _rows(RecordIndex).Total_Bonus = Val(_rows(RecordIndex).OT_Bonus) + Val(_rows(RecordIndex).Bonus)

                    ' PF and VPF come from columns 13 and 14, right after the column that is
                    ' skipped.
                    _rows(RecordIndex).PF = AppStartup.ArchiveSheet.Cells(sheetRow, 13).DisplayText.ToString
                    _rows(RecordIndex).VPF = AppStartup.ArchiveSheet.Cells(sheetRow, 14).DisplayText.ToString

                    _rows(RecordIndex).DA = AppStartup.ArchiveSheet.Cells(sheetRow, 15).DisplayText.ToString
                    _rows(RecordIndex).HRA = AppStartup.ArchiveSheet.Cells(sheetRow, 16).DisplayText.ToString
                    _rows(RecordIndex).Food = AppStartup.ArchiveSheet.Cells(sheetRow, 17).DisplayText.ToString
                    _rows(RecordIndex).Children_Education = AppStartup.ArchiveSheet.Cells(sheetRow, 18).DisplayText.ToString
                    _rows(RecordIndex).Hostel_Exp = AppStartup.ArchiveSheet.Cells(sheetRow, 19).DisplayText.ToString
                    _rows(RecordIndex).Washing_Exp = AppStartup.ArchiveSheet.Cells(sheetRow, 20).DisplayText.ToString
                    _rows(RecordIndex).Food_Allow = AppStartup.ArchiveSheet.Cells(sheetRow, 21).DisplayText.ToString
                    _rows(RecordIndex).Medical_Allow = AppStartup.ArchiveSheet.Cells(sheetRow, 22).DisplayText.ToString
                    ' The total covers only Washing_Exp, Food_Allow and Medical_Allow (columns 20
                    ' to 22). DA, HRA, Food, Children_Education and Hostel_Exp are stored but not
                    ' added. For example "200", "300" and "" give 500.
                    _rows(RecordIndex).Total_Fill_4_PF = Val(_rows(RecordIndex).Washing_Exp) + Val(_rows(RecordIndex).Food_Allow) + Val(_rows(RecordIndex).Medical_Allow)

                    ' Washing_Allow in column 23 is a separate field from Washing_Exp and is not
                    ' part of the total above.
                    _rows(RecordIndex).Washing_Allow = AppStartup.ArchiveSheet.Cells(sheetRow, 23).DisplayText.ToString
                    _rows(RecordIndex).Incentive = AppStartup.ArchiveSheet.Cells(sheetRow, 24).DisplayText.ToString
                    _rows(RecordIndex).EPF_Arrear = AppStartup.ArchiveSheet.Cells(sheetRow, 25).DisplayText.ToString
                    _rows(RecordIndex).Leave_Encash = AppStartup.ArchiveSheet.Cells(sheetRow, 26).DisplayText.ToString
                    _rows(RecordIndex).Gratuity = AppStartup.ArchiveSheet.Cells(sheetRow, 27).DisplayText.ToString
                    _rows(RecordIndex).Leave_with_Salary = AppStartup.ArchiveSheet.Cells(sheetRow, 28).DisplayText.ToString
                    _rows(RecordIndex).MonthlyEmerAllowance = AppStartup.ArchiveSheet.Cells(sheetRow, 29).DisplayText.ToString
                    _rows(RecordIndex).Travelling_Concession = AppStartup.ArchiveSheet.Cells(sheetRow, 30).DisplayText.ToString

                    _rows(RecordIndex).Interest_on_HL = AppStartup.ArchiveSheet.Cells(sheetRow, 31).DisplayText.ToString
                    _rows(RecordIndex).Maintenance_of_Family = AppStartup.ArchiveSheet.Cells(sheetRow, 32).DisplayText.ToString
                    _rows(RecordIndex).Educational_Expenses = AppStartup.ArchiveSheet.Cells(sheetRow, 33).DisplayText.ToString
                    _rows(RecordIndex).Interest_on_Edu_Loan = AppStartup.ArchiveSheet.Cells(sheetRow, 34).DisplayText.ToString
                    _rows(RecordIndex).Arrear_Salary = AppStartup.ArchiveSheet.Cells(sheetRow, 35).DisplayText.ToString
                    _rows(RecordIndex).Salary_Enhancement_Advance = AppStartup.ArchiveSheet.Cells(sheetRow, 36).DisplayText.ToString
                    _rows(RecordIndex).House_Rent_Advance = AppStartup.ArchiveSheet.Cells(sheetRow, 37).DisplayText.ToString
                    _rows(RecordIndex).Outstanding_Festival_Advance = AppStartup.ArchiveSheet.Cells(sheetRow, 38).DisplayText.ToString
                    _rows(RecordIndex).Bonus_Advance = AppStartup.ArchiveSheet.Cells(sheetRow, 39).DisplayText.ToString
                    _rows(RecordIndex).Soft_fr_QuestionPaper_Advance = AppStartup.ArchiveSheet.Cells(sheetRow, 40).DisplayText.ToString
                    _rows(RecordIndex).Fix_Adv_income_loss = AppStartup.ArchiveSheet.Cells(sheetRow, 41).DisplayText.ToString
                    _rows(RecordIndex).House_Tax = AppStartup.ArchiveSheet.Cells(sheetRow, 42).DisplayText.ToString
                    _rows(RecordIndex).Other_Benefits = AppStartup.ArchiveSheet.Cells(sheetRow, 43).DisplayText.ToString
                    _rows(RecordIndex).TDS_of_Prev_kst = AppStartup.ArchiveSheet.Cells(sheetRow, 44).DisplayText.ToString
                    _rows(RecordIndex).Other_Salaries = AppStartup.ArchiveSheet.Cells(sheetRow, 45).DisplayText.ToString
                    _rows(RecordIndex).Employer_PF = AppStartup.ArchiveSheet.Cells(sheetRow, 46).DisplayText.ToString
                    _rows(RecordIndex).Basic_Pension = AppStartup.ArchiveSheet.Cells(sheetRow, 47).DisplayText.ToString

                    _rows(RecordIndex).PF_Interest = AppStartup.ArchiveSheet.Cells(sheetRow, 48).DisplayText.ToString
                    _rows(RecordIndex).Oth_Income = AppStartup.ArchiveSheet.Cells(sheetRow, 49).DisplayText.ToString
                    _rows(RecordIndex).Gr_Tot_Income = AppStartup.ArchiveSheet.Cells(sheetRow, 50).DisplayText.ToString

                    _rows(RecordIndex).Inc_fm_House_Property = AppStartup.ArchiveSheet.Cells(sheetRow, 51).DisplayText.ToString
                    _rows(RecordIndex).Arrear_House_Property = AppStartup.ArchiveSheet.Cells(sheetRow, 52).DisplayText.ToString
                    _rows(RecordIndex).Tot_Inc_House_Property = AppStartup.ArchiveSheet.Cells(sheetRow, 53).DisplayText.ToString
                    _rows(RecordIndex).Inc_fm_Other_Sources = AppStartup.ArchiveSheet.Cells(sheetRow, 54).DisplayText.ToString
                    _rows(RecordIndex).Inc_Capital_Gain_Short_Term = AppStartup.ArchiveSheet.Cells(sheetRow, 55).DisplayText.ToString
                    _rows(RecordIndex).Inc_Capital_Gain_Long_Term = AppStartup.ArchiveSheet.Cells(sheetRow, 56).DisplayText.ToString
                    _rows(RecordIndex).Long_Term_15_Tax = AppStartup.ArchiveSheet.Cells(sheetRow, 57).DisplayText.ToString
                    _rows(RecordIndex).Long_Term_with_tenPercentage = AppStartup.ArchiveSheet.Cells(sheetRow, 58).DisplayText.ToString
                    _rows(RecordIndex).Long_Term_with_twentyPercentage = AppStartup.ArchiveSheet.Cells(sheetRow, 59).DisplayText.ToString
                    _rows(RecordIndex).Income_Fm_Win_Race_Horse = AppStartup.ArchiveSheet.Cells(sheetRow, 60).DisplayText.ToString
                    _rows(RecordIndex).Total_Income_Assessed = AppStartup.ArchiveSheet.Cells(sheetRow, 61).DisplayText.ToString

                    _rows(RecordIndex).PT = AppStartup.ArchiveSheet.Cells(sheetRow, 62).DisplayText.ToString

                    If _rows(RecordIndex).PT = "" Then _rows(RecordIndex).PT = StringDecoder.ReadString(955)

                    _rows(RecordIndex).Tax_Exemptempl_House_Property = AppStartup.ArchiveSheet.Cells(sheetRow, 63).DisplayText.ToString

                    If _rows(RecordIndex).Tax_Exemptempl_House_Property = "" Then _rows(RecordIndex).Tax_Exemptempl_House_Property = StringDecoder.ReadString(955)

                    ' The flag cell is stored through Val, so any text becomes a number. For
                    ' example "", "0" and "abc" all become 0.
                    _rows(RecordIndex).Flat_Rebate_Areasoth_Order = Val(AppStartup.ArchiveSheet.Cells(sheetRow, 64).DisplayText.ToString())
                    ' Only a value above 0 makes columns 65 to 72 count. For example "1" reads
                    ' them, while "0" ignores them even when they are filled in.
                    If Val(_rows(RecordIndex).Flat_Rebate_Areasoth_Order) > 0 Then

                        _rows(RecordIndex).Flat_Rebate_Areasoth_Order_OrdNo = AppStartup.ArchiveSheet.Cells(sheetRow, 65).DisplayText.ToString
                        _rows(RecordIndex).Flat_Rebate_Areasoth_Order_OrdDt = AppStartup.ArchiveSheet.Cells(sheetRow, 66).DisplayText.ToString
                        _rows(RecordIndex).EDU_CESS_IT = AppStartup.ArchiveSheet.Cells(sheetRow, 67).DisplayText.ToString
                        _rows(RecordIndex).SH_EDU_CESS_IT = AppStartup.ArchiveSheet.Cells(sheetRow, 68).DisplayText.ToString
                        _rows(RecordIndex).EDU_CESS_DA = AppStartup.ArchiveSheet.Cells(sheetRow, 69).DisplayText.ToString
                        _rows(RecordIndex).SH_EDU_CESS_DA = AppStartup.ArchiveSheet.Cells(sheetRow, 70).DisplayText.ToString
                        _rows(RecordIndex).CST_IT = AppStartup.ArchiveSheet.Cells(sheetRow, 71).DisplayText.ToString
                        _rows(RecordIndex).CST_DA = AppStartup.ArchiveSheet.Cells(sheetRow, 72).DisplayText.ToString
                    Else
                        ' When the flag is not positive, all eight fields are set to empty strings
                        ' explicitly rather than left at whatever the new element held.
                        _rows(RecordIndex).Flat_Rebate_Areasoth_Order_OrdNo = ""
                        _rows(RecordIndex).Flat_Rebate_Areasoth_Order_OrdDt = ""
                        _rows(RecordIndex).EDU_CESS_IT = ""
                        _rows(RecordIndex).SH_EDU_CESS_IT = ""
                        _rows(RecordIndex).EDU_CESS_DA = ""
                        _rows(RecordIndex).SH_EDU_CESS_DA = ""
                        _rows(RecordIndex).CST_IT = ""
                        _rows(RecordIndex).CST_DA = ""

                    End If

                    ' Column 73 gets the same blank-to-default handling as PT.
                    _rows(RecordIndex).Tax_Relief_NR_sect89 = AppStartup.ArchiveSheet.Cells(sheetRow, 73).DisplayText.ToString
                    If _rows(RecordIndex).Tax_Relief_NR_sect89 = "" Then _rows(RecordIndex).Tax_Relief_NR_sect89 = StringDecoder.ReadString(955)
                    ' This is the same gate as the flat rebate flag: the Val of column 74 decides
                    ' whether columns 75 to 82 are read.
                    _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii = Val(AppStartup.ArchiveSheet.Cells(sheetRow, 74).DisplayText.ToString())
                    If Val(_rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii) > 0 Then
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii_ack = AppStartup.ArchiveSheet.Cells(sheetRow, 75).DisplayText.ToString
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii_ass_yr = AppStartup.ArchiveSheet.Cells(sheetRow, 76).DisplayText.ToString
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii_recd_in_adv = AppStartup.ArchiveSheet.Cells(sheetRow, 77).DisplayText.ToString
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii_arrear = AppStartup.ArchiveSheet.Cells(sheetRow, 78).DisplayText.ToString
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_E = AppStartup.ArchiveSheet.Cells(sheetRow, 79).DisplayText.ToString
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_E_ass_yr = AppStartup.ArchiveSheet.Cells(sheetRow, 80).DisplayText.ToString
                        _rows(RecordIndex).Tax_Relief_u_s_89_2_3_4_ass_yr = AppStartup.ArchiveSheet.Cells(sheetRow, 81).DisplayText.ToString
                        _rows(RecordIndex).Tax_Relief_u_s_89_2_3_4_arrear = AppStartup.ArchiveSheet.Cells(sheetRow, 82).DisplayText.ToString
                    Else
                        ' The eight relief fields become empty strings when column 74 is 0, blank
                        ' or not numeric.
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii_ack = ""
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii_ass_yr = ""
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii_recd_in_adv = ""
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_A_iii_arrear = ""
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_E = ""
                        _rows(RecordIndex).Tax_Relief_u_s_89_1_E_ass_yr = ""
                        _rows(RecordIndex).Tax_Relief_u_s_89_2_3_4_ass_yr = ""
                        _rows(RecordIndex).Tax_Relief_u_s_89_2_3_4_arrear = ""

                    End If

                    _rows(RecordIndex).Taxable_Income_Totalamt_Prev = AppStartup.ArchiveSheet.Cells(sheetRow, 83).DisplayText.ToString
                    ' The previous taxable total falls back to the shared default. Columns 84 to
                    ' 89, read next, have no fallback and can stay empty.
                    If _rows(RecordIndex).Taxable_Income_Totalamt_Prev = "" Then _rows(RecordIndex).Taxable_Income_Totalamt_Prev = StringDecoder.ReadString(955)
                    _rows(RecordIndex).Education_Cess_prev_kst = AppStartup.ArchiveSheet.Cells(sheetRow, 84).DisplayText.ToString
                    _rows(RecordIndex).SH_Edu_Cess_prev_Kst = AppStartup.ArchiveSheet.Cells(sheetRow, 85).DisplayText.ToString
                    _rows(RecordIndex).Surcharge_prev_kst = AppStartup.ArchiveSheet.Cells(sheetRow, 86).DisplayText.ToString
                    _rows(RecordIndex).Excessrebate_of_Incometx_on_Ros = AppStartup.ArchiveSheet.Cells(sheetRow, 87).DisplayText.ToString
                    _rows(RecordIndex).Gross_Salary_Rule_Cur_Month = AppStartup.ArchiveSheet.Cells(sheetRow, 88).DisplayText.ToString
                    _rows(RecordIndex).Excess_Deduc_ofTax_Pt_on_ROS = AppStartup.ArchiveSheet.Cells(sheetRow, 89).DisplayText.ToString
                    _rows(RecordIndex).Bank_ACC_ECS = AppStartup.ArchiveSheet.Cells(sheetRow, 90).DisplayText.ToString
                    ' Column 91 is stored as Pay_Mode and is also one of the two columns tested
                    ' below when choosing IFSC_Code.
                    _rows(RecordIndex).Pay_Mode = AppStartup.ArchiveSheet.Cells(sheetRow, 91).DisplayText.ToString

                    ' IFSC_Code is set from three decoded pay-mode values, checked against column
                    ' 91 or column 92 in this order, and the first match wins. If none matches,
                    ' this row does not assign IFSC_Code.
                    If AppStartup.ArchiveSheet.Cells(sheetRow, 91).DisplayText.ToString.ToUpper = StringDecoder.ReadString(28199).ToUpper Or AppStartup.ArchiveSheet.Cells(sheetRow, 92).DisplayText.ToString.ToUpper = StringDecoder.ReadString(28199).ToUpper Then
                        ' The assigned value is a decoded string, not a cell value.
                        _rows(RecordIndex).IFSC_Code = StringDecoder.ReadString(34671)
                    ElseIf AppStartup.ArchiveSheet.Cells(sheetRow, 91).DisplayText.ToString.ToUpper = StringDecoder.ReadString(50190) Or AppStartup.ArchiveSheet.Cells(sheetRow, 92).DisplayText.ToString.ToUpper = StringDecoder.ReadString(50190) Then
                        ' This branch is reached only when the first pay-mode value matched
                        ' neither column.
                        _rows(RecordIndex).IFSC_Code = StringDecoder.ReadString(34644)
                    ElseIf AppStartup.ArchiveSheet.Cells(sheetRow, 91).DisplayText.ToString.ToUpper = StringDecoder.ReadString(25585).ToUpper Or AppStartup.ArchiveSheet.Cells(sheetRow, 92).DisplayText.ToString.ToUpper = StringDecoder.ReadString(25585).ToUpper Then
                        ' This is the last choice. With no match here, the field keeps what the
                        ' array element already held.
                        _rows(RecordIndex).IFSC_Code = StringDecoder.ReadString(67057)
                    End If

                    ' Remarks come from column 95. Columns 93 and 94 are not read.
                    _rows(RecordIndex).Remarks = AppStartup.ArchiveSheet.Cells(sheetRow, 95).DisplayText.ToString
                    ' The counter moves forward only after every field is set. If a read fails
                    ' mid-row, the slot created by ReDim Preserve holds a partial entry that
                    ' RecordIndex does not count.
                    RecordIndex += 1

                End If

            Next
            ' On success the wait message is closed once the loop ends, whether by the blank-row
            ' exit or by reaching LastRow.
            AppStartup.CloseWaitMessage()
        Catch ex As Exception
            ' On failure the wait message is closed before rethrowing, so it does not stay open
            ' while the caller handles the error.
            AppStartup.CloseWaitMessage()
            ' A bare Throw rethrows the same exception with its original stack trace. _rows keeps
            ' the entries read so far, and RecordIndex counts the completed ones.
            Throw


        End Try


    End Sub
End Class
