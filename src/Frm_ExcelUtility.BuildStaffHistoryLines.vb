' Turns the history sections belonging to one staff ID into text lines, one line per matching
' section, and returns them as a single string. It first scans the workbook's summary sheet to set
' _isTemplateLoaded. It then walks AppStartup.HistorySections, filling the shared _currentChallan
' field by field and appending each value plus TextHelper.Separator to the row, so the order of
' the appends is the column layout of the output. Most fields depend on the section's EntryMode,
' which is compared against decoded strings, and on FinancialYear thresholds of above 2012 and
' 2016 or later. RowCounter.RecordNumber is shared state that keeps growing from one call to the
' next.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one text line for each history section whose StaffID equals ibdrID, and returns all
    ''' of them joined. Side effects: it overwrites _currentChallan, advances
    ''' RowCounter.RecordNumber, resets _isTemplateLoaded and may set _excessAmount. After an error
    ''' the text built so far is dropped and the function returns Nothing.
    ''' </summary>
    Private Function BuildStaffHistoryLines(ByVal ibdrID As Double, ByVal CardNumber As Double, ByVal FinancialYear As String, ByVal taxyear As Double) As String
        Dim result As String
        Dim lines As New System.Text.StringBuilder
        Dim FSO As New Scripting.FileSystemObject
        ' The worksheet is looked up by a decoded name and stored in the shared
        ' AppStartup.SummarySheet, so other code reading that field sees this sheet afterwards.
        ' This line and the data-range lookup run before the Try, so an exception here reaches the
        ' caller and not the message box.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        Dim rowText, address As String
        ' i is declared outside its loop because the Catch block reads it to say which section
        ' failed.
        Dim i, j As Double
        Dim sectionCode As String
        ' Only BottomRowIndex of this range is used, as the last row the summary scan may visit.
        Dim dataRange As DevExpress.Spreadsheet.Range = AppStartup.SummarySheet.GetDataRange()
        ' Cleared on every call; it becomes True only if the scan below finds a qualifying row
        ' before a stop row.
        _isTemplateLoaded = False
        Dim rno As Integer = 0
        rno = 0
        Try
            ' DevExpress cell indices are zero-based, so the scan starts at the sheet's third row.
            For j = 2 To dataRange.BottomRowIndex
                sectionCode = UCase(Trim(AppStartup.SummarySheet.Cells(j, 27).DisplayText))

                ' Stops at the first row whose column 1 matches a decoded marker or whose column 2
                ' is blank. Rows below that point are never examined, so a qualifying row further
                ' down does not set the flag.
                If UCase(Trim(AppStartup.SummarySheet.Cells(j, 1).DisplayText)) = UCase(StringDecoder.ReadString(51556)) Or
                   UCase(Trim(AppStartup.SummarySheet.Cells(j, 2).DisplayText)) = "" Then
                    Exit For
                ElseIf Val(AppStartup.SummarySheet.Cells(j, 10).DisplayText) <= 0 And Val(AppStartup.SummarySheet.Cells(j, 18).DisplayText) = 0 And sectionCode <> StringDecoder.ReadString(52093) Then
                    ' Only the first qualifying row matters, because the scan exits right after
                    ' setting the flag.
                    _isTemplateLoaded = True
                    Exit For
                End If
            Next
            ' Unlike the scan above, this loop visits every section, and each one whose StaffID
            ' converts to exactly ibdrID yields one line. A StaffID that CDbl cannot convert
            ' raises into the Catch.
            For i = 0 To UBound(AppStartup.HistorySections)
                If CDbl(AppStartup.HistorySections(i).StaffID) = ibdrID Then
                    rowText = ""
                    ' The counter is incremented before it is used, so the first line of a call
                    ' gets the previous count plus one. Because it is not reset here, numbering
                    ' continues across calls.
                    RowCounter.RecordNumber += 1
                    _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                    rowText = rowText + _currentChallan.RowNumber + TextHelper.Separator()
                    _currentChallan.Header = StringDecoder.ReadString(961)
                    rowText = rowText + _currentChallan.Header + TextHelper.Separator()
                    ' The current _totalAmount goes unchanged into every line built by this call.
                    _currentChallan.Code = CStr(_totalAmount)
                    rowText = rowText + _currentChallan.Code + TextHelper.Separator()
                    _currentChallan.Ordinal = CStr(CardNumber)
                    rowText = rowText + _currentChallan.Ordinal + TextHelper.Separator()
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Then
                        ' For this mode the quantity comes from IncrementRowCounter, given the
                        ' staff ID; every other mode uses the section's stored SerialNo as is.
                        _currentChallan.Quantity = CStr(IncrementRowCounter(CDbl(AppStartup.HistorySections(i).StaffID)))
                    Else
                        _currentChallan.Quantity = AppStartup.HistorySections(i).SerialNo
                    End If
                    ' rno keeps the quantity of the last matching section as an integer and is
                    ' later passed to BuildReportText2. Val turns non-numeric text into 0, so "12"
                    ' gives 12 and "abc" gives 0; with no matching section rno stays 0.
                    rno = CInt(Val(_currentChallan.Quantity))
                    rowText = rowText + _currentChallan.Quantity + TextHelper.Separator()
                    ' Only the three modes below add a status field and its separator. A section
                    ' with any other EntryMode gets a line with one field fewer.
                    _currentChallan.StatusText = ""
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28448) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(29815)
                        rowText = rowText + _currentChallan.StatusText + TextHelper.Separator()
                    ElseIf AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34671)
                        rowText = rowText + _currentChallan.StatusText + TextHelper.Separator()
                    ElseIf AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34644)
                        rowText = rowText + _currentChallan.StatusText + TextHelper.Separator()
                    End If
                    _currentChallan.ShortCode = ""
                    rowText = rowText + _currentChallan.ShortCode + TextHelper.Separator()
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Description = ""
                        rowText = rowText + _currentChallan.Description + TextHelper.Separator()
                    Else
                        ' The description is blank for the ReadString(28199) mode and the
                        ' section's DeducteeCode for all other modes.
                        _currentChallan.Description = AppStartup.HistorySections(i).DeducteeCode
                        rowText = rowText + _currentChallan.Description + TextHelper.Separator()
                    End If
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Name2 = ""
                        rowText = rowText + _currentChallan.Name2 + TextHelper.Separator()
                    Else
                        ' The current PAN is used when RowExists returns True for it; otherwise
                        ' the old PAN is written instead.
                        If RowExists(AppStartup.HistorySections(i).PanNumber) Then
                            _currentChallan.Name2 = AppStartup.HistorySections(i).PanNumber
                        Else
                            _currentChallan.Name2 = AppStartup.HistorySections(i).PanNumberOld
                        End If
                        rowText = rowText + _currentChallan.Name2 + TextHelper.Separator()
                    End If
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Owner = AppStartup.HistorySections(i).PanNumber
                    Else
                        _currentChallan.Owner = AppStartup.HistorySections(i).PanNumber
                    End If
                    rowText = rowText + _currentChallan.Owner + TextHelper.Separator()
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Notes = ""
                    Else
                        ' Passes the PAN reference number to FormatAmountToWidth with width 10;
                        ' the field stays blank for the ReadString(28087) mode.
                        _currentChallan.Notes = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 10)
                    End If
                    rowText = rowText + _currentChallan.Notes + TextHelper.Separator()
                    ' Two modes always format RefNo. The ReadString(28199) mode formats PanRefNo
                    ' only when it is non-empty, and its length test is untrimmed, so whitespace
                    ' is still formatted. Every other mode formats RefNo, but only when the
                    ' trimmed PanRefNo is non-empty.
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28448) Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).RefNo, 10)
                    ElseIf AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        If Len(AppStartup.HistorySections(i).PanRefNo) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf Len(Trim(AppStartup.HistorySections(i).PanRefNo)) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).RefNo, 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                    rowText = rowText + _currentChallan.Tag + TextHelper.Separator()
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Reference = ""
                        rowText = rowText + _currentChallan.Reference + TextHelper.Separator()
                    Else
                        ' PartyName passes through StripDisallowedChars before it is written; the
                        ' field is blank for the ReadString(28199) mode.
                        _currentChallan.Reference = StripDisallowedChars(AppStartup.HistorySections(i).PartyName)
                        rowText = rowText + _currentChallan.Reference + TextHelper.Separator()
                    End If
                    ' FormatNumber arguments are two decimals, a leading zero, no parentheses for
                    ' negatives and no digit grouping. For example, "1234.5" becomes "1234.50",
                    ' ".5" becomes "0.50" and blank text, read through Val, becomes "0.00".
                    _currentChallan.Weight = FormatNumber(Val(AppStartup.HistorySections(i).IncomeTax), 2, TriState.True, TriState.False, TriState.False)
                    rowText = rowText + _currentChallan.Weight + TextHelper.Separator()
                    _currentChallan.Width2 = FormatNumber(Val(AppStartup.HistorySections(i).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    rowText = rowText + _currentChallan.Width2 + TextHelper.Separator()
                    _currentChallan.Height = FormatNumber(Val(AppStartup.HistorySections(i).Cess), 2, TriState.True, TriState.False, TriState.False)
                    rowText = rowText + _currentChallan.Height + TextHelper.Separator()
                    _currentChallan.Total = FormatNumber(Val(AppStartup.HistorySections(i).TotalTds), 2, TriState.True, TriState.False, TriState.False)
                    rowText = rowText + _currentChallan.Total + TextHelper.Separator()
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Discount = ""
                        rowText = rowText + _currentChallan.Discount + TextHelper.Separator()
                    Else
                        _currentChallan.Discount = FormatNumber(Val(AppStartup.HistorySections(i).LastTotalTds), 2, TriState.True, TriState.False, TriState.False)
                        rowText = rowText + _currentChallan.Discount + TextHelper.Separator()
                    End If
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Then
                        ' In this mode the deposit goes through Val like the tax amounts above, so
                        ' text or a blank gives 0.00 instead of an error.
                        _currentChallan.Tax = FormatNumber(Val(AppStartup.HistorySections(i).TaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        rowText = rowText + _currentChallan.Tax + TextHelper.Separator()
                    Else
                        ' Unlike the Val calls above, only a blank value becomes 0.00 here;
                        ' non-numeric text raises an exception, and the Catch block reports it.
                        _currentChallan.Tax = FormatNumber(If(Trim(AppStartup.HistorySections(i).TaxDeposited) = "", "0", AppStartup.HistorySections(i).TaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        rowText = rowText + _currentChallan.Tax + TextHelper.Separator()
                    End If
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Subtotal = ""
                        rowText = rowText + _currentChallan.Subtotal + TextHelper.Separator()
                    Else
                        ' Here there is no Val, so a blank or non-numeric LastTaxDeposited makes
                        ' FormatNumber raise, and the Catch reports it. The same holds for
                        ' PaidAmount and TdsRate below.
                        _currentChallan.Subtotal = FormatNumber(AppStartup.HistorySections(i).LastTaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                        rowText = rowText + _currentChallan.Subtotal + TextHelper.Separator()
                    End If
                    _currentChallan.Remarks = ""
                    rowText = rowText + _currentChallan.Remarks + TextHelper.Separator()
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Rate = ""
                        rowText = rowText + _currentChallan.Rate + TextHelper.Separator()
                    Else
                        _currentChallan.Rate = FormatNumber(AppStartup.HistorySections(i).PaidAmount, 2, TriState.True, TriState.False, TriState.False)
                        rowText = rowText + _currentChallan.Rate + TextHelper.Separator()
                    End If
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.DueDate = ""
                        rowText = rowText + _currentChallan.DueDate + TextHelper.Separator()
                    Else
                        ' CDate parses PaidDate with the current culture's rules; a blank or
                        ' unparsable date raises into the Catch.
                        _currentChallan.DueDate = FormatDateKey(CDate(AppStartup.HistorySections(i).PaidDate))
                        rowText = rowText + _currentChallan.DueDate + TextHelper.Separator()
                    End If
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.StartDate = ""
                        rowText = rowText + _currentChallan.StartDate + TextHelper.Separator()
                    Else
                        ' This depends on Total having been set earlier in this same iteration.
                        ' For example, a TotalTds of "150" gives "150.00", Val gives 150 and the
                        ' deducted date is written, while a TotalTds of "0" leaves the date blank.
                        ' Grouping is off, so Val reads the whole number.
                        If Val(_currentChallan.Total) > 0 Then
                            _currentChallan.StartDate = FormatDateKey(CDate(AppStartup.HistorySections(i).DeductedDate))
                        Else
                            _currentChallan.StartDate = ""
                        End If
                        rowText = rowText + _currentChallan.StartDate + TextHelper.Separator()
                    End If
                    _currentChallan.EndDate = ""
                    rowText = rowText + _currentChallan.EndDate + TextHelper.Separator()
                    If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Category = ""
                        rowText = rowText + _currentChallan.Category + TextHelper.Separator()
                    Else
                        ' The rate gets four decimals instead of two; for example, "2" becomes
                        ' "2.0000".
                        _currentChallan.Category = FormatNumber(AppStartup.HistorySections(i).TdsRate, 4, TriState.True, TriState.False, TriState.False)
                        rowText = rowText + _currentChallan.Category + TextHelper.Separator()
                    End If
                    _currentChallan.Channel = ""
                    rowText = rowText + _currentChallan.Channel + TextHelper.Separator()
                    ' FinancialYear is converted with CDbl at each use, so non-numeric text
                    ' raises. For example, "2012" writes BookEntry (except for the
                    ' ReadString(28199) mode), while "2013" leaves the field blank.
                    If CDbl(FinancialYear) > 2012 Then
                        _currentChallan.Region = ""
                        rowText = rowText + _currentChallan.Region + TextHelper.Separator()
                    ElseIf AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Region = ""
                        rowText = rowText + _currentChallan.Region + TextHelper.Separator()
                    Else
                        _currentChallan.Region = AppStartup.HistorySections(i).BookEntry
                        rowText = rowText + _currentChallan.Region + TextHelper.Separator()
                    End If
                    _currentChallan.Prefix = ""
                    rowText = rowText + _currentChallan.Prefix + TextHelper.Separator()
                    ' StatusText holds the decoded ReadString(34671) value after the
                    ' ReadString(28199) branch above, so this test depends on the status having
                    ' been set first.
                    If _currentChallan.StatusText = StringDecoder.ReadString(34671) Then
                        ' Only ReasonCode is upper-cased; the three decoded values are compared as
                        ' returned. A match blanks the field, and any other reason code is written
                        ' unchanged.
                        If UCase(AppStartup.HistorySections(i).ReasonCode) = StringDecoder.ReadString(34644) Or UCase(AppStartup.HistorySections(i).ReasonCode) = StringDecoder.ReadString(34641) Or UCase(AppStartup.HistorySections(i).ReasonCode) = StringDecoder.ReadString(958) Then
                            _currentChallan.Unit = ""
                        Else
                            _currentChallan.Unit = AppStartup.HistorySections(i).ReasonCode
                        End If
                    Else
                        _currentChallan.Unit = AppStartup.HistorySections(i).ReasonCode
                    End If
                    rowText = rowText + _currentChallan.Unit + TextHelper.Separator()
                    _currentChallan.Suffix = ""
                    rowText = rowText + _currentChallan.Suffix + TextHelper.Separator()
                    _currentChallan.Comment = ""
                    rowText = rowText + _currentChallan.Comment + TextHelper.Separator()
                    ' Phone and Email are filled only for years above 2012 and for modes other
                    ' than ReadString(28199). Phone is looked up through getSectionCode27 on the
                    ' trimmed section code.
                    If CDbl(FinancialYear) > 2012 Then
                        If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                            _currentChallan.Phone = ""
                            _currentChallan.Email = ""
                        Else
                            _currentChallan.Phone = getSectionCode27(Trim(AppStartup.HistorySections(i).SectionCode))
                            _currentChallan.Email = AppStartup.HistorySections(i).CertificateNo
                        End If
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If
                    rowText = rowText + _currentChallan.Phone + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Email + TextHelper.Separator()
                    ' Street, City, Zip and Country follow the same year and mode rule. City and
                    ' Country are mapped through RowCounter lookups, while the rest are trimmed
                    ' section values.
                    If CDbl(FinancialYear) > 2012 Then
                        If AppStartup.HistorySections(i).EntryMode = StringDecoder.ReadString(28199) Then
                            _currentChallan.Street = ""
                            _currentChallan.City = ""
                            _currentChallan.Zip = ""
                            _currentChallan.Country = ""
                        Else
                            _currentChallan.Street = Trim(AppStartup.HistorySections(i).ActRate)
                            _currentChallan.City = RowCounter.RemittanceCode(Trim(AppStartup.HistorySections(i).RemittanceNature))
                            _currentChallan.Zip = Trim(AppStartup.HistorySections(i).AckNo)
                            _currentChallan.Country = RowCounter.CountryCode(AppStartup.HistorySections(i).Country)
                        End If
                    Else
                        _currentChallan.Street = ""
                        _currentChallan.City = ""
                        _currentChallan.Zip = ""
                        _currentChallan.Country = ""
                    End If
                    ' Country is computed above but appended only after the contact block,
                    ' following Zip.
                    rowText = rowText + _currentChallan.Street + TextHelper.Separator()
                    rowText = rowText + _currentChallan.City + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Zip + TextHelper.Separator()
                    ' From 2016 on, the six address parts are joined. Each part is trimmed, and
                    ' the running text is trimmed after every append, so an empty part still adds
                    ' the joiner string.
                    If CDbl(FinancialYear) >= 2016 Then
                        address = ""
                        address = Trim(AppStartup.HistorySections(i).Address1)
                        address = Trim(address)
                        address = address + StringDecoder.ReadString(29794) + Trim(AppStartup.HistorySections(i).Address2)
                        address = Trim(address)
                        address = address + StringDecoder.ReadString(29794) + Trim(AppStartup.HistorySections(i).Address3)
                        address = Trim(address)
                        address = address + StringDecoder.ReadString(29794) + Trim(AppStartup.HistorySections(i).Address4)
                        address = Trim(address)
                        address = address + StringDecoder.ReadString(29794) + Trim(AppStartup.HistorySections(i).Address5)
                        address = Trim(address)
                        address = address + StringDecoder.ReadString(29794) + Trim(AppStartup.HistorySections(i).Address6)
                        address = Trim(address)
                        ' Contact details and the joined address are written only when the trimmed
                        ' PanNumber equals one of three decoded values; otherwise these fields
                        ' stay blank.
                        If CDbl(FinancialYear) >= 2016 And (Trim(AppStartup.HistorySections(i).PanNumber) = StringDecoder.ReadString(34445) Or Trim(AppStartup.HistorySections(i).PanNumber) = StringDecoder.ReadString(34466) Or Trim(AppStartup.HistorySections(i).PanNumber) = StringDecoder.ReadString(34487)) Then
                            _currentChallan.Note = Trim(AppStartup.HistorySections(i).EmailId)
                            _currentChallan.Fax = Trim(AppStartup.HistorySections(i).ContactNo)
                            _currentChallan.Website = address
                            _currentChallan.Mobile = Trim(AppStartup.HistorySections(i).TinNumber)
                            ' The Landline rule is the same in all three branches. For one decoded
                            ' section code, CertAmount is formatted, or a decoded default is used
                            ' when it is empty; any other section code leaves the field blank.
                            If AppStartup.HistorySections(i).SectionCode = StringDecoder.ReadString(34556) Then
                                ' The emptiness test is untrimmed, so a whitespace-only CertAmount
                                ' reaches FormatNumber, which raises into the Catch.
                                If AppStartup.HistorySections(i).CertAmount <> "" Then
                                    _currentChallan.Landline = FormatNumber(AppStartup.HistorySections(i).CertAmount, 2, TriState.True, TriState.False, TriState.False)
                                Else
                                    _currentChallan.Landline = StringDecoder.ReadString(1013)
                                End If
                            Else
                                _currentChallan.Landline = ""
                            End If
                            _currentChallan.Department = ""
                            _currentChallan.Title = ""
                            _currentChallan.Salutation = ""
                            _currentChallan.Nickname = ""
                        Else
                            _currentChallan.Note = ""
                            _currentChallan.Fax = ""
                            _currentChallan.Website = ""
                            _currentChallan.Mobile = ""
                            _currentChallan.Mobile = ""
                            If AppStartup.HistorySections(i).SectionCode = StringDecoder.ReadString(34556) Then
                                If AppStartup.HistorySections(i).CertAmount <> "" Then
                                    _currentChallan.Landline = FormatNumber(AppStartup.HistorySections(i).CertAmount, 2, TriState.True, TriState.False, TriState.False)
                                Else
                                    _currentChallan.Landline = StringDecoder.ReadString(1013)
                                End If
                            Else
                                _currentChallan.Landline = ""
                            End If
                            _currentChallan.Department = ""
                            _currentChallan.Title = ""
                            _currentChallan.Salutation = ""
                            _currentChallan.Nickname = ""
                        End If
                    Else
                        ' Before 2016 every contact field is blank, and only the Landline rule
                        ' still applies.
                        _currentChallan.Note = ""
                        _currentChallan.Fax = ""
                        _currentChallan.Website = ""
                        _currentChallan.Mobile = ""
                        _currentChallan.Mobile = ""
                        If AppStartup.HistorySections(i).SectionCode = StringDecoder.ReadString(34556) Then
                            If AppStartup.HistorySections(i).CertAmount <> "" Then
                                _currentChallan.Landline = FormatNumber(AppStartup.HistorySections(i).CertAmount, 2, TriState.True, TriState.False, TriState.False)
                            Else
                                _currentChallan.Landline = StringDecoder.ReadString(1013)
                            End If
                        Else
                            _currentChallan.Landline = ""
                        End If
                        _currentChallan.Department = ""
                        _currentChallan.Title = ""
                        _currentChallan.Salutation = ""
                        _currentChallan.Nickname = ""
                    End If
                    ' The appends below fix the column order of the line's tail, from Country
                    ' through Nickname, each followed by a separator.
                    rowText = rowText + _currentChallan.Country + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Note + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Fax + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Website + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Mobile + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Landline + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Department + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Title + TextHelper.Separator()
                    rowText = rowText + _currentChallan.Salutation + TextHelper.Separator()
                    ' The whole row, including its final separator, goes through xplaceHidetxt.
                    ' The newline is added afterwards, so it is not passed to that call.
                    rowText = xplaceHidetxt(rowText + _currentChallan.Nickname + TextHelper.Separator()) + Environment.NewLine
                    ' Lines collect in the StringBuilder; if a later section raises, everything
                    ' collected so far is discarded along with it.
                    lines.Append(rowText)
                End If
            Next
            ' And evaluates all three operands, so the last HistoryRows entry is read on every
            ' call. An empty HistoryRows array makes that index raise into the Catch. The trailing
            ' block is added only when the card number equals that last entry's SerialNo.
            If _isTemplateLoaded And CDbl(FinancialYear) > 2012 And CDbl(AppStartup.HistoryRows(UBound(AppStartup.HistoryRows)).SerialNo) = CardNumber Then
                ' _excessAmount is set to 1 only while RowCounter.ErrorFlag is 0; otherwise it
                ' keeps its earlier value.
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                ' rno carries the quantity of the last matching section, or 0 when no section
                ' matched.
                lines.Append(BuildReportText2(ibdrID, CardNumber, FinancialYear, rno))
            End If
            result = lines.ToString()
        Catch ex As Exception
            ' The wait message is closed before the message box is shown.
            AppStartup.CloseWaitMessage()
            ' The message names the line counter, party name and PAN of the section being
            ' processed when the error occurred, or of the last section after the loop; none
            ' when there are no sections.
            i = Math.Min(i, UBound(AppStartup.HistorySections))
            MsgBox(StringDecoder.ReadString(85633) & CStr(RowCounter.RecordNumber) & StringDecoder.ReadString(76794) & If(i >= 0, AppStartup.HistorySections(i).PartyName, "") & StringDecoder.ReadString(76829) & If(i >= 0, AppStartup.HistorySections(i).PanNumber, "") & StringDecoder.ReadString(76854) & ex.Message, MsgBoxStyle.OkOnly)
        End Try
        Return result
    End Function

End Class
