' Builds one separator-delimited text line for each row of _dataTable that passes HasName, has no
' matching row in _sourceTable, and passes a late-bound property check. Each field is first stored
' on the shared _currentDeductee object and then appended in a fixed order, so the order of the
' appends is the record layout. The value of a field depends on the active work item code, the
' numeric fiscal year, the row's entry-type column and AppStartup.DownloadUrl. All lines are
' passed to LicenseValidator.LogWriter in a single write. The method also changes shared state:
' RowCounter.RecordNumber and AppStartup.LicenseKey.
Imports System.Text
Imports Scripting
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' fiscalYear must be a numeric string, because it goes through CDbl in several branches. A
    ''' value such as "FY13" throws, the Catch shows a message box, and the method returns Nothing.
    ''' </summary>
    Private Function BuildExcelReport(fiscalYear As String) As String
        Dim strCompanyViewLog As New StringBuilder
        Dim objfso As New FileSystemObject
        Dim text As String
        Dim namedRows As IEnumerable(Of DataRow)
        Dim rowFilter As IndexedValueRowFilter = Nothing
        Try
            ' The query is deferred, so HasName and SelectNamedRow run only as the For Each
            ' enumerates it. Anything they throw is therefore raised inside the loop and handled
            ' by the same Catch.
            namedRows = _dataTable.AsEnumerable().Where(AddressOf HasName).Select(AddressOf SelectNamedRow)

            For Each currentRow As DataRow In namedRows
                ' A new filter is built for each named row and given the previous filter. Its Row
                ' is set before its MatchesIndexedValue method is used as the predicate over
                ' _sourceTable.
                rowFilter = New IndexedValueRowFilter(rowFilter)
                rowFilter.Row = currentRow
                ' A line is emitted only when no source row matches. Distinct does not change
                ' whether the count is zero. Count scans all of _sourceTable for every named row,
                ' so the cost grows as named rows times source rows.
                If _sourceTable.AsEnumerable().Where(AddressOf rowFilter.MatchesIndexedValue).Select(AddressOf SelectMatchedRow).Distinct().Count() = 0 Then
                    ' Two late-bound property reads through CallByName are made on the value in
                    ' one column, and the result is compared with a decoded string. Rows that fail
                    ' this test are skipped silently and do not advance the serial counter.
                    If CallByName(CallByName(currentRow(StringDecoder.ReadString(53621)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(52093) Then
                        text = ""

                        ' The counter is shared and is not reset in this method. Serial numbers
                        ' therefore go up only for emitted lines and carry on from any earlier
                        ' value.
                        RowCounter.RecordNumber += 1
                        _currentDeductee.SerialNo = CStr(RowCounter.RecordNumber)
                        ' Every field is followed by TextHelper.Separator(). Inserting, removing
                        ' or reordering an append shifts every later column in the output.
                        text = text & _currentDeductee.SerialNo & TextHelper.Separator()
                        _currentDeductee.RecordType = StringDecoder.ReadString(927)
                        text = text & _currentDeductee.RecordType & TextHelper.Separator()
                        ' _totalAmount is a form-level value, so every line in one run carries the
                        ' same total.
                        _currentDeductee.TotalAmount = CStr(_totalAmount)
                        text = text & _currentDeductee.TotalAmount & TextHelper.Separator()
                        _currentDeductee.RowKey = CStr(currentRow(StringDecoder.ReadString(24119)))
                        text = text & _currentDeductee.RowKey & TextHelper.Separator()
                        _currentDeductee.Reserved1 = ""
                        text = text & _currentDeductee.Reserved1 & TextHelper.Separator()

                        ' Val returns 0 for non-numeric text, so a value such as "abc" falls into
                        ' the Else flag. The same column later feeds TotalTaxAmount.
                        If Val(currentRow(StringDecoder.ReadString(52835))) > 0 Then
                            _currentDeductee.EntryFlag = StringDecoder.ReadString(955)
                        Else
                            _currentDeductee.EntryFlag = StringDecoder.ReadString(958)
                        End If
                        text = text & _currentDeductee.EntryFlag & TextHelper.Separator()

                        ' An empty ModeFlag is written to the line, and then ModeFlag is set to
                        ' "1". Every later comparison against ReadString(45674) therefore sees
                        ' "1", not the empty value that appears in the output.
                        _currentDeductee.ModeFlag = ""
                        text = text & _currentDeductee.ModeFlag & TextHelper.Separator()
                        _currentDeductee.ModeFlag = CStr(1)
                        _currentDeductee.Reserved2 = ""
                        text = text & _currentDeductee.Reserved2 & TextHelper.Separator()
                        _currentDeductee.Reserved3 = ""
                        text = text & _currentDeductee.Reserved3 & TextHelper.Separator()
                        _currentDeductee.Reserved4 = ""
                        text = text & _currentDeductee.Reserved4 & TextHelper.Separator()

                        ' For the two matched work item codes, a row whose entry-type column
                        ' equals ReadString(958) gets this field left blank. Several fields below
                        ' follow the same pattern.
                        If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                            If currentRow(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.DeducteeRef = ""
                            Else
                                _currentDeductee.DeducteeRef = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(53034))), 5)
                            End If
                        Else
                            ' IIf evaluates both arms, so FormatAmountToWidth runs even when the
                            ' length test fails and its result is thrown away. A value that makes
                            ' it throw aborts the whole run.
                            _currentDeductee.DeducteeRef = CStr(IIf(Len(currentRow(StringDecoder.ReadString(53034))) > 0, AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(53578))), 5), ""))
                        End If
                        text = text & _currentDeductee.DeducteeRef & TextHelper.Separator()

                        ' When the row's entry type is not the ReadString(958) value,
                        ' _recordCounter is reset to 1 and LicenseKey is set to "False". When it
                        ' is that value, LicenseKey is "False" only while _recordCounter is still
                        ' 1. Nothing in this method increments _recordCounter.
                        If currentRow(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                            If _recordCounter = 1 Then
                                AppStartup.LicenseKey = CStr(False)
                            Else
                                AppStartup.LicenseKey = CStr(True)
                            End If
                        Else
                            _recordCounter = 1
                            AppStartup.LicenseKey = CStr(False)
                        End If

                        If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                            If currentRow(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.PartyRef = ""
                            Else
                                _currentDeductee.PartyRef = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(53034))), 5)
                            End If
                        Else
                            _currentDeductee.PartyRef = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(53034))), 5)
                        End If
                        text = text & _currentDeductee.PartyRef & TextHelper.Separator()

                        If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                            If currentRow(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.PartyCode = ""
                            Else
                                _currentDeductee.PartyCode = CStr(IIf(Len(currentRow(StringDecoder.ReadString(53061))) > 0, currentRow(StringDecoder.ReadString(53578)), ""))
                            End If
                        Else
                            _currentDeductee.PartyCode = CStr(IIf(Len(currentRow(StringDecoder.ReadString(53061))) > 0, currentRow(StringDecoder.ReadString(53578)), ""))
                        End If
                        text = text & _currentDeductee.PartyCode & TextHelper.Separator()
                        _currentDeductee.PartyName = CStr(currentRow(StringDecoder.ReadString(53061)))
                        text = text & _currentDeductee.PartyName & TextHelper.Separator()

                        ' For the two matched work items, a non-blank-type row gets a width-7
                        ' value when Val(Trim(...)) of the column is above 0, or when the fiscal
                        ' year is before 2010. For example, a column value of "0" with fiscalYear
                        ' "2009" is formatted, but with "2015" it is blank.
                        If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                            If currentRow(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.ChallanNo = ""
                            ElseIf Val(Trim(CStr(currentRow(StringDecoder.ReadString(53500))))) > 0 Then
                                _currentDeductee.ChallanNo = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(53500))), 7)
                            ElseIf CDbl(fiscalYear) < 2010 Then
                                _currentDeductee.ChallanNo = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(53500))), 7)
                            Else
                                _currentDeductee.ChallanNo = ""
                            End If
                        Else
                            _currentDeductee.ChallanNo = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(53500))), 7)
                        End If
                        text = text & _currentDeductee.ChallanNo & TextHelper.Separator()

                        ' This field uses the same challan-column test as ChallanNo but formats a
                        ' different column, so the two fields are blank or filled together.
                        If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                            If currentRow(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.BsrCode = ""
                            ElseIf Val(Trim(CStr(currentRow(StringDecoder.ReadString(53500))))) > 0 Then
                                _currentDeductee.BsrCode = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(52911))), 7)
                            ElseIf CDbl(fiscalYear) < 2010 Then
                                _currentDeductee.BsrCode = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(52911))), 7)
                            Else
                                _currentDeductee.BsrCode = ""
                            End If
                        Else
                            _currentDeductee.BsrCode = AppStartup.FormatAmountToWidth(CStr(currentRow(StringDecoder.ReadString(52911))), 7)
                        End If
                        text = text & _currentDeductee.BsrCode & TextHelper.Separator()

                        _currentDeductee.PaymentDate = FormatDateKey(CDate(currentRow(StringDecoder.ReadString(53523))))
                        text = text & _currentDeductee.PaymentDate & TextHelper.Separator()
                        _currentDeductee.DeductionDate = FormatDateKey(CDate(currentRow(StringDecoder.ReadString(52926))))
                        text = text & _currentDeductee.DeductionDate & TextHelper.Separator()
                        _currentDeductee.Reserved5 = ""
                        text = text & _currentDeductee.Reserved5 & TextHelper.Separator()
                        _currentDeductee.Reserved6 = ""
                        text = text & _currentDeductee.Reserved6 & TextHelper.Separator()

                        ' For years up to 2012 with a matching ModeFlag, the DownloadUrl chain
                        ' chooses the lookup. If no DownloadUrl value matches, SectionCode keeps
                        ' whatever the previous row left on the shared _currentDeductee.
                        If CDbl(fiscalYear) > 2012 Then
                            _currentDeductee.SectionCode = ""
                        ElseIf _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                                _currentDeductee.SectionCode = CStr(currentRow(StringDecoder.ReadString(52677)))
                            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                                _currentDeductee.SectionCode = ResolveReportLabel(Trim(CStr(currentRow(StringDecoder.ReadString(52677)))))
                            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                _currentDeductee.SectionCode = getSectionCode27(Trim(CStr(currentRow(StringDecoder.ReadString(52677)))))
                            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                                _currentDeductee.SectionCode = Trim(CStr(currentRow(StringDecoder.ReadString(52677))))
                            End If
                        Else
                            _currentDeductee.SectionCode = ""
                        End If
                        text = text & _currentDeductee.SectionCode & TextHelper.Separator()

                        If _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                            ' FormatNumber gives two decimals with a leading zero, no parentheses
                            ' for negatives and no digit grouping. For example, Val("1234.5")
                            ' becomes "1234.50".
                            _currentDeductee.TaxAmount = FormatNumber(Val(currentRow(StringDecoder.ReadString(52692))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.TaxAmount = ""
                        End If
                        text = text & _currentDeductee.TaxAmount & TextHelper.Separator()

                        If _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.SurchargeAmount = FormatNumber(Val(currentRow(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.SurchargeAmount = ""
                        End If
                        text = text & _currentDeductee.SurchargeAmount & TextHelper.Separator()

                        If _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.CessAmount = FormatNumber(Val(currentRow(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.CessAmount = ""
                        End If
                        text = text & _currentDeductee.CessAmount & TextHelper.Separator()

                        If _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.InterestAmount = FormatNumber(Val(currentRow(StringDecoder.ReadString(52744))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.InterestAmount = ""
                        End If
                        text = text & _currentDeductee.InterestAmount & TextHelper.Separator()

                        If _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.OtherAmount = FormatNumber(Val(currentRow(StringDecoder.ReadString(52779))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.OtherAmount = ""
                        End If
                        text = text & _currentDeductee.OtherAmount & TextHelper.Separator()

                        ' TotalTaxAmount and DepositedAmount are written on every line, whatever
                        ' the ModeFlag.
                        _currentDeductee.TotalTaxAmount = FormatNumber(Val(currentRow(StringDecoder.ReadString(52835))), 2, TriState.True, TriState.False, TriState.False)
                        text = text & _currentDeductee.TotalTaxAmount & TextHelper.Separator()
                        _currentDeductee.DepositedAmount = FormatNumber(Val(currentRow(StringDecoder.ReadString(53457))), 2, TriState.True, TriState.False, TriState.False)
                        text = text & _currentDeductee.DepositedAmount & TextHelper.Separator()
                        _currentDeductee.Reserved7 = ""
                        text = text & _currentDeductee.Reserved7 & TextHelper.Separator()
                        _currentDeductee.Reserved8 = ""
                        text = text & _currentDeductee.Reserved8 & TextHelper.Separator()
                        _currentDeductee.Reserved9 = ""
                        text = text & _currentDeductee.Reserved9 & TextHelper.Separator()
                        _currentDeductee.Reserved10 = ""
                        text = text & _currentDeductee.Reserved10 & TextHelper.Separator()
                        _currentDeductee.Reserved11 = ""
                        text = text & _currentDeductee.Reserved11 & TextHelper.Separator()
                        ' The lookup key is the same column written earlier as RowKey. CDbl throws
                        ' if that column holds non-numeric text.
                        _currentDeductee.LookupAmount = FormatNumber(Val(LookupValueByKey(CDbl(currentRow(StringDecoder.ReadString(24119))))), 2, TriState.True, TriState.False, TriState.False)
                        text = text & _currentDeductee.LookupAmount & TextHelper.Separator()
                        ' This reads the same column as OtherAmount but is not gated by ModeFlag.
                        _currentDeductee.OtherAmountTotal = FormatNumber(Val(currentRow(StringDecoder.ReadString(52779))), 2, TriState.True, TriState.False, TriState.False)
                        text = text & _currentDeductee.OtherAmountTotal & TextHelper.Separator()

                        ' For years after 2012, ChequeNo is always empty. For the two matched work
                        ' items, a blank-type row also sets LicenseKey to "True" at this point,
                        ' after the earlier assignment.
                        If CDbl(fiscalYear) > 2012 Then
                            _currentDeductee.ChequeNo = ""
                        ElseIf AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                            If currentRow(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.ChequeNo = ""
                                AppStartup.LicenseKey = CStr(True)
                            ElseIf _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                                _currentDeductee.ChequeNo = CStr(currentRow(StringDecoder.ReadString(52888)))
                            Else
                                _currentDeductee.ChequeNo = ""
                            End If
                        ElseIf _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.ChequeNo = CStr(currentRow(StringDecoder.ReadString(52888)))
                        Else
                            _currentDeductee.ChequeNo = ""
                        End If
                        text = text & _currentDeductee.ChequeNo & TextHelper.Separator()

                        ' Either branch writes the raw entry-type column value.
                        If _currentDeductee.ModeFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.EntryType = CStr(currentRow(StringDecoder.ReadString(52973)))
                        Else
                            _currentDeductee.EntryType = CStr(currentRow(StringDecoder.ReadString(52973)))
                        End If
                        text = text & _currentDeductee.EntryType & TextHelper.Separator()
                        _currentDeductee.Reserved12 = ""
                        text = text & _currentDeductee.Reserved12 & TextHelper.Separator()

                        ' The fee column is included only from fiscal year 2012 on, because "2011"
                        ' gives 2011 > 2011, which is false. Earlier years write an empty field.
                        If CDbl(fiscalYear) > 2011 Then
                            _currentDeductee.FeeAmount = FormatNumber(Val(currentRow(StringDecoder.ReadString(52820))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.FeeAmount = ""
                        End If
                        text = text & _currentDeductee.FeeAmount & TextHelper.Separator()

                        ' Both branches end the Remarks value with one separator, either as an
                        ' empty field or as the column value, so every line has the same field
                        ' count. Remarks appear only after 2012 and for rows that are not
                        ' blank-type.
                        If CDbl(fiscalYear) > 2012 Then
                            If currentRow(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.Remarks = TextHelper.Separator() & ""
                            Else
                                _currentDeductee.Remarks = CStr(currentRow(StringDecoder.ReadString(53096)) & TextHelper.Separator())
                            End If
                        Else
                            _currentDeductee.Remarks = TextHelper.Separator() & ""
                        End If

                        ' xplaceHidetxt is applied to the whole assembled line before the newline
                        ' is added, so it sees every field at once.
                        text = xplaceHidetxt(text & _currentDeductee.Remarks) & Environment.NewLine
                        strCompanyViewLog.Append(text)
                    End If
                End If
            Next

            ' All accumulated lines go to the writer in one call, so a failure in any row means
            ' none of them are written.
            LicenseValidator.LogWriter.Write(strCompanyViewLog)
            strCompanyViewLog.Clear()
            Return strCompanyViewLog.ToString

        Catch ex As Exception
            ' Shows the serial counter at the point of failure, with the error message. It
            ' already counts the failing row if the increment had run.
            MsgBox(RowCounter.RecordNumber & Environment.NewLine & ex.Message)

        End Try
        ' This is reached only after the Catch, because the Try block returns on its own path.
        Return Nothing
    End Function

End Class
