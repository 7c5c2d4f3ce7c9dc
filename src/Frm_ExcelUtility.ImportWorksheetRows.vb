' Reads rows from one named worksheet of the form's spreadsheet control into the _rows array,
' keeping only rows whose column 59 holds one of three accepted values. RecordIndex is reset to
' zero, serves as the slot for the next kept row, and after the loop equals the number of rows
' copied. InitiateSalaryType runs before any cell is read. The worksheet and its last row index
' are stored in AppStartup.ArchiveSheet and LastRow, where other code can reach them after the
' import. A wait message shows progress during the loop and is closed on both the normal and the
' failing path.
Imports System.Drawing.Imaging

Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet

Imports DevExpress.Utils
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Sub ImportWorksheetRows()
        Try

            RecordIndex = 0



            ' With RecordIndex at 0 the array starts with one slot (upper bound 0). If no row
            ' passes the filter, that single default slot remains while RecordIndex stays 0, so
            ' RecordIndex, not _rows.Length, gives the record count.
            _rows = New RowCounter.SalaryRow(CInt(RecordIndex)) {}


            InitiateSalaryType()




            ' The sheet is looked up by name and kept in the shared AppStartup.ArchiveSheet, and
            ' every cell read below goes through it.
            AppStartup.ArchiveSheet = SpreadsheetControl1.Document.Worksheets.Item(StringDecoder.ReadString(29663))
            ' BottomRowIndex is zero-based like Cells, so the loop runs through the last used row
            ' inclusive. With fewer than three used rows the loop body never runs.
            LastRow = AppStartup.ArchiveSheet.GetDataRange.BottomRowIndex
            AppStartup.WriteLog(StringDecoder.ReadString(69061), StringDecoder.ReadString(51845), StringDecoder.ReadString(69128))
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(69161))
            ' Reading starts at zero-based row 2, so the first two sheet rows are skipped. i
            ' advances on every row, while RecordIndex advances only when a row is kept.
            For i As Integer = 2 To LastRow
                ' A blank column 3 after trimming ends the import. Rows below the first such gap
                ' are not read even when the data range goes further. For example, with rows 2 to
                ' 9 filled and row 5 blank in column 3, only rows 2 to 4 are considered.
                If Trim(AppStartup.ArchiveSheet.Cells(i, 3).DisplayText.ToString()) = "" Then
                    Exit For
                Else
                End If

                ' Progress shows the last row index and the number of rows kept so far, not the
                ' current row.
                AppStartup.ShowWaitMessage(StringDecoder.ReadString(36902) & CStr(LastRow) & StringDecoder.ReadString(35228) & CStr(RecordIndex))
                ' The cell text is upper-cased before comparison, so case in the sheet does not
                ' matter. A row with any other value in column 59 is skipped without using a slot.
                If AppStartup.ArchiveSheet.Cells(i, 59).DisplayText.ToUpper = StringDecoder.ReadString(28199).ToUpper Or AppStartup.ArchiveSheet.Cells(i, 59).DisplayText.ToUpper = StringDecoder.ReadString(50190) Or AppStartup.ArchiveSheet.Cells(i, 59).DisplayText.ToUpper = StringDecoder.ReadString(60194).ToUpper Then

                    ' ReDim Preserve grows the array to RecordIndex + 1 elements and keeps the
                    ' earlier records, so it grows by one per kept row. For example, after the
                    ' third kept row its upper bound is 2.
                    ReDim Preserve _rows(CInt(RecordIndex))
                    ' From here each field is copied from the formatted text shown in a fixed
                    ' zero-based column of row i, so number and date formats on the sheet carry
                    ' into the record.
                    _rows(RecordIndex).numberPFF = (AppStartup.ArchiveSheet.Cells(i, 0).DisplayText.ToString())
                    _rows(RecordIndex).CcIDD = (AppStartup.ArchiveSheet.Cells(i, 1).DisplayText.ToString())
                    _rows(RecordIndex).DeductionTyps = (AppStartup.ArchiveSheet.Cells(i, 2).DisplayText.ToString())
                    _rows(RecordIndex).deduction_Nam = (AppStartup.ArchiveSheet.Cells(i, 3).DisplayText.ToString())
                    _rows(RecordIndex).reimmidbrse = (AppStartup.ArchiveSheet.Cells(i, 4).DisplayText.ToString())
                    _rows(RecordIndex).telco_NO = (AppStartup.ArchiveSheet.Cells(i, 5).DisplayText.ToString())
                    _rows(RecordIndex).name_ofexec = (AppStartup.ArchiveSheet.Cells(i, 6).DisplayText.ToString())
                    _rows(RecordIndex).outb_call_chrg_amt = (AppStartup.ArchiveSheet.Cells(i, 7).DisplayText.ToString())
                    _rows(RecordIndex).inb_call_chrg_amt = (AppStartup.ArchiveSheet.Cells(i, 8).DisplayText.ToString())
                    _rows(RecordIndex).ppn = (AppStartup.ArchiveSheet.Cells(i, 9).DisplayText.ToString())
                    _rows(RecordIndex).total_PFFnonPFF = (AppStartup.ArchiveSheet.Cells(i, 10).DisplayText.ToString())
                    ' The sum is taken from the cells' values, not their shown text, so digit
                    ' grouping does not cut an amount short. Val reads only the leading numeric
                    ' part and gives 0 for text that does not start with a number: "12.5" and
                    ' "7abc" give 19.5.
                    _rows(RecordIndex).total_PFF = Val(AppStartup.ArchiveSheet.Cells(i, 9).Value.ToString()) + (Val(AppStartup.ArchiveSheet.Cells(i, 10).Value.ToString()))
                    _rows(RecordIndex).grade = (AppStartup.ArchiveSheet.Cells(i, 12).DisplayText.ToString())
                    _rows(RecordIndex).room_rent = (AppStartup.ArchiveSheet.Cells(i, 13).DisplayText.ToString())
                    _rows(RecordIndex).landline_nonPFF = (AppStartup.ArchiveSheet.Cells(i, 14).DisplayText.ToString())
                    _rows(RecordIndex).driver_allo = (AppStartup.ArchiveSheet.Cells(i, 15).DisplayText.ToString())
                    _rows(RecordIndex).vat_perc = (AppStartup.ArchiveSheet.Cells(i, 16).DisplayText.ToString())
                    _rows(RecordIndex).vat_bscamount = (AppStartup.ArchiveSheet.Cells(i, 17).DisplayText.ToString())
                    _rows(RecordIndex).empcontrb_Pfff = (AppStartup.ArchiveSheet.Cells(i, 18).DisplayText.ToString())
                    _rows(RecordIndex).empcontrb_nonPFF = (AppStartup.ArchiveSheet.Cells(i, 19).DisplayText.ToString())
                    _rows(RecordIndex).undertaking = (AppStartup.ArchiveSheet.Cells(i, 20).DisplayText.ToString())
                    _rows(RecordIndex).incrme_tax_rate = (AppStartup.ArchiveSheet.Cells(i, 21).DisplayText.ToString())
                    _rows(RecordIndex).inc_tax_base_amount = (AppStartup.ArchiveSheet.Cells(i, 22).DisplayText.ToString())
                    _rows(RecordIndex).jb_cls = (AppStartup.ArchiveSheet.Cells(i, 23).DisplayText.ToString())
                    _rows(RecordIndex).dedHOHDOcalc1 = (AppStartup.ArchiveSheet.Cells(i, 24).DisplayText.ToString())
                    _rows(RecordIndex).prayerdedfrmpay = (AppStartup.ArchiveSheet.Cells(i, 25).DisplayText.ToString())
                    _rows(RecordIndex).refundofall_alw1 = (AppStartup.ArchiveSheet.Cells(i, 25).DisplayText.ToString())
                    _rows(RecordIndex).empntornonempnt = (AppStartup.ArchiveSheet.Cells(i, 26).DisplayText.ToString())
                    _rows(RecordIndex).relation = (AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToString())
                    _rows(RecordIndex).bufrdForm = (AppStartup.ArchiveSheet.Cells(i, 28).DisplayText.ToString())
                    _rows(RecordIndex).bnk_code = (AppStartup.ArchiveSheet.Cells(i, 29).DisplayText.ToString())
                    _rows(RecordIndex).bufrdForm2 = (AppStartup.ArchiveSheet.Cells(i, 30).DisplayText.ToString())

                    _rows(RecordIndex).bnk_brnchcode = (AppStartup.ArchiveSheet.Cells(i, 31).DisplayText.ToString())
                    ' Val reads the leading numeric part of the shown text and gives 0 for blank
                    ' or non-numeric text. For example, "  42 x" gives 42. CInt then rounds the
                    ' result to an Integer. A value beyond the Integer range raises an
                    ' OverflowException, which reaches the Catch below.
                    _rows(RecordIndex).bnkAccnt_no = CInt(Val(AppStartup.ArchiveSheet.Cells(i, 32).DisplayText.ToString()))

                    ' A value above zero brings in the first bank block from columns 33 to 40.
                    ' Zero or a negative value sets those eight fields to empty strings, so they
                    ' are assigned on every kept row.
                    If Val(_rows(RecordIndex).bnkAccnt_no) > 0 Then
                        _rows(RecordIndex).bnk_chrg = (AppStartup.ArchiveSheet.Cells(i, 33).DisplayText.ToString())
                        _rows(RecordIndex).bnk_code1 = (AppStartup.ArchiveSheet.Cells(i, 34).DisplayText.ToString())
                        _rows(RecordIndex).bnk_branch_nam1 = (AppStartup.ArchiveSheet.Cells(i, 35).DisplayText.ToString())
                        _rows(RecordIndex).account_no1 = (AppStartup.ArchiveSheet.Cells(i, 36).DisplayText.ToString())
                        _rows(RecordIndex).employee_id = (AppStartup.ArchiveSheet.Cells(i, 37).DisplayText.ToString())
                        _rows(RecordIndex).desig_descrip = (AppStartup.ArchiveSheet.Cells(i, 38).DisplayText.ToString())
                        _rows(RecordIndex).confirm_dat = (AppStartup.ArchiveSheet.Cells(i, 39).DisplayText.ToString())
                        _rows(RecordIndex).emp_nam = (AppStartup.ArchiveSheet.Cells(i, 40).DisplayText.ToString())

                    Else
                        _rows(RecordIndex).bnk_chrg = ""
                        _rows(RecordIndex).bnk_code1 = ""
                        _rows(RecordIndex).bnk_branch_nam1 = ""
                        _rows(RecordIndex).account_no1 = ""
                        _rows(RecordIndex).employee_id = ""
                        _rows(RecordIndex).desig_descrip = ""
                        _rows(RecordIndex).confirm_dat = ""
                        _rows(RecordIndex).emp_nam = ""
                    End If

                    _rows(RecordIndex).ccntNo2 = (AppStartup.ArchiveSheet.Cells(i, 41).DisplayText.ToString())
                    ' An empty column 41 is replaced by a fixed default text. Column 51 gets the
                    ' same default below.
                    If _rows(RecordIndex).ccntNo2 = "" Then
                        _rows(RecordIndex).ccntNo2 = StringDecoder.ReadString(955)
                    End If


                    _rows(RecordIndex).bnkAccnt_no2 = CInt(Val(AppStartup.ArchiveSheet.Cells(i, 42).DisplayText.ToString()))

                    ' The same rule as the first bank block, applied to the number in column 42
                    ' and the fields in columns 43 to 50.
                    If Val(_rows(RecordIndex).bnkAccnt_no2) > 0 Then

                        _rows(RecordIndex).bnk_chrg2 = (AppStartup.ArchiveSheet.Cells(i, 43).DisplayText.ToString())
                        _rows(RecordIndex).bnk_code2 = (AppStartup.ArchiveSheet.Cells(i, 44).DisplayText.ToString())
                        _rows(RecordIndex).bnk_branch_nam2 = (AppStartup.ArchiveSheet.Cells(i, 45).DisplayText.ToString())
                        _rows(RecordIndex).account_no2 = (AppStartup.ArchiveSheet.Cells(i, 46).DisplayText.ToString())
                        _rows(RecordIndex).employee_id2 = (AppStartup.ArchiveSheet.Cells(i, 47).DisplayText.ToString())
                        _rows(RecordIndex).desig_descrip2 = (AppStartup.ArchiveSheet.Cells(i, 48).DisplayText.ToString())
                        _rows(RecordIndex).confirm_dat2 = (AppStartup.ArchiveSheet.Cells(i, 49).DisplayText.ToString())
                        _rows(RecordIndex).emp_nam2 = (AppStartup.ArchiveSheet.Cells(i, 50).DisplayText.ToString())

                    Else
                        _rows(RecordIndex).bnk_chrg2 = ""
                        _rows(RecordIndex).bnk_code2 = ""
                        _rows(RecordIndex).bnk_branch_nam2 = ""
                        _rows(RecordIndex).account_no2 = ""
                        _rows(RecordIndex).employee_id2 = ""
                        _rows(RecordIndex).desig_descrip2 = ""
                        _rows(RecordIndex).confirm_dat2 = ""
                        _rows(RecordIndex).emp_nam2 = ""

                    End If
                    _rows(RecordIndex).ccntNo3 = (AppStartup.ArchiveSheet.Cells(i, 51).DisplayText.ToString()) 'changed on 08022018
                    If _rows(RecordIndex).ccntNo3 = "" Then
                        _rows(RecordIndex).ccntNo3 = StringDecoder.ReadString(955)
                    End If
                    ' The third bank block, columns 52 to 55, has no account-number test and is
                    ' always copied as shown.
                    _rows(RecordIndex).bnk_code3 = (AppStartup.ArchiveSheet.Cells(i, 52).DisplayText.ToString())
                    _rows(RecordIndex).bnk_branch_nam3 = (AppStartup.ArchiveSheet.Cells(i, 53).DisplayText.ToString())
                    _rows(RecordIndex).account_no3 = (AppStartup.ArchiveSheet.Cells(i, 54).DisplayText.ToString())
                    _rows(RecordIndex).Oth_hon_nam3 = (AppStartup.ArchiveSheet.Cells(i, 55).DisplayText.ToString())
                    _rows(RecordIndex).Condclsn = (AppStartup.ArchiveSheet.Cells(i, 56).DisplayText.ToString())
                    _rows(RecordIndex).slctdprdDedcn = (AppStartup.ArchiveSheet.Cells(i, 57).DisplayText.ToString())
                    _rows(RecordIndex).pymntDat = (AppStartup.ArchiveSheet.Cells(i, 58).DisplayText.ToString())
                    ' PhrtText is chosen by which value column 59 holds, and each matched value
                    ' maps to its own fixed text. If none of these three branches matches,
                    ' PhrtText is not assigned here.
                    If AppStartup.ArchiveSheet.Cells(i, 59).DisplayText.ToString.ToUpper = StringDecoder.ReadString(28199).ToUpper Then
                        _rows(RecordIndex).PhrtText = StringDecoder.ReadString(34671) 'changed on 25072018
                    ElseIf AppStartup.ArchiveSheet.Cells(i, 59).DisplayText.ToString.ToUpper = StringDecoder.ReadString(50190) Then
                        _rows(RecordIndex).PhrtText = StringDecoder.ReadString(34644)

                    ElseIf AppStartup.ArchiveSheet.Cells(i, 59).DisplayText.ToString.ToUpper = StringDecoder.ReadString(25585).ToUpper Then
                        _rows(RecordIndex).PhrtText = StringDecoder.ReadString(67057)
                    End If
                    ' Column 80 is read on its own, apart from the run of columns that ends at 59.
                    _rows(RecordIndex).EncshmntTyp = (AppStartup.ArchiveSheet.Cells(i, 80).DisplayText.ToString())


                    ' RecordIndex advances only for kept rows, so the next kept row lands in the
                    ' next slot and the final value is the count of records written.
                    RecordIndex += 1
                End If
            Next

            ' This is reached when the loop ends normally, either after LastRow or at the first
            ' blank column 3.
            AppStartup.CloseWaitMessage()


        Catch ex As Exception
            ' The progress display is closed and the exception is passed on to the caller. _rows
            ' keeps the records filled before the failure.
            AppStartup.CloseWaitMessage()
            ' Throw without an argument keeps the original exception and its stack trace.
            Throw
        End Try
    End Sub

End Class
