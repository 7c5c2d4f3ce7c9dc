' Builds a block of text with one line for each tax-section entry whose TDS amount is zero or less
' and whose surcharge is zero. For each such index the method reads the entry at the same index in
' AppStartup.HistorySections. Each field is stored on the shared _currentChallan object and
' appended to the row with TextHelper.FieldSeparator(). Which fields are filled or left blank
' depends on the entry's UpdateMode, compared against strings from StringDecoder, and on the year
' thresholds 2012 and 2016. RowCounter.RecordNumber keeps counting across calls, and
' _currentChallan is left holding the last row's values.
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the lines joined in order, each ending with a separator and a newline, or an empty
    ''' string when no entry qualifies. The caller supplies Panindx for the fourth field and j as
    ''' the starting sequence number; strYear must convert with CDbl or the year checks throw.
    ''' </summary>
    Private Function BuildReportText2(ByVal Rindx As Double, ByVal Panindx As Double, ByVal strYear As String, ByVal j As Double) As String
        Dim sbselected As New StringBuilder
        Dim objfile As New Scripting.FileSystemObject
        Dim address As String
        Dim I As Double
        ' JJ is a local copy, so the caller's j is unchanged. For example, with j = 3 and two
        ' qualifying entries, the rows get 4 and 5, and the caller is not told where the count
        ' ended.
        Dim JJ As Double = j

        For I = 0 To UBound(AppStartup.TaxSections)
            ' Val turns blank or non-numeric text into 0, so an entry with empty amounts
            ' qualifies. For example, a TDS of "0.00" with an empty surcharge qualifies, and so
            ' does "-5" with "0"; a TDS of "0" with a surcharge of "1.5" is skipped.
            If Val(AppStartup.TaxSections(I).Deductee_AmountTds) <= 0 And Val(AppStartup.TaxSections(I).Deductee_Amountsurcharge) = 0 Then

                Dim selrow As String = ""
                ' RecordNumber is not reset here, so row numbers keep rising across calls. For
                ' example, at 5 on entry with two qualifying entries, the lines get 6 and 7.
                RowCounter.RecordNumber += 1
                ' Every field goes both to _currentChallan and to selrow. The object is shared and
                ' overwritten for each row, so selrow is the only place this row's text is kept.
                _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                selrow = selrow & _currentChallan.RowNumber & TextHelper.FieldSeparator()

                ' The header text comes from a fixed decoded string, so it is the same on every
                ' row.
                _currentChallan.Header = StringDecoder.ReadString(961)
                selrow = selrow & _currentChallan.Header & TextHelper.FieldSeparator()

                ' _totalAmount is read from form state, not from the entry, so all rows built in
                ' one call carry the same value here.
                _currentChallan.Code = CStr(_totalAmount)
                selrow = selrow & _currentChallan.Code & TextHelper.FieldSeparator()

                ' CStr of a whole-number Double has no decimals: a Panindx of 3 becomes "3".
                _currentChallan.Ordinal = CStr(Panindx)
                selrow = selrow & _currentChallan.Ordinal & TextHelper.FieldSeparator()

                ' JJ is increased before it is written, so the first row gets j + 1.
                JJ += 1
                _currentChallan.Quantity = CStr(JJ)
                selrow = selrow & _currentChallan.Quantity & TextHelper.FieldSeparator()

                ' A field is added here only when UpdateMode equals one of these three values.
                ' Any other mode adds no field and leaves StatusText empty, since it is cleared
                ' first for each entry.
                _currentChallan.StatusText = ""
                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28448) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(29815)
                    selrow = selrow & _currentChallan.StatusText & TextHelper.FieldSeparator()
                ElseIf AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34671)
                    selrow = selrow & _currentChallan.StatusText & TextHelper.FieldSeparator()
                ElseIf AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34644)
                    selrow = selrow & _currentChallan.StatusText & TextHelper.FieldSeparator()
                End If

                ' This field is always empty, but it still adds a separator, which keeps the later
                ' fields in their positions.
                _currentChallan.ShortCode = ""
                selrow = selrow & _currentChallan.ShortCode & TextHelper.FieldSeparator()

                ' When the mode matches ReadString(28199), this field is blank, and so are the
                ' name, amount paid, both dates, the rate, the region and the post-2012 fields
                ' further down.
                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Description = ""
                    selrow = selrow & _currentChallan.Description & TextHelper.FieldSeparator()
                Else
                    _currentChallan.Description = AppStartup.HistorySections(I).DeducteeCode
                    selrow = selrow & _currentChallan.Description & TextHelper.FieldSeparator()
                End If

                ' When the mode matches ReadString(28087), this field is blank, and so are the
                ' Notes, Discount and Subtotal fields below.
                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Name2 = ""
                    selrow = selrow & _currentChallan.Name2 & TextHelper.FieldSeparator()
                Else
                    ' The current PAN is used only if RowExists accepts it. Otherwise the old PAN
                    ' from the same entry is written.
                    If RowExists(AppStartup.HistorySections(I).PanNo) Then
                        _currentChallan.Name2 = AppStartup.HistorySections(I).PanNo
                    Else
                        _currentChallan.Name2 = AppStartup.HistorySections(I).OldPanNo
                    End If
                    selrow = selrow & _currentChallan.Name2 & TextHelper.FieldSeparator()
                End If

                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Owner = AppStartup.HistorySections(I).PanNo
                Else
                    _currentChallan.Owner = AppStartup.HistorySections(I).PanNo
                End If
                selrow = selrow & _currentChallan.Owner & TextHelper.FieldSeparator()

                ' FormatAmountToWidth is given a width of 10 here and in the Tag branches below.
                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Notes = ""
                Else
                    _currentChallan.Notes = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(I).LastPanRefNo, 10)
                End If
                selrow = selrow & _currentChallan.Notes & TextHelper.FieldSeparator()

                ' The Tag source depends on the mode. The 28087 and 28448 modes use PanRefNo, and
                ' the 28199 mode uses LastPanRefNo. Any other mode uses PanRefNo only when
                ' LastPanRefNo is not blank after trimming; otherwise it leaves the field empty.
                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28448) Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(I).PanRefNo, 10)
                ElseIf AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(I).LastPanRefNo, 10)
                ElseIf Len(Trim(AppStartup.HistorySections(I).LastPanRefNo)) > 0 Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(I).PanRefNo, 10)
                Else
                    _currentChallan.Tag = ""
                End If
                selrow = selrow & _currentChallan.Tag & TextHelper.FieldSeparator()

                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Reference = ""
                    selrow = selrow & _currentChallan.Reference & TextHelper.FieldSeparator()
                Else
                    ' The deductee name goes through StripDisallowedChars before it is added.
                    _currentChallan.Reference = StripDisallowedChars(AppStartup.HistorySections(I).DeducteeName)
                    selrow = selrow & _currentChallan.Reference & TextHelper.FieldSeparator()
                End If

                ' FormatNumber with these arguments gives two decimals, a leading zero, no
                ' parentheses for negatives and no digit grouping. For example, Val("1234.5")
                ' gives "1234.50", and a blank value gives "0.00".
                _currentChallan.Weight = FormatNumber(Val(AppStartup.HistorySections(I).Deductee_AmountTds), 2, TriState.True, TriState.False, TriState.False)
                selrow = selrow & _currentChallan.Weight & TextHelper.FieldSeparator()

                _currentChallan.Width2 = FormatNumber(Val(AppStartup.HistorySections(I).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                selrow = selrow & _currentChallan.Width2 & TextHelper.FieldSeparator()

                _currentChallan.Height = FormatNumber(Val(AppStartup.HistorySections(I).Deductee_Amountcess), 2, TriState.True, TriState.False, TriState.False)
                selrow = selrow & _currentChallan.Height & TextHelper.FieldSeparator()

                ' Total is the formatted text of TotalTaxDeducted. The StartDate check below reads
                ' it back with Val.
                _currentChallan.Total = FormatNumber(Val(AppStartup.HistorySections(I).TotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                selrow = selrow & _currentChallan.Total & TextHelper.FieldSeparator()

                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Discount = ""
                    selrow = selrow & _currentChallan.Discount & TextHelper.FieldSeparator()
                Else
                    ' Outside the 28087 mode, the previous total deducted is written. Val makes a
                    ' blank value "0.00".
                    _currentChallan.Discount = FormatNumber(Val(AppStartup.HistorySections(I).LastTotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    selrow = selrow & _currentChallan.Discount & TextHelper.FieldSeparator()
                End If

                ' Only the 28087 branch wraps TotalTaxDeposited in Val. The other branch passes
                ' the raw value to FormatNumber.
                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Tax = FormatNumber(Val(AppStartup.HistorySections(I).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                    selrow = selrow & _currentChallan.Tax & TextHelper.FieldSeparator()
                Else
                    ' Because the value is not passed through Val, it must convert to a number. A
                    ' blank or non-numeric value raises a cast error instead of becoming "0.00".
                    ' The same holds for LastTotalTaxDeposited, AmountPaid, TaxRate and GainAmount
                    ' below.
                    _currentChallan.Tax = FormatNumber(AppStartup.HistorySections(I).TotalTaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                    selrow = selrow & _currentChallan.Tax & TextHelper.FieldSeparator()
                End If

                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Subtotal = ""
                    selrow = selrow & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                Else
                    _currentChallan.Subtotal = FormatNumber(AppStartup.HistorySections(I).LastTotalTaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                    selrow = selrow & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                End If

                ' Remarks, EndDate, Channel, Prefix, Suffix and Comment are always empty. They
                ' only keep the column count fixed.
                _currentChallan.Remarks = ""
                selrow = selrow & _currentChallan.Remarks & TextHelper.FieldSeparator()

                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Rate = ""
                    selrow = selrow & _currentChallan.Rate & TextHelper.FieldSeparator()
                Else
                    _currentChallan.Rate = FormatNumber(AppStartup.HistorySections(I).AmountPaid, 2, TriState.True, TriState.False, TriState.False)
                    selrow = selrow & _currentChallan.Rate & TextHelper.FieldSeparator()
                End If

                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.DueDate = ""
                    selrow = selrow & _currentChallan.DueDate & TextHelper.FieldSeparator()
                Else
                    ' CDate must be able to parse PaymentDate, or the row fails with a cast error.
                    ' FormatDateKey then gives the text written to the field.
                    _currentChallan.DueDate = FormatDateKey(CDate(AppStartup.HistorySections(I).PaymentDate))
                    selrow = selrow & _currentChallan.DueDate & TextHelper.FieldSeparator()
                End If

                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.StartDate = ""
                    selrow = selrow & _currentChallan.StartDate & TextHelper.FieldSeparator()
                Else
                    ' The deduction date is written only when the formatted total is above zero.
                    ' Since Total has no digit grouping, Val reads it back in full: "1234.50"
                    ' gives 1234.5, while "0.00" leaves the date blank.
                    If Val(_currentChallan.Total) > 0 Then
                        _currentChallan.StartDate = FormatDateKey(CDate(AppStartup.HistorySections(I).DeductionDate))
                    Else
                        _currentChallan.StartDate = ""
                    End If
                    selrow = selrow & _currentChallan.StartDate & TextHelper.FieldSeparator()
                End If

                _currentChallan.EndDate = ""
                selrow = selrow & _currentChallan.EndDate & TextHelper.FieldSeparator()

                If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Category = ""
                    selrow = selrow & _currentChallan.Category & TextHelper.FieldSeparator()
                Else
                    ' The rate is formatted with four decimals, so a TaxRate of 10 becomes
                    ' "10.0000".
                    _currentChallan.Category = FormatNumber(AppStartup.HistorySections(I).TaxRate, 4, TriState.True, TriState.False, TriState.False)
                    selrow = selrow & _currentChallan.Category & TextHelper.FieldSeparator()
                End If

                _currentChallan.Channel = ""
                selrow = selrow & _currentChallan.Channel & TextHelper.FieldSeparator()

                ' For years after 2012, the region field is blank whatever the mode. For example,
                ' "2013" blanks it, while "2012" falls through to the mode check.
                If CDbl(strYear) > 2012 Then
                    _currentChallan.Region = ""
                    selrow = selrow & _currentChallan.Region & TextHelper.FieldSeparator()
                ElseIf AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Region = ""
                    selrow = selrow & _currentChallan.Region & TextHelper.FieldSeparator()
                Else
                    _currentChallan.Region = AppStartup.HistorySections(I).BookEntryFlag
                    selrow = selrow & _currentChallan.Region & TextHelper.FieldSeparator()
                End If

                _currentChallan.Prefix = ""
                selrow = selrow & _currentChallan.Prefix & TextHelper.FieldSeparator()

                ' StatusText is the value set above for this entry, or empty when the mode
                ' matched none of the three.
                If _currentChallan.StatusText = StringDecoder.ReadString(34671) Then
                    ' The raw RemarkCode is uppercased before it is compared with the three
                    ' decoded strings. A match leaves Unit blank; any other code is written in its
                    ' original case.
                    If UCase(AppStartup.HistorySections(I).RemarkCode) = StringDecoder.ReadString(34644) Or UCase(AppStartup.HistorySections(I).RemarkCode) = StringDecoder.ReadString(34641) Or UCase(AppStartup.HistorySections(I).RemarkCode) = StringDecoder.ReadString(958) Then
                        _currentChallan.Unit = ""
                    Else
                        _currentChallan.Unit = AppStartup.HistorySections(I).RemarkCode
                    End If
                Else
                    _currentChallan.Unit = AppStartup.HistorySections(I).RemarkCode
                End If
                selrow = selrow & _currentChallan.Unit & TextHelper.FieldSeparator()

                _currentChallan.Suffix = ""
                selrow = selrow & _currentChallan.Suffix & TextHelper.FieldSeparator()

                _currentChallan.Comment = ""
                selrow = selrow & _currentChallan.Comment & TextHelper.FieldSeparator()

                ' Phone and Email are filled only for years after 2012 and outside the 28199 mode.
                ' The section code is trimmed before getSectionCode27 maps it.
                If CDbl(strYear) > 2012 Then
                    If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    Else
                        _currentChallan.Phone = getSectionCode27(Trim(AppStartup.HistorySections(I).SectionCode))
                        _currentChallan.Email = AppStartup.HistorySections(I).CertificateNo
                    End If
                Else
                    _currentChallan.Phone = ""
                    _currentChallan.Email = ""
                End If
                selrow = selrow & _currentChallan.Phone & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Email & TextHelper.FieldSeparator()

                ' The same year and mode rule fills Street, City, Zip and Country. Street, City
                ' and Zip are appended right away, but Country is appended only after the address
                ' block below.
                If CDbl(strYear) > 2012 Then
                    If AppStartup.HistorySections(I).UpdateMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Street = ""
                        _currentChallan.City = ""
                        _currentChallan.Zip = ""
                        _currentChallan.Country = ""
                    Else
                        _currentChallan.Street = Trim(AppStartup.HistorySections(I).DtaaRate)
                        ' The remittance nature is trimmed before RowCounter.GetRemittanceCode
                        ' maps it. The country code is passed to GetCountryCode without trimming.
                        _currentChallan.City = RowCounter.GetRemittanceCode(Trim(AppStartup.HistorySections(I).RemittanceNature))
                        _currentChallan.Zip = Trim(AppStartup.HistorySections(I).AckNo)
                        _currentChallan.Country = RowCounter.GetCountryCode(AppStartup.HistorySections(I).CountryCode)
                    End If
                Else
                    _currentChallan.Street = ""
                    _currentChallan.City = ""
                    _currentChallan.Zip = ""
                    _currentChallan.Country = ""
                End If
                selrow = selrow & _currentChallan.Street & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.City & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Zip & TextHelper.FieldSeparator()

                ' For 2016 and later years, the six address parts are trimmed and joined with the
                ' decoded separator string. The running text is trimmed again after each join, and
                ' the separator is added even when a part is blank.
                If CDbl(strYear) >= 2016 Then
                    address = ""
                    address = Trim(AppStartup.HistorySections(I).Address1)
                    address = Trim(address)
                    address = address & StringDecoder.ReadString(29794) & Trim(AppStartup.HistorySections(I).Address2)
                    address = Trim(address)
                    address = address & StringDecoder.ReadString(29794) & Trim(AppStartup.HistorySections(I).Address3)
                    address = Trim(address)
                    address = address & StringDecoder.ReadString(29794) & Trim(AppStartup.HistorySections(I).Address4)
                    address = Trim(address)
                    address = address & StringDecoder.ReadString(29794) & Trim(AppStartup.HistorySections(I).Address5)
                    address = Trim(address)
                    address = address & StringDecoder.ReadString(29794) & Trim(AppStartup.HistorySections(I).Address6)
                    address = Trim(address)

                    ' The address, email, contact number and tax id are used only when the trimmed
                    ' PAN equals one of three decoded values.
                    If CDbl(strYear) >= 2016 _
                            And (Trim(AppStartup.HistorySections(I).PanNo) = StringDecoder.ReadString(34445) Or
                                 Trim(AppStartup.HistorySections(I).PanNo) = StringDecoder.ReadString(34466) Or
                                 Trim(AppStartup.HistorySections(I).PanNo) = StringDecoder.ReadString(34487)) Then
                        _currentChallan.Note = Trim(AppStartup.HistorySections(I).DeducteeEmail)
                        _currentChallan.Fax = Trim(AppStartup.HistorySections(I).ContactNo)
                        _currentChallan.Website = address
                        _currentChallan.Mobile = Trim(AppStartup.HistorySections(I).TaxIdNo)
                        ' Landline is filled only for one decoded section code. A non-empty
                        ' GainAmount is formatted to two decimals, and an empty one takes a fixed
                        ' decoded string.
                        If AppStartup.HistorySections(I).SectionCode = StringDecoder.ReadString(34556) Then
                            If AppStartup.HistorySections(I).GainAmount <> "" Then
                                _currentChallan.Landline = FormatNumber(AppStartup.HistorySections(I).GainAmount, 2, TriState.True, TriState.False, TriState.False)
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
                        If AppStartup.HistorySections(I).SectionCode = StringDecoder.ReadString(34556) Then
                            If AppStartup.HistorySections(I).GainAmount <> "" Then
                                _currentChallan.Landline = FormatNumber(AppStartup.HistorySections(I).GainAmount, 2, TriState.True, TriState.False, TriState.False)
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
                    _currentChallan.Note = ""
                    _currentChallan.Fax = ""
                    _currentChallan.Website = ""
                    _currentChallan.Mobile = ""
                    If AppStartup.HistorySections(I).SectionCode = StringDecoder.ReadString(34556) Then
                        If AppStartup.HistorySections(I).GainAmount <> "" Then
                            _currentChallan.Landline = FormatNumber(AppStartup.HistorySections(I).GainAmount, 2, TriState.True, TriState.False, TriState.False)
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

                _currentChallan.Note = ""
                _currentChallan.Fax = ""
                _currentChallan.Website = ""
                _currentChallan.Mobile = ""
                If AppStartup.HistorySections(I).SectionCode = StringDecoder.ReadString(34556) Then
                    If AppStartup.HistorySections(I).GainAmount <> "" Then
                        _currentChallan.Landline = FormatNumber(AppStartup.HistorySections(I).GainAmount, 2, TriState.True, TriState.False, TriState.False)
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

                ' Country follows Zip here, so the output order stays Street, City, Zip, Country,
                ' even though the address assignments come in between.
                selrow = selrow & _currentChallan.Country & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Note & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Fax & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Website & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Mobile & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Landline & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Department & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Title & TextHelper.FieldSeparator()
                selrow = selrow & _currentChallan.Salutation & TextHelper.FieldSeparator()
                ' xplaceHidetxt is applied to the whole row, trailing separator included, before
                ' the newline is added. Each line therefore ends with a separator and then
                ' Environment.NewLine.
                selrow = xplaceHidetxt(selrow & _currentChallan.Nickname & TextHelper.FieldSeparator()) & Environment.NewLine

                ' Rows are appended in TaxSections index order. Skipped entries leave no line and
                ' do not advance RecordNumber or JJ.
                sbselected.Append(selrow)

            End If

        Next

        ' If no entry passed the filter, the builder is empty and the method returns an empty
        ' string.
        BuildReportText2 = sbselected.ToString

    End Function

End Class
