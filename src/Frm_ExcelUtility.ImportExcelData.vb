' Reads a comma-separated text export line by line and loads it into the form's state. Header
' ("H") and batch ("B") lines fill _validationResult and _reportSettings, each challan ("E") line
' appends to _errorRecords, and each deductee ("C") line appends to _records linked to the most
' recent challan. The reporting year taken from the batch line decides which optional deductee
' columns are read, and whether a final pass copies deductee DDO codes onto challans that have
' none. A version mismatch, a bad TAN/PAN length or a blank DDO flag shows a message and stops
' early; only a full read reaches FillExcelSheet.
Imports System.IO
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' _recordIndex and _rowCount are not reset here, so challan and deductee rows are placed from
    ''' whatever indexes they hold on entry, and ReDim Preserve keeps every earlier entry.
    ''' </summary>
    Private Sub ImportExcelData()
        Try
            Dim openDialog As New OpenFileDialog()
            _salaryAmount = 0

            Dim SR As StreamReader
            Dim i, j As Double
            ' AppStartup.ErrorText doubles as the input path. A non-empty value skips the dialog
            ' and that file is read directly. If the dialog is cancelled the path stays empty, the
            ' reader opened below throws, and the Catch reports it.
            If AppStartup.ErrorText = "" Then
                openDialog.Filter = "Text Files (*.txt)|*.txt"

                If openDialog.ShowDialog() = DialogResult.OK Then
                    AppStartup.ErrorText = openDialog.FileName
                End If
            End If

            Dim Cntr As Double
            ' ExcelCounter.txt beside the executable holds the batch size. The first run creates
            ' it with 400000; later runs read its first line, which must convert to a number or
            ' the import stops with an error.
            If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\ExcelCounter.txt") = True Then
                Dim Text As New StreamReader(System.Windows.Forms.Application.StartupPath & "\ExcelCounter.txt")
                Cntr = Text.ReadLine
                Text.Close()
                Text.Dispose()
            Else
                Dim Text As New StreamWriter(System.Windows.Forms.Application.StartupPath & "\ExcelCounter.txt")
                Text.WriteLine("400000")
                Text.Close()
                Text.Dispose()
                Cntr = 400000
            End If
            _batchSize = Cntr

            SR = New System.IO.StreamReader(AppStartup.ErrorText)

            AppStartup.WriteLog("Import Started", "Frm_ExcelUtility", "ImportExcelData")

            Dim strArray As Object
            While Not SR.EndOfStream

                ' Fields split on every comma with no quote handling and are zero-based: field 0
                ' is the page number, field 1 the record type, field 2 the record number. A blank
                ' line gives one empty field, so reading field 1 throws and ends the import.
                ' Record types other than H, B, E and C are skipped.
                strArray = Split(SR.ReadLine(), ",", -1, CompareMethod.Text)

                If strArray(1) = "H" Then
                    _validationResult.CompanyCode = strArray(2)
                    _validationResult.HeaderDate = strArray(4)
                    _validationResult.BatchNumber = strArray(6)
                    _validationResult.Currency = strArray(9)
                    ' A field 14 of exactly 20 characters marks the header as a cancelled challan;
                    ' any other length, empty included, gives "Not Cancel Challan".
                    If Len(strArray(14)) = 20 Then
                        _validationResult.HeaderStatus = "Cancel Challan"
                    Else
                        _validationResult.HeaderStatus = "Not Cancel Challan"
                    End If
                    If Trim(strArray(14)) <> "" Then
                        _validationResult.HeaderNote = strArray(14)
                    Else
                        _validationResult.HeaderNote = ""
                    End If

                ElseIf strArray(1) = "B" Then
                    _reportSettings.RecordMode = strArray(4)
                    ' Field 4 of the batch line must equal AppStartup.DownloadUrl exactly;
                    ' otherwise the import stops here, no further lines are read, and anything
                    ' already loaded stays in place.
                    If _reportSettings.RecordMode <> AppStartup.DownloadUrl Then
                        MsgBox("17D Frame Version No Mishmatch!!")
                        Exit Sub
                    End If
                    _reportSettings.AccountCode = strArray(12)
                    _reportSettings.AccountName = strArray(14)
                    _reportSettings.Department = strArray(15)
                    _reportSettings.DetailFullPeriod = strArray(16)
                    ' The first four characters of field 16 become the reporting year; a period
                    ' beginning "2023" gives 2023. Held in _deducteeCount, it gates the 2012 and
                    ' 2017 branches for deductee lines and the final DDO pass. A non-numeric
                    ' prefix throws.
                    RowCounter.ReportYear = CInt(Strings.Left(_reportSettings.DetailFullPeriod, 4))
                    _deducteeCount = RowCounter.ReportYear
                    _reportSettings.Period = strArray(17)
                    _reportSettings.DeductorName = strArray(18)
                    _reportSettings.DeductorBranch = strArray(19)
                    _reportSettings.Address1 = strArray(20)
                    _reportSettings.Address2 = strArray(21)
                    _reportSettings.Address3 = strArray(22)
                    _reportSettings.Address4 = strArray(23)
                    _reportSettings.Address5 = strArray(24)
                    _reportSettings.DetailStateName = GetStateName(strArray(25))
                    _reportSettings.PinCode = strArray(26)
                    _reportSettings.Email = strArray(27)
                    _reportSettings.StdCode = strArray(28)
                    _reportSettings.Phone = strArray(29)
                    _reportSettings.AddressChanged = strArray(30)
                    _reportSettings.DeductorType = Trim(UCase(strArray(31)))
                    _reportSettings.ResponsibleName = strArray(32)
                    _reportSettings.ResponsibleDesignation = strArray(33)
                    _reportSettings.ResponsibleAddress1 = strArray(34)
                    _reportSettings.ResponsibleAddress2 = strArray(35)
                    _reportSettings.ResponsibleAddress3 = strArray(36)
                    _reportSettings.ResponsibleAddress4 = strArray(37)
                    _reportSettings.ResponsibleAddress5 = strArray(38)
                    _reportSettings.DetailStateNameAlt = GetStateName(strArray(39))
                    _reportSettings.ResponsiblePin = strArray(40)
                    _reportSettings.ResponsibleEmail = strArray(41)
                    _reportSettings.ResponsibleMobile = strArray(42)
                    _reportSettings.ResponsibleStdCode = strArray(43)
                    _reportSettings.DetailReference = strArray(47)

                    ' Columns 54 to 60 are read only when the line has an upper bound of 60 or
                    ' more, that is at least 61 fields.
                    If UBound(strArray, 1) > 59 Then
                        _reportSettings.DetailExtraA = strArray(54)
                        _reportSettings.Note2 = strArray(55)
                        _reportSettings.Note3 = strArray(56)
                        _reportSettings.Note4 = strArray(57)
                        _reportSettings.Note5 = strArray(58)
                        _reportSettings.Note6 = strArray(59)
                        _reportSettings.Note7 = strArray(60)
                    End If

                    ' The check passes when either field 7 or field 8 is exactly 15 characters
                    ' long. The batch fields assigned above are already stored when it fails.
                    If Not (Len(strArray(7)) = 15 Or Len(strArray(8)) = 15) Then
                        MsgBox("TAN or PAN Should be 15 Digit!!")
                        Exit Sub
                    End If

                    _reportSettings.DetailStartText = strArray(7)
                    _reportSettings.DetailEndText = strArray(8)
                    _reportSettings.AmountValue = Val(strArray(13))
                    _reportSettings.AddressChanged = strArray(30)
                    _reportSettings.DetailNote = strArray(45)

                ElseIf strArray(1) = "E" Then
                    AppStartup.ShowWaitMessage("Challan " & _recordIndex)
                    ' Each challan grows the array by one slot at _recordIndex, keeping the
                    ' challans read before it.
                    ReDim Preserve _errorRecords(CInt(_recordIndex))
                    _errorRecords(CInt(_recordIndex)).FORMNO = CInt(strArray(3))
                    _errorRecords(CInt(_recordIndex)).TypeOfInstrumentTransaction = strArray(11)
                    _errorRecords(CInt(_recordIndex)).Unique_Sr_No = strArray(13)
                    _errorRecords(CInt(_recordIndex)).Deductee_Ref_No = strArray(15)
                    If Len(strArray(17)) > 0 Then
                        ' The date field is read as ddMMyyyy: "05042023" becomes "05/04/2023",
                        ' always read day first whatever the machine's regional settings. A
                        ' field shorter than 8 characters throws and ends the import.
                        _errorRecords(CInt(_recordIndex)).Challan_Date = Format(DateTime.ParseExact(strArray(17).ToString().Substring(0, 2) & "/" & strArray(17).ToString().Substring(2, 2) & "/" & strArray(17).ToString().Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy")
                    End If
                    _errorRecords(CInt(_recordIndex)).Penlty = strArray(20)
                    _errorRecords(CInt(_recordIndex)).Interest_Section_Codestro = strArray(21)
                    ' _consolCode holds field 22 of the latest challan only; every E line
                    ' overwrites it.
                    _consolCode = strArray(22)
                    _errorRecords(CInt(_recordIndex)).Deducteenature_Interest_Pay = strArray(22)
                    _errorRecords(CInt(_recordIndex)).Other_Charges = strArray(23)
                    _errorRecords(CInt(_recordIndex)).Total_Challan_Amt = strArray(24)
                    _errorRecords(CInt(_recordIndex)).Chq_DDNo = strArray(25)
                    ' Val keeps only the leading numeric part, so the BSR code loses leading
                    ' zeros: "0510308" is stored as "510308".
                    _errorRecords(CInt(_recordIndex)).BSRCode = CStr(Val(strArray(28)))
                    _errorRecords(CInt(_recordIndex)).DRAWINGBANK = strArray(26)
                    _errorRecords(CInt(_recordIndex)).PCS_SLIP = strArray(35)

                    ' Response keeps field 36 as written only when it trims and uppercases to Y or
                    ' N; anything else is stored as an empty string.
                    If UCase(Trim(strArray(36))) = "Y" Then
                        _errorRecords(CInt(_recordIndex)).Response = strArray(36)
                    ElseIf UCase(Trim(strArray(36))) = "N" Then
                        _errorRecords(CInt(_recordIndex)).Response = strArray(36)
                    Else
                        _errorRecords(CInt(_recordIndex)).Response = ""
                    End If

                    _errorRecords(CInt(_recordIndex)).StatusCode = strArray(37)
                    _errorRecords(CInt(_recordIndex)).PageNo = strArray(0)
                    _errorRecords(CInt(_recordIndex)).Sheetname = strArray(1)
                    _errorRecords(CInt(_recordIndex)).Record_No = strArray(2)
                    _errorRecords(CInt(_recordIndex)).NatureOf_Payment = strArray(4)
                    _errorRecords(CInt(_recordIndex)).NoOfDee = strArray(5)
                    _errorRecords(CInt(_recordIndex)).LEDGERCODE = strArray(29)
                    _errorRecords(CInt(_recordIndex)).REMARK = strArray(30)
                    _errorRecords(CInt(_recordIndex)).CHARGECOURSE = strArray(31)
                    _errorRecords(CInt(_recordIndex)).RNDAMOUNT = strArray(32)
                    _errorRecords(CInt(_recordIndex)).STATE = strArray(33)
                    _errorRecords(CInt(_recordIndex)).TPA = strArray(34)
                    _errorRecords(CInt(_recordIndex)).Nature_Of_Int_Payment = strArray(38)
                    ' Val keeps only the leading numeric part of field 7, so "12AB" is stored as
                    ' "12".
                    _errorRecords(CInt(_recordIndex)).TAN_PAN = CStr(Val(strArray(7)))
                    _errorRecords(CInt(_recordIndex)).Version = strArray(8)
                    _errorRecords(CInt(_recordIndex)).State_Code = strArray(33)
                    _errorRecords(CInt(_recordIndex)).TPA_Code = strArray(34)
                    _errorRecords(CInt(_recordIndex)).Status = strArray(37)

                    ' The month flag and first month fields are read only when the line reaches
                    ' field 40.
                    If UBound(strArray, 1) >= 40 Then
                        _errorRecords(CInt(_recordIndex)).Month_Flag_sch = strArray(39)
                        _errorRecords(CInt(_recordIndex)).First_month_sch = strArray(40)
                    End If
                    _recordIndex = _recordIndex + 1
                    ' _balanceAmount restarts at 1 for each challan and serves as the expected
                    ' serial number of the next deductee line.
                    _balanceAmount = 1

                ElseIf strArray(1) = "C" Then
                    AppStartup.ShowWaitMessage("Deductee " & _rowCount)
                    ReDim Preserve _records(CInt(_rowCount))

                    ' Each deductee is tied to the most recent challan at _recordIndex - 1, so a C
                    ' line before any E line throws and ends the import. When that challan's field
                    ' 5 is "Y" in any case, its instrument and drawing bank are copied; otherwise
                    ' the instrument is "0" and the drawing bank is left unset.
                    If UCase(_errorRecords(CInt(_recordIndex - 1)).NoOfDee) = "Y" Then
                        _records(CInt(_rowCount)).DDO_code = _errorRecords(CInt(_recordIndex - 1)).Penlty
                        _records(CInt(_rowCount)).Challan_SrNo = CStr(_errorRecords(CInt(_recordIndex - 1)).FORMNO)
                        _records(CInt(_rowCount)).Instrument_No = _errorRecords(CInt(_recordIndex - 1)).TypeOfInstrumentTransaction
                        _records(CInt(_rowCount)).Drawing_Bank = _errorRecords(CInt(_recordIndex - 1)).DRAWINGBANK
                    Else
                        _records(CInt(_rowCount)).DDO_code = _errorRecords(CInt(_recordIndex - 1)).Penlty
                        _records(CInt(_rowCount)).Challan_SrNo = CStr(_errorRecords(CInt(_recordIndex - 1)).FORMNO)
                        _records(CInt(_rowCount)).Instrument_No = CStr(0)
                    End If

                    ' Field 4 is compared numerically with the expected serial and, on a mismatch,
                    ' the counter resyncs to it, so Challan_Record_No always ends up as field 4's
                    ' value. After a challan the counter is 1; a deductee with "1" keeps 1 and
                    ' moves it to 2, and a following one with "5" resets it to 5 and then 6. A
                    ' non-numeric field 4 throws.
                    If Not strArray(4) = _balanceAmount Then
                        _balanceAmount = CDbl(strArray(4))
                    End If
                    _challanRowCount = UBound(strArray, 1)

                    _records(CInt(_rowCount)).Deductee_SrNo = strArray(4)
                    _records(CInt(_rowCount)).Challan_Record_No = CStr(_balanceAmount)
                    _records(CInt(_rowCount)).Deductee_Code = strArray(7)
                    _records(CInt(_rowCount)).AccountName = strArray(9)
                    _records(CInt(_rowCount)).Last_PAN_Ref = strArray(10)
                    _records(CInt(_rowCount)).PAN_Ref = strArray(11)
                    _records(CInt(_rowCount)).Deductee_Name = strArray(12)
                    _records(CInt(_rowCount)).Interest_Section_Codestro = strArray(13)
                    _records(CInt(_rowCount)).Deducteenature_Interest_Pay = strArray(14)
                    _records(CInt(_rowCount)).Other_Charges = strArray(15)
                    _records(CInt(_rowCount)).Tax_Deposited = strArray(18)
                    _records(CInt(_rowCount)).Amount_Paid = strArray(21)

                    ' Payment, deduction and deposit dates are ddMMyyyy like the challan date and
                    ' are parsed only when non-blank; a non-blank value shorter than 8 characters
                    ' throws and ends the import.
                    If Len(strArray(22)) > 0 And Trim(strArray(22)) <> "" Then
                        _records(CInt(_rowCount)).Payment_Date = Format(DateTime.ParseExact(strArray(22).ToString().Substring(0, 2) & "/" & strArray(22).ToString().Substring(2, 2) & "/" & strArray(22).ToString().Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy")
                    End If
                    If Len(strArray(23)) > 0 And Trim(strArray(23)) <> "" Then
                        _records(CInt(_rowCount)).Deduction_Date = Format(DateTime.ParseExact(strArray(23).ToString().Substring(0, 2) & "/" & strArray(23).ToString().Substring(2, 2) & "/" & strArray(23).ToString().Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy")
                    End If
                    If Len(strArray(24)) > 0 And Trim(strArray(24)) <> "" Then
                        _records(CInt(_rowCount)).Deposit_Date = Format(DateTime.ParseExact(strArray(24).ToString().Substring(0, 2) & "/" & strArray(24).ToString().Substring(2, 2) & "/" & strArray(24).ToString().Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy")
                    End If

                    _records(CInt(_rowCount)).Rate = strArray(25)
                    _records(CInt(_rowCount)).Book_Entry = strArray(27)
                    _records(CInt(_rowCount)).Deductee_Type = strArray(7)
                    _records(CInt(_rowCount)).Remark1 = strArray(29)
                    _records(CInt(_rowCount)).Remark3 = strArray(31)
                    _records(CInt(_rowCount)).PageNo = strArray(0)
                    _records(CInt(_rowCount)).Sheetname = strArray(1)
                    _records(CInt(_rowCount)).Record_No = strArray(2)
                    _records(CInt(_rowCount)).Challan_Ref = strArray(3)
                    _records(CInt(_rowCount)).NatureOf_Payment = strArray(4)
                    _records(CInt(_rowCount)).NoOfDee = strArray(5)
                    _records(CInt(_rowCount)).Last_PAN = strArray(8)
                    _records(CInt(_rowCount)).PAN_No = strArray(9)
                    _records(CInt(_rowCount)).Total_TDS = strArray(16)
                    _records(CInt(_rowCount)).Grossing_Up = strArray(26)
                    _records(CInt(_rowCount)).Certificate_Date = strArray(28)
                    _records(CInt(_rowCount)).LEDGERCODE = strArray(29)
                    _records(CInt(_rowCount)).REMARK = UCase(Trim(strArray(30)))
                    _records(CInt(_rowCount)).Deductee_SrNo = strArray(4)

                    ' Remark code and designation are read only for reporting years 2017 and
                    ' later; earlier years store empty strings.
                    If _deducteeCount >= 2017 Then
                        _records(CInt(_rowCount)).Remark_Code = UCase(strArray(30))
                        _records(CInt(_rowCount)).Designation = UCase(Trim(strArray(31)))
                    Else
                        _records(CInt(_rowCount)).Remark_Code = ""
                        _records(CInt(_rowCount)).Designation = ""
                    End If

                    _challanRowCount = UBound(strArray, 1)
                    If _deducteeCount > 2012 Then
                        ' For years after 2012 with an upper bound of at least 38, field 33
                        ' replaces the DDO code copied from the challan, so the blank check below
                        ' applies only on this path; shorter lines keep the challan's value.
                        If _challanRowCount >= 38 Then

                            _records(CInt(_rowCount)).DDO_code = UCase(Trim(strArray(33)))
                            _records(CInt(_rowCount)).Correctionnature_of_payment = UCase(Trim(strArray(34)))
                            _records(CInt(_rowCount)).Deductee_Flag_pan = UCase(Trim(strArray(35)))
                            _records(CInt(_rowCount)).DeducteeFlag_aadhar = UCase(Trim(strArray(36)))
                            _records(CInt(_rowCount)).DeducteeFlag_Account_no = UCase(Trim(strArray(37)))
                            _records(CInt(_rowCount)).DDo_Flag_Aadhar_no = UCase(Trim(strArray(38)))

                            ' The account and Aadhaar fields 39 to 42 are read only when the upper
                            ' bound is above 39.
                            If _challanRowCount > 39 Then
                                _records(CInt(_rowCount)).Deductee_Account_no = UCase(Trim(strArray(39)))
                                _records(CInt(_rowCount)).DDO_Account_no = Trim(strArray(40))
                                _records(CInt(_rowCount)).Deductee_Aadhar_no = UCase(Trim(strArray(41)))
                                _records(CInt(_rowCount)).DDO_Aadhar_no = Trim(strArray(42))
                            End If

                            If _records(CInt(_rowCount)).DDO_code = "" Then
                                MsgBox("DDO Flag Should not be blank!!")
                                Exit Sub
                            End If

                        End If
                    End If

                    ' Advancing _balanceAmount makes the next deductee's expected serial one
                    ' higher than this one.
                    _rowCount = _rowCount + 1
                    _balanceAmount = _balanceAmount + 1
                End If
                strArray = Nothing
            End While
            SR.Close()

            ' For years after 2012, each challan whose DDO code, kept in Penlty, is blank takes
            ' the DDO code of the first deductee whose Challan_SrNo numerically equals its FORMNO.
            ' Deductees copied Challan_SrNo from FORMNO, so this matches a challan to its own
            ' deductees. The work grows with challans times deductees.
            If _deducteeCount > 2012 Then
                For i = 0 To _recordIndex - 1
                    If Trim(UCase(_errorRecords(CInt(i)).Penlty)) = "" Then
                        For j = 0 To _rowCount - 1
                            If CDbl(_records(CInt(j)).Challan_SrNo) = _errorRecords(CInt(i)).FORMNO Then
                                _errorRecords(CInt(i)).Penlty = _records(CInt(j)).DDO_code
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            AppStartup.WriteLog("Import Completed", "Frm_ExcelUtility", "ImportExcelData")
            ' _isBusy is set only after a completed read; the early exits and the Catch leave it
            ' unchanged.
            _isBusy = True
            AppStartup.ShowWaitMessage("Record Reading In Progress.....Please Wait")
            ' FillExcelSheet runs only when every line was read without an early exit or an
            ' exception.
            FillExcelSheet()
        Catch ex As Exception
            ' Any exception, including date parse failures and index errors from short lines, ends
            ' the import here with only its message shown. Records loaded before the failure
            ' remain in the arrays.
            MsgBox(ex.Message.ToString())
        End Try
    End Sub

End Class
