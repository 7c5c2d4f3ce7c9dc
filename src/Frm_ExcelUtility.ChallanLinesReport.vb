' Builds a tab-separated text block for a spreadsheet, with one challan line per summary item
' followed by that challan's deductee lines. Each line's columns are first stored in fields of the
' form-level _currentDeductee and then appended with TextHelper.Separator() after every column.
' Columns are chosen by the item's StatusCode, its deposit and CIN/BSR values, the assessment year
' and AppStartup.DownloadUrl. The shared counters RowCounter.RecordNumber and _recordCounter carry
' state from one item to the next. Any exception ends the whole build with Nothing.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Emits one tab-separated challan line for each summary item with a positive Total26Q,
    ''' each followed by its deductee lines from BuildDeducteeLines. On any exception it shows and
    ''' logs the error and returns Nothing, so callers get no partial text.
    ''' </summary>
    Private Function BuildReport(ByVal mAssYr As String) As String
        ' Any failure in any row, such as a non-numeric mAssYr reaching CDbl or an unparsable
        ' DepositDate reaching CDate, jumps to the Catch, and the rows already built are
        ' discarded.
        Try

            Dim fso = New Scripting.FileSystemObject
            Dim txtExcel As String
            Dim kk As Double
            ' Collects each finished challan line, followed by its deductee block, in summary-item
            ' order.
            Dim strExcelDump As New System.Text.StringBuilder

            ' Uses the same index kk into HistoryRows on the replacement path at 38, so
            ' HistoryRows needs at least as many entries as SummaryItems. A shorter array throws
            ' and ends up in the Catch.
            For kk = 0 To UBound(AppStartup.SummaryItems)
                ' Val turns blank or non-numeric text into 0, so such items are skipped just like
                ' zero or negative totals and never advance the record counter.
                If Val(AppStartup.SummaryItems(kk).Total26Q) <= 0 Then
                    Continue For
                End If
                txtExcel = ""
                ' RecordNumber is shared and is not reset here, so numbering continues from
                ' whatever value it already held. For example, if it held 3, the first emitted
                ' challan gets SrNo "4".
                RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                _currentDeductee.SrNo = CStr(RowCounter.RecordNumber)
                txtExcel = txtExcel & _currentDeductee.SrNo & TextHelper.Separator()
                ' The same decoded TAN text and the same _totalAmount value are written on every
                ' challan line of the report.
                _currentDeductee.TanNo = StringDecoder.ReadString(927)
                txtExcel = txtExcel & _currentDeductee.TanNo & TextHelper.Separator()
                _currentDeductee.AmountText = CStr(_totalAmount)
                txtExcel = txtExcel & _currentDeductee.AmountText & TextHelper.Separator()
                ' In consolidated mode the serial comes from NextCounter(). Otherwise the item's
                ' own Total26Q text is used as the serial.
                If FlagConsolidate = True Then
                    _currentDeductee.SerialValue = CStr(NextCounter())
                Else
                    _currentDeductee.SerialValue = AppStartup.SummaryItems(kk).Total26Q
                End If
                ' A serial that equals 42 is swapped for HistoryRows(kk).Total26Q at the same
                ' index. CDbl throws on a non-numeric serial.
                If CDbl(_currentDeductee.SerialValue) = 42 Then
                    _currentDeductee.SerialValue = AppStartup.HistoryRows(kk).Total26Q
                End If

                txtExcel = txtExcel & _currentDeductee.SerialValue & TextHelper.Separator()

                _currentDeductee.DeducteeCount = CStr(CountDeducteeRowsSecond(Val(AppStartup.SummaryItems(kk).Total26Q)))
                txtExcel = txtExcel & _currentDeductee.DeducteeCount & TextHelper.Separator()
                ' A positive TotalDeposited picks one decoded flag and anything else picks the
                ' other. The second flag value is compared again at 179 to decide whether remarks
                ' are dropped.
                If Val(AppStartup.SummaryItems(kk).TotalDeposited) > 0 Then
                    _currentDeductee.DepositFlag = StringDecoder.ReadString(955)
                Else
                    _currentDeductee.DepositFlag = StringDecoder.ReadString(958)
                End If
                txtExcel = txtExcel & _currentDeductee.DepositFlag & TextHelper.Separator()

                ' Four empty columns hold positions so that later columns stay aligned.
                _currentDeductee.Blank1 = ""
                txtExcel = txtExcel & _currentDeductee.Blank1 & TextHelper.Separator()
                _currentDeductee.Blank2 = ""
                txtExcel = txtExcel & _currentDeductee.Blank2 & TextHelper.Separator()
                _currentDeductee.Blank3 = ""
                txtExcel = txtExcel & _currentDeductee.Blank3 & TextHelper.Separator()
                _currentDeductee.Blank4 = ""
                txtExcel = txtExcel & _currentDeductee.Blank4 & TextHelper.Separator()

                ' This only updates AppStartup.LicenseKey with the text "True" or "False" and
                ' writes no column. An item with a different status resets _recordCounter to 1,
                ' and nothing here increments it.
                If AppStartup.SummaryItems(kk).StatusCode = StringDecoder.ReadString(958) Then
                    If _recordCounter = 1 Then
                        AppStartup.LicenseKey = CStr(False)
                    Else
                        AppStartup.LicenseKey = CStr(True)
                    End If
                Else
                    _recordCounter = 1
                    AppStartup.LicenseKey = CStr(False)
                End If

                ' The challan reference is written only when a CIN is present. The second copy at
                ' 76 depends instead on whether a BSR code is present.
                _currentDeductee.ChallanRefText = CStr(IIf(Len(AppStartup.SummaryItems(kk).ChallanCin) > 0, AppStartup.SummaryItems(kk).ChallanRef, ""))
                txtExcel = txtExcel & _currentDeductee.ChallanRefText & TextHelper.Separator()
                _currentDeductee.ChallanCinText = AppStartup.SummaryItems(kk).ChallanCin
                txtExcel = txtExcel & _currentDeductee.ChallanCinText & TextHelper.Separator()
                _currentDeductee.ChallanRefText2 = CStr(IIf(Len(AppStartup.SummaryItems(kk).BsrCode) > 0, AppStartup.SummaryItems(kk).ChallanRef, ""))
                txtExcel = txtExcel & _currentDeductee.ChallanRefText2 & TextHelper.Separator()
                ' The BSR code is shown, passed through FormatAmountToWidth with width 5, only for
                ' the decoded status value. Every other status leaves this column empty.
                If AppStartup.SummaryItems(kk).StatusCode = StringDecoder.ReadString(958) Then
                    _currentDeductee.BsrCodeText = AppStartup.FormatAmountToWidth(AppStartup.SummaryItems(kk).BsrCode, 5)
                Else
                    _currentDeductee.BsrCodeText = ""
                End If
                txtExcel = txtExcel & _currentDeductee.BsrCodeText & TextHelper.Separator()
                _currentDeductee.Blank5 = ""
                txtExcel = txtExcel & _currentDeductee.Blank5 & TextHelper.Separator()

                ' For that status, the serial is shown at width 7 only when the year is above
                ' 2009. For example, mAssYr "2009" gives an empty column. For other statuses the
                ' serial is shown only when a CIN exists.
                If AppStartup.SummaryItems(kk).StatusCode = StringDecoder.ReadString(958) Then
                    If Val(mAssYr) > 2009 Then
                        _currentDeductee.ChallanSerialText = AppStartup.FormatAmountToWidth(AppStartup.SummaryItems(kk).ChallanSerialNo, 7)
                    ElseIf Len(Trim(AppStartup.SummaryItems(kk).ChallanSerialNo)) > 0 Then
                        _currentDeductee.ChallanSerialText = ""
                    Else
                        _currentDeductee.ChallanSerialText = ""
                    End If
                ElseIf Len(AppStartup.SummaryItems(kk).ChallanCin) > 0 Then
                    _currentDeductee.ChallanSerialText = AppStartup.FormatAmountToWidth(AppStartup.SummaryItems(kk).ChallanSerialNo, 7)
                Else
                    _currentDeductee.ChallanSerialText = ""
                End If
                txtExcel = txtExcel & _currentDeductee.ChallanSerialText & TextHelper.Separator()
                _currentDeductee.Blank6 = ""
                txtExcel = txtExcel & _currentDeductee.Blank6 & TextHelper.Separator()
                ' CDate needs a parseable DepositDate. An empty or invalid date throws and the
                ' whole report becomes Nothing.
                _currentDeductee.DepositDateText = FormatDateKey(CDate(AppStartup.SummaryItems(kk).DepositDate))
                txtExcel = txtExcel & _currentDeductee.DepositDateText & TextHelper.Separator()
                _currentDeductee.Blank7 = ""
                txtExcel = txtExcel & _currentDeductee.Blank7 & TextHelper.Separator()
                _currentDeductee.Blank8 = ""
                txtExcel = txtExcel & _currentDeductee.Blank8 & TextHelper.Separator()

                ' Years above 2012 leave the section code empty. Otherwise the mapping depends on
                ' which of four decoded values DownloadUrl matches. If none matches,
                ' SectionCodeText is not assigned, so the column repeats whatever the previous
                ' challan left in _currentDeductee.
                If Val(mAssYr) > 2012 Then
                    _currentDeductee.SectionCodeText = ""
                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                    _currentDeductee.SectionCodeText = AppStartup.SummaryItems(kk).SectionCode
                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                    _currentDeductee.SectionCodeText = ResolveReportLabel(Trim(AppStartup.SummaryItems(kk).SectionCode))
                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                    _currentDeductee.SectionCodeText = getSectionCode27(Trim(AppStartup.SummaryItems(kk).SectionCode))
                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                    _currentDeductee.SectionCodeText = Trim(AppStartup.SummaryItems(kk).SectionCode)
                End If
                txtExcel = txtExcel & _currentDeductee.SectionCodeText & TextHelper.Separator()

                ' The amounts use two decimals, a leading zero and no grouping or parentheses. For
                ' example, Val("1234.5") prints "1234.50", ".5" prints "0.50", and blank text
                ' prints "0.00".
                _currentDeductee.TaxText = FormatNumber(Val(AppStartup.SummaryItems(kk).TaxAmount), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.TaxText & TextHelper.Separator()
                _currentDeductee.SurchargeText = FormatNumber(Val(AppStartup.SummaryItems(kk).SurchargeAmount), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.SurchargeText & TextHelper.Separator()
                _currentDeductee.CessText = FormatNumber(Val(AppStartup.SummaryItems(kk).CessAmount), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.CessText & TextHelper.Separator()
                _currentDeductee.InterestText = FormatNumber(Val(AppStartup.SummaryItems(kk).InterestAmount), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.InterestText & TextHelper.Separator()
                _currentDeductee.OthersText = FormatNumber(Val(AppStartup.SummaryItems(kk).OtherAmount), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.OthersText & TextHelper.Separator()
                _currentDeductee.TotalDepositedText = FormatNumber(Val(AppStartup.SummaryItems(kk).TotalDeposited), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.TotalDepositedText & TextHelper.Separator()
                _currentDeductee.Blank9 = ""
                txtExcel = txtExcel & _currentDeductee.Blank9 & TextHelper.Separator()

                ' Each of the five ComputeFilteredValue functions receives the item's Total26Q as
                ' a Double, and each result is formatted the same way as the amounts above.
                _currentDeductee.Filtered1Text = FormatNumber(ComputeFilteredValue1(CDbl(AppStartup.SummaryItems(kk).Total26Q)), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.Filtered1Text & TextHelper.Separator()
                _currentDeductee.Filtered2Text = FormatNumber(ComputeFilteredValue2(CDbl(AppStartup.SummaryItems(kk).Total26Q)), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.Filtered2Text & TextHelper.Separator()
                _currentDeductee.Filtered3Text = FormatNumber(ComputeFilteredValue3(CDbl(AppStartup.SummaryItems(kk).Total26Q)), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.Filtered3Text & TextHelper.Separator()
                _currentDeductee.Filtered4Text = FormatNumber(ComputeFilteredValue4(CDbl(AppStartup.SummaryItems(kk).Total26Q)), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.Filtered4Text & TextHelper.Separator()
                _currentDeductee.Filtered5Text = FormatNumber(ComputeFilteredValue5(CDbl(AppStartup.SummaryItems(kk).Total26Q)), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.Filtered5Text & TextHelper.Separator()

                _currentDeductee.InterestApportionedText = FormatNumber(Val(AppStartup.SummaryItems(kk).InterestApportioned), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.InterestApportionedText & TextHelper.Separator()
                _currentDeductee.OthersApportionedText = FormatNumber(Val(AppStartup.SummaryItems(kk).OthersApportioned), 2, TriState.True, TriState.False, TriState.False)
                txtExcel = txtExcel & _currentDeductee.OthersApportionedText & TextHelper.Separator()

                ' The minor head is empty for the decoded status value and for items with nothing
                ' deposited. A deposited item with a blank MinorHead gets the decoded default text
                ' instead.
                If AppStartup.SummaryItems(kk).StatusCode = StringDecoder.ReadString(958) Then
                    _currentDeductee.MinorHeadText = ""
                ElseIf Val(AppStartup.SummaryItems(kk).TotalDeposited) > 0 Then
                    If Trim(AppStartup.SummaryItems(kk).MinorHead) = "" Then
                        _currentDeductee.MinorHeadText = StringDecoder.ReadString(21330)
                    Else
                        _currentDeductee.MinorHeadText = AppStartup.SummaryItems(kk).MinorHead
                    End If
                Else
                    _currentDeductee.MinorHeadText = ""
                End If
                txtExcel = txtExcel & _currentDeductee.MinorHeadText & TextHelper.Separator()
                _currentDeductee.StatusCodeText = AppStartup.SummaryItems(kk).StatusCode
                txtExcel = txtExcel & _currentDeductee.StatusCodeText & TextHelper.Separator()
                _currentDeductee.Blank10 = ""
                txtExcel = txtExcel & _currentDeductee.Blank10 & TextHelper.Separator()

                ' The fee column holds a value only when the year is above 2011 and is empty
                ' otherwise, but the column itself is always present.
                If CDbl(mAssYr) > 2011 Then
                    _currentDeductee.FeeText = FormatNumber(Val(AppStartup.SummaryItems(kk).FeeAmount), 2, TriState.True, TriState.False, TriState.False)
                Else
                    _currentDeductee.FeeText = ""
                End If
                txtExcel = txtExcel & _currentDeductee.FeeText & TextHelper.Separator()

                ' Remarks appear only for years above 2012, and only when neither the deposit flag
                ' nor the status equals the decoded value from 958.
                If CDbl(mAssYr) > 2012 Then
                    If _currentDeductee.DepositFlag = StringDecoder.ReadString(958) Or AppStartup.SummaryItems(kk).StatusCode = StringDecoder.ReadString(958) Then
                        _currentDeductee.RemarksText = ""
                    Else
                        _currentDeductee.RemarksText = AppStartup.SummaryItems(kk).Remarks
                    End If
                Else
                    _currentDeductee.RemarksText = ""
                End If

                ' xplaceHidetxt is applied to the whole assembled line, trailing separator
                ' included, before the newline is added.
                txtExcel = xplaceHidetxt(txtExcel & _currentDeductee.RemarksText & TextHelper.Separator()) & System.Environment.NewLine

                strExcelDump.Append(txtExcel)
                ' The deductee block is appended right after its challan line. It receives the
                ' numeric total, the final serial (after any replacement at 38) and the total
                ' number of summary items, not the number actually emitted.
                strExcelDump.Append(BuildDeducteeLines(CDbl(AppStartup.SummaryItems(kk).Total26Q), CDbl(_currentDeductee.SerialValue), mAssYr, UBound(AppStartup.SummaryItems) + 1))
            Next

            ' If every item was skipped, the result is an empty string rather than Nothing.
            Return strExcelDump.ToString

        Catch ex As Exception
            ' The message includes the current record number and serial so the failing challan can
            ' be identified. After logging, the function falls through and returns Nothing.
            MsgBox(CStr(LicenseValidator.CharIndex) & StringDecoder.ReadString(85393) & CStr(RowCounter.RecordNumber) & StringDecoder.ReadString(85410) & _currentDeductee.SerialValue)
            AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(85437) & AppStartup.DownloadUrl, StringDecoder.ReadString(85450))

        End Try

    End Function

End Class
