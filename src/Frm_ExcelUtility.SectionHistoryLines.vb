' Builds the text of one report section from the rows in AppStartup.HistoryItems whose section
' code column matches a decoded code, producing one separator-delimited line per matching row.
' Each field is first assigned onto the shared _currentDeductee object and then appended to the
' line, so the order of the steps fixes the column positions in the output. The emitted row number
' comes from RowCounter.RecordNumber, which keeps counting across calls, and the method also
' updates _recordCounter and AppStartup.LicenseKey as it goes. The string fileversion is compared
' as a number against 2010, 2011 and 2012 to switch fields on or off, so it must hold numeric
' text.
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Function BuildReportText2(fileversion As String) As String
        Dim i As Double
        ' Gathers the finished lines; each one already ends with Environment.NewLine, so the
        ' result is the lines joined in HistoryItems order.
        Dim lines As New StringBuilder
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject

        ' UBound makes the loop cover every element; an array whose upper bound is -1 runs no
        ' iterations and the method returns an empty string.
        For i = 0 To UBound(AppStartup.HistoryItems) 'row data
            ' The row's code is trimmed and upper-cased and the decoded code is upper-cased, so
            ' case does not matter, but surrounding spaces are removed only from the row side.
            If AppStartup.HistoryItems(i).tdsExcelSectionCodeColumn1.Trim.ToUpper = StringDecoder.ReadString(28448).ToUpper Then
                Dim myLine As String = ""
                ' The counter is increased before use and never reset here, so if it stands at 4
                ' before the call, the first matching row is numbered 5 and later calls go on from
                ' the last number used.
                RowCounter.RecordNumber += 1
                _currentDeductee.tdsReviseSizeS19Row = RowCounter.RecordNumber
                myLine = myLine + _currentDeductee.tdsReviseSizeS19Row + TextHelper.Seperator()
                _currentDeductee.tdsExcelSectionCodeColumn1 = StringDecoder.ReadString(927)
                myLine = myLine + _currentDeductee.tdsExcelSectionCodeColumn1 + TextHelper.Seperator()
                ' Field three is the form-level _totalAmount, which this loop never changes, so
                ' every line built in one call carries the same value there.
                _currentDeductee.tdsReviseSizeS19PanNo = _totalAmount
                myLine = myLine + _currentDeductee.tdsReviseSizeS19PanNo + TextHelper.Seperator()
                _currentDeductee.tdsReviseSizeS19deducteECode1 = AppStartup.HistoryItems(i).tdsExcelDeducteeCodeColumn3
                myLine = myLine + _currentDeductee.tdsReviseSizeS19deducteECode1 + TextHelper.Seperator()
                _currentDeductee.tdsReviseSizeS19deducteECode2 = ""
                myLine = myLine + _currentDeductee.tdsReviseSizeS19deducteECode2 + TextHelper.Seperator()
                ' Val turns empty or non-numeric text into 0, so such rows take the second code;
                ' for example "250" gives 250 and selects the first code, while "" selects the
                ' second.
                If Val(AppStartup.HistoryItems(i).tdsExcelAmountPaidColumn27) > 0 Then
                    _currentDeductee.tdsReviseSizeS19PaidNatureOfPayment = StringDecoder.ReadString(955)
                Else
                    _currentDeductee.tdsReviseSizeS19PaidNatureOfPayment = StringDecoder.ReadString(958)
                End If
                myLine = myLine + _currentDeductee.tdsReviseSizeS19PaidNatureOfPayment + TextHelper.Seperator()
                ' An empty field is written for this position; the value 1 set just after it is
                ' never written to the line, but the later comparisons against decoded string
                ' 45674 read it.
                _currentDeductee.tdsReviseSizeS19AmtCredited = ""
                myLine = myLine + _currentDeductee.tdsReviseSizeS19AmtCredited + TextHelper.Seperator()
                _currentDeductee.tdsReviseSizeS19AmtCredited = 1
                _currentDeductee.tdsReviseSizeS19BookentryCredited = ""
                myLine = myLine + _currentDeductee.tdsReviseSizeS19BookentryCredited + TextHelper.Seperator()
                _currentDeductee.tdsReviseSizeS19BookentryDebited = ""
                myLine = myLine + _currentDeductee.tdsReviseSizeS19BookentryDebited + TextHelper.Seperator()
                _currentDeductee.tdsReviseSizeS19TdsDeposited = ""
                myLine = myLine + _currentDeductee.tdsReviseSizeS19TdsDeposited + TextHelper.Seperator()
                ' Inside the mode chosen by these two decoded work item codes, rows whose column 9
                ' equals decoded string 958 get blank amount fields here and in several of the
                ' fields that follow.
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    If AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9 = StringDecoder.ReadString(958) Then
                        _currentDeductee.tdsReviseSizeS19PaidTdsDeducted = ""
                    Else
                        _currentDeductee.tdsReviseSizeS19PaidTdsDeducted = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelTdsDeductedColumn14, 5)
                    End If
                Else
                    ' Whether column 14 is empty decides if the field is filled, and the amount
                    ' written comes from column 14.
                    _currentDeductee.tdsReviseSizeS19PaidTdsDeducted = IIf(Len(AppStartup.HistoryItems(i).tdsExcelTdsDeductedColumn14) > 0, AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelTdsDeductedColumn14, 5), "")
                End If
                myLine = myLine + _currentDeductee.tdsReviseSizeS19PaidTdsDeducted + TextHelper.Seperator()
                If AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9 = StringDecoder.ReadString(958) Then
                    If _recordCounter = 1 Then
                        AppStartup.LicenseKey = False
                    Else
                        AppStartup.LicenseKey = True
                    End If
                Else
                    _recordCounter = 1
                    AppStartup.LicenseKey = False
                End If
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    If AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9 = StringDecoder.ReadString(958) Then
                        _currentDeductee.tdsReviseSizeS19BalTdsDeducted = ""
                    Else
                        _currentDeductee.tdsReviseSizeS19BalTdsDeducted = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelTdsDeductedColumn14, 5)
                    End If
                Else
                    ' Outside the special mode this field is formatted from column 14 with no
                    ' emptiness check, unlike the preceding field, which is left blank when column
                    ' 14 is empty.
                    _currentDeductee.tdsReviseSizeS19BalTdsDeducted = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelTdsDeductedColumn14, 5)
                End If
                myLine = myLine + _currentDeductee.tdsReviseSizeS19BalTdsDeducted + TextHelper.Seperator()
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    If AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9 = StringDecoder.ReadString(958) Then
                        _currentDeductee.tdsReviseSizeS19TdsDeductedBase = ""
                    Else
                        ' Whether column 31 is empty decides whether the field is filled, but the
                        ' value written comes from tdsExcelAmtCredited11.
                        _currentDeductee.tdsReviseSizeS19TdsDeductedBase = IIf(Len(AppStartup.HistoryItems(i).tdsExcelPaidBaseColumn31) > 0, AppStartup.HistoryItems(i).tdsExcelAmtCredited11, "")
                    End If
                Else
                    _currentDeductee.tdsReviseSizeS19TdsDeductedBase = IIf(Len(AppStartup.HistoryItems(i).tdsExcelPaidBaseColumn31) > 0, AppStartup.HistoryItems(i).tdsExcelAmtCredited11, "")
                End If
                myLine = myLine + _currentDeductee.tdsReviseSizeS19TdsDeductedBase + TextHelper.Seperator()
                ' Column 31 is written as raw text, without the amount formatting the neighbouring
                ' fields receive.
                _currentDeductee.tdsReviseSizeS19BalTdsDeductedBase = AppStartup.HistoryItems(i).tdsExcelPaidBaseColumn31
                myLine = myLine + _currentDeductee.tdsReviseSizeS19BalTdsDeductedBase + TextHelper.Seperator()
                ' In the special mode the field is blank for matching column 9 rows, filled when
                ' column 54 is numerically above 0, otherwise filled only when fileversion is
                ' below 2010; for example, column 54 "0" gives a filled field with "2009" and a
                ' blank one with "2011".
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    If AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9 = StringDecoder.ReadString(958) Then
                        _currentDeductee.tdsReviseSizeS19TdsDeposited27pay = ""
                    ElseIf Val(Trim(AppStartup.HistoryItems(i).tdsExcelOfPayAllYearColumn54)) > 0 Then
                        _currentDeductee.tdsReviseSizeS19TdsDeposited27pay = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelOfPayAllYearColumn54, 7)
                    ElseIf fileversion < 2010 Then
                        _currentDeductee.tdsReviseSizeS19TdsDeposited27pay = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelOfPayAllYearColumn54, 7)
                    Else
                        _currentDeductee.tdsReviseSizeS19TdsDeposited27pay = ""
                    End If
                Else
                    _currentDeductee.tdsReviseSizeS19TdsDeposited27pay = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelOfPayAllYearColumn54, 7)
                End If
                myLine = myLine + _currentDeductee.tdsReviseSizeS19TdsDeposited27pay + TextHelper.Seperator()
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    If AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9 = StringDecoder.ReadString(958) Then
                        _currentDeductee.tdsReviseSizeS19TdsDeposited27Excess = ""
                    ElseIf Val(Trim(AppStartup.HistoryItems(i).tdsExcelOfPayAllYearColumn54)) > 0 Then
                        ' Whether this field is filled follows the same column 54 test as the
                        ' previous field, but the amount written comes from column 55.
                        _currentDeductee.tdsReviseSizeS19TdsDeposited27Excess = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelOfPayExcessColumn55, 7)
                    ElseIf fileversion < 2010 Then
                        _currentDeductee.tdsReviseSizeS19TdsDeposited27Excess = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelOfPayExcessColumn55, 7)
                    Else
                        _currentDeductee.tdsReviseSizeS19TdsDeposited27Excess = ""
                    End If
                Else
                    _currentDeductee.tdsReviseSizeS19TdsDeposited27Excess = AppStartup.FormatAmountToWidth(AppStartup.HistoryItems(i).tdsExcelOfPayExcessColumn55, 7)
                End If
                myLine = myLine + _currentDeductee.tdsReviseSizeS19TdsDeposited27Excess + TextHelper.Seperator()
                ' CDate throws InvalidCastException when column 26 does not hold text that can be
                ' read as a date (an empty cell included), which stops the whole build; the
                ' deposit date on column 29 below behaves the same way.
                _currentDeductee.tdsReviseSizeS19dateofDeduction = FormatDateKey(CDate(AppStartup.HistoryItems(i).tdsExcelDateOfPayColumn26))
                myLine = myLine + _currentDeductee.tdsReviseSizeS19dateofDeduction + TextHelper.Seperator()
                _currentDeductee.tdsReviseSizeS19dateofDeposit = FormatDateKey(CDate(AppStartup.HistoryItems(i).tdsExcelDateOfDepositColumn29))
                myLine = myLine + _currentDeductee.tdsReviseSizeS19dateofDeposit + TextHelper.Seperator()
                _currentDeductee.tdsReviseSizeS19UtilizedCode = ""
                myLine = myLine + _currentDeductee.tdsReviseSizeS19UtilizedCode + TextHelper.Seperator()
                _currentDeductee.tdsReviseSizeS19UtilizedAmt = ""
                myLine = myLine + _currentDeductee.tdsReviseSizeS19UtilizedAmt + TextHelper.Seperator()
                If fileversion > 2012 Then
                    _currentDeductee.tdsReviseSizeS19ConcessionalCode15 = ""
                ElseIf _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                        _currentDeductee.tdsReviseSizeS19ConcessionalCode15 = AppStartup.HistoryItems(i).tdsExcelDeductionRateColumn53
                    ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                        _currentDeductee.tdsReviseSizeS19ConcessionalCode15 = ResolveReportLabel(Trim(AppStartup.HistoryItems(i).tdsExcelDeductionRateColumn53))
                    ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                        _currentDeductee.tdsReviseSizeS19ConcessionalCode15 = getSectionCode27(Trim(AppStartup.HistoryItems(i).tdsExcelDeductionRateColumn53))
                    ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                        _currentDeductee.tdsReviseSizeS19ConcessionalCode15 = Trim(AppStartup.HistoryItems(i).tdsExcelDeductionRateColumn53)
                    End If
                Else
                    _currentDeductee.tdsReviseSizeS19ConcessionalCode15 = ""
                End If
                myLine = myLine + _currentDeductee.tdsReviseSizeS19ConcessionalCode15 + TextHelper.Seperator()
                If _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                    ' FormatNumber with these arguments keeps a leading zero and uses no
                    ' parentheses and no digit grouping, so "1234.5" becomes "1234.50" and empty
                    ' or non-numeric text becomes "0.00"; the four fields after this one use the
                    ' same format and the same gate.
                    _currentDeductee.tdsReviseTDSDeducted194b = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelReviseTdsDeducted194b), 2, TriState.True, TriState.False, TriState.False)
                Else
                    _currentDeductee.tdsReviseTDSDeducted194b = ""
                End If
                myLine = myLine + _currentDeductee.tdsReviseTDSDeducted194b + TextHelper.Seperator()
                If _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                    _currentDeductee.tdsReviseTDSDeposited194b = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelReviseTdsDeposited194b), 2, TriState.True, TriState.False, TriState.False)
                Else
                    _currentDeductee.tdsReviseTDSDeposited194b = ""
                End If
                myLine = myLine + _currentDeductee.tdsReviseTDSDeposited194b + TextHelper.Seperator()
                If _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                    _currentDeductee.tdsReviseTDSInterest16 = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelReviseTdsInterest16), 2, TriState.True, TriState.False, TriState.False)
                Else
                    _currentDeductee.tdsReviseTDSInterest16 = ""
                End If
                myLine = myLine + _currentDeductee.tdsReviseTDSInterest16 + TextHelper.Seperator()
                If _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                    _currentDeductee.tdsReviseTDSFees16 = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelReviseTdsFees16), 2, TriState.True, TriState.False, TriState.False)
                Else
                    _currentDeductee.tdsReviseTDSFees16 = ""
                End If
                myLine = myLine + _currentDeductee.tdsReviseTDSFees16 + TextHelper.Seperator()
                If _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                    _currentDeductee.tdsReviseAmountDeductedDeclationUnderSection197122 = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelAmountDeductedDeclationUnderSection197122), 2, TriState.True, TriState.False, TriState.False)
                Else
                    _currentDeductee.tdsReviseAmountDeductedDeclationUnderSection197122 = ""
                End If
                myLine = myLine + _currentDeductee.tdsReviseAmountDeductedDeclationUnderSection197122 + TextHelper.Seperator()
                ' This field and the next are formatted with no gate, so every matching row
                ' carries a number here, at least "0.00".
                _currentDeductee.tdsReviseAmountDeductedNilLowerRateCertificates = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelAmountPaidColumn27), 2, TriState.True, TriState.False, TriState.False)
                myLine = myLine + _currentDeductee.tdsReviseAmountDeductedNilLowerRateCertificates + TextHelper.Seperator()
                _currentDeductee.tdsReviseAmtDeductedFromSalary = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelAmtDeductedFromSalary), 2, TriState.True, TriState.False, TriState.False)
                myLine = myLine + _currentDeductee.tdsReviseAmtDeductedFromSalary + TextHelper.Seperator()
                ' Four fixed empty fields follow, keeping the later columns in their positions.
                _currentDeductee.tdsReviseTDSOnInterestDedctcertificate = ""
                myLine = myLine + _currentDeductee.tdsReviseTDSOnInterestDedctcertificate + TextHelper.Seperator()
                _currentDeductee.tdsReviseTDSOnOtherSectionRate = ""
                myLine = myLine + _currentDeductee.tdsReviseTDSOnOtherSectionRate + TextHelper.Seperator()
                _currentDeductee.tdsReviseTDSOnOtherSectionLowerDedc = ""
                myLine = myLine + _currentDeductee.tdsReviseTDSOnOtherSectionLowerDedc + TextHelper.Seperator()
                _currentDeductee.tdsReviseTDSdetailsSerialNoOfForm15g15h = ""
                myLine = myLine + _currentDeductee.tdsReviseTDSdetailsSerialNoOfForm15g15h + TextHelper.Seperator()
                _currentDeductee.tdsReviseaggreTDSDeposited194b = ""
                myLine = myLine + _currentDeductee.tdsReviseaggreTDSDeposited194b + TextHelper.Seperator()
                ' CDbl requires column 3 to be numeric text and throws otherwise; the looked-up
                ' result is passed through Val, so text that cannot be read as a number is written
                ' as "0.00".
                _currentDeductee.tdsReviseAggregatoAmtPaidCredited = FormatNumber(Val(LookupValueByKey(CDbl(AppStartup.HistoryItems(i).tdsExcelDeducteeCodeColumn3))), 2, TriState.True, TriState.False, TriState.False)
                myLine = myLine + _currentDeductee.tdsReviseAggregatoAmtPaidCredited + TextHelper.Seperator()
                _currentDeductee.tdsReviseAggregatoAmtTdsReqDeposited = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelAmountDeductedDeclationUnderSection197122), 2, TriState.True, TriState.False, TriState.False)
                myLine = myLine + _currentDeductee.tdsReviseAggregatoAmtTdsReqDeposited + TextHelper.Seperator()
                If fileversion > 2012 Then
                    _currentDeductee.tdsReviseBSRCode16 = ""
                ElseIf AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    If AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9 = StringDecoder.ReadString(958) Then
                        _currentDeductee.tdsReviseBSRCode16 = ""
                        AppStartup.LicenseKey = True
                    ElseIf _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                        _currentDeductee.tdsReviseBSRCode16 = AppStartup.HistoryItems(i).tdsExcelBSRCodeColumn43
                    Else
                        _currentDeductee.tdsReviseBSRCode16 = ""
                    End If
                ElseIf _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                    _currentDeductee.tdsReviseBSRCode16 = AppStartup.HistoryItems(i).tdsExcelBSRCodeColumn43
                Else
                    _currentDeductee.tdsReviseBSRCode16 = ""
                End If
                myLine = myLine + _currentDeductee.tdsReviseBSRCode16 + TextHelper.Seperator()
                If _currentDeductee.tdsReviseSizeS19AmtCredited = StringDecoder.ReadString(45674) Then
                    _currentDeductee.tdsRevisededucteeCategoriesColumn9 = AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9
                Else
                    _currentDeductee.tdsRevisededucteeCategoriesColumn9 = AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9
                End If
                ' Column 9 is copied as-is, without trimming or formatting.
                myLine = myLine + _currentDeductee.tdsRevisededucteeCategoriesColumn9 + TextHelper.Seperator()
                _currentDeductee.tdsReviseSection12DateOfDeduction = ""
                myLine = myLine + _currentDeductee.tdsReviseSection12DateOfDeduction + TextHelper.Seperator()
                ' This field is formatted only when fileversion is above 2011 and is blank
                ' otherwise; for example, "2012" turns it on and "2011" leaves it empty.
                If fileversion > 2011 Then
                    _currentDeductee.tdsReviseSection12AmtDeducted = FormatNumber(Val(AppStartup.HistoryItems(i).tdsExcelReviseSection12AmtDeducted), 2, TriState.True, TriState.False, TriState.False)
                Else
                    _currentDeductee.tdsReviseSection12AmtDeducted = ""
                End If
                myLine = myLine + _currentDeductee.tdsReviseSection12AmtDeducted + TextHelper.Seperator()
                ' The last field carries its own trailing separator, so every line ends with a
                ' separator; it is filled from the row only above fileversion 2012 and when column
                ' 9 does not match decoded string 958.
                If fileversion > 2012 Then
                    If AppStartup.HistoryItems(i).tdsExceldeducteeCategoriesColumn9 = StringDecoder.ReadString(958) Then
                        _currentDeductee.tdsEdlBalanceAtTheEndOfReturnPeriodColumn484950Outstanding = "" & TextHelper.Seperator()
                    Else
                        _currentDeductee.tdsEdlBalanceAtTheEndOfReturnPeriodColumn484950Outstanding = AppStartup.HistoryItems(i).tdsExcelEdlBalanceAtTheEndOfReturnPeriodColumn484950Outstanding & TextHelper.Seperator()
                    End If
                Else
                    _currentDeductee.tdsEdlBalanceAtTheEndOfReturnPeriodColumn484950Outstanding = "" & TextHelper.Seperator()
                End If
                ' The whole line, including that trailing separator, goes through xplaceHidetxt
                ' before the newline is added, so the newline itself is never passed to that
                ' function.
                myLine = xplaceHidetxt(myLine & _currentDeductee.tdsEdlBalanceAtTheEndOfReturnPeriodColumn484950Outstanding) & Environment.NewLine
                lines.Append(myLine)
            End If
        Next
        ' Returns an empty string when no row matches the section code.
        Return lines.ToString()
    End Function

End Class
