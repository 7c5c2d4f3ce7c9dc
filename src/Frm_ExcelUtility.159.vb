Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Emits one line for every HistorySections entry whose seq equals rowSeq, in array order, each
    ''' field followed by TextHelper.FieldSeparator. When this call covers the last history row, a
    ''' summary block is added after the lines. On any exception the caller gets Nothing, the lines
    ''' built so far are dropped, and a message box names the failing row.
    ''' </summary>
    Private Function BuildDeducteeRows(ByVal rowSeq As Double, ByVal ordinalNo As Double, ByVal yearText As String, ByVal depositeeOffice As Double) As String
        Dim result As String
        Dim ST As New StringBuilder
        Dim str As String
        Dim r As Double = 0
        Dim FS As New Scripting.FileSystemObject
        Dim jk As Integer = 0

        jk = 0
        Try
            For r = 0 To UBound(AppStartup.HistorySections)
                If CDbl(AppStartup.HistorySections(r).seq) = rowSeq Then
                    str = ""
                    ' RowCounter.GrossIncome is not reset here. Line numbers therefore continue
                    ' across calls, and the error message uses the same count to identify the
                    ' failing line.
                    RowCounter.GrossIncome += 1
                    _currentChallan.RowNumber = CStr(RowCounter.GrossIncome)
                    str = str & _currentChallan.RowNumber & TextHelper.FieldSeparator()

                    _currentChallan.Header = StringDecoder.ReadString(961)
                    str = str & _currentChallan.Header & TextHelper.FieldSeparator()

                    _currentChallan.Code = CStr(_totalAmount)
                    str = str & _currentChallan.Code & TextHelper.FieldSeparator()

                    _currentChallan.Ordinal = CStr(ordinalNo)
                    str = str & _currentChallan.Ordinal & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Quantity = CStr(IncrementRowCounter(CDbl(AppStartup.HistorySections(r).seq)))
                    Else
                        _currentChallan.Quantity = AppStartup.HistorySections(r).SerialNo
                    End If
                    ' jk keeps the quantity of the last matching row and is passed to
                    ' BuildReportText3. Val reads leading digits only, so "12abc" gives 12 and
                    ' non-numeric text gives 0. CInt then rounds to even.
                    jk = CInt(Val(_currentChallan.Quantity))
                    str = str & _currentChallan.Quantity & TextHelper.FieldSeparator()

                    ' If EntryType matches none of the three values, no field is appended here.
                    ' Every later column on that line then shifts left by one.
                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28448) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(29815)
                        str = str & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    ElseIf AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34671)
                        str = str & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    ElseIf AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34644)
                        str = str & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.ShortCode = ""
                    str = str & _currentChallan.ShortCode & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Description = ""
                        str = str & _currentChallan.Description & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Description = AppStartup.HistorySections(r).SectionCode
                        str = str & _currentChallan.Description & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Name2 = ""
                        str = str & _currentChallan.Name2 & TextHelper.FieldSeparator()
                    Else
                        ' The cleaned PAN is used only when RowExists accepts it; otherwise
                        ' PanReference is written instead.
                        If RowExists(SpaceReplace(AppStartup.HistorySections(r).Deducteepan)) Then
                            _currentChallan.Name2 = SpaceReplace(AppStartup.HistorySections(r).Deducteepan)
                        Else
                            _currentChallan.Name2 = AppStartup.HistorySections(r).PanReference
                        End If
                        str = str & _currentChallan.Name2 & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Owner = SpaceReplace(AppStartup.HistorySections(r).Deducteepan)
                    Else
                        _currentChallan.Owner = SpaceReplace(AppStartup.HistorySections(r).Deducteepan)
                    End If
                    str = str & _currentChallan.Owner & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Notes = ""
                    Else
                        _currentChallan.Notes = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(r).dateTimeBSR, 10)
                    End If
                    str = str & _currentChallan.Notes & TextHelper.FieldSeparator()

                    ' Types 28087 and 28448 always take TransactionDate. Type 28199 takes
                    ' dateTimeBSR only when it is non-empty. Any other type takes TransactionDate,
                    ' but only when dateTimeBSR has non-blank text.
                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28448) Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(r).TransactionDate, 10)
                    ElseIf AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        If Len(AppStartup.HistorySections(r).dateTimeBSR) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(r).dateTimeBSR, 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf Len(Trim(AppStartup.HistorySections(r).dateTimeBSR)) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(r).TransactionDate, 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                    str = str & _currentChallan.Tag & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Reference = ""
                        str = str & _currentChallan.Reference & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Reference = StripDisallowedChars(AppStartup.HistorySections(r).DeducteeName)
                        str = str & _currentChallan.Reference & TextHelper.FieldSeparator()
                    End If

                    ' FormatNumber with 2 decimals, a leading zero, no parentheses and no
                    ' grouping. For example 1234.5 becomes "1234.50" and .5 becomes "0.50". Val
                    ' stops at the first character it cannot read, so "1,234" counts as 1.
                    _currentChallan.Weight = FormatNumber(Val(AppStartup.HistorySections(r).AmountPaid), 2, TriState.True, TriState.False, TriState.False)
                    str = str & _currentChallan.Weight & TextHelper.FieldSeparator()

                    _currentChallan.Width2 = FormatNumber(Val(AppStartup.HistorySections(r).TdsAmount), 2, TriState.True, TriState.False, TriState.False)
                    str = str & _currentChallan.Width2 & TextHelper.FieldSeparator()

                    _currentChallan.Height = FormatNumber(Val(AppStartup.HistorySections(r).SurchargeAmount), 2, TriState.True, TriState.False, TriState.False)
                    str = str & _currentChallan.Height & TextHelper.FieldSeparator()

                    _currentChallan.Total = FormatNumber(Val(AppStartup.HistorySections(r).TotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    str = str & _currentChallan.Total & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Discount = ""
                        str = str & _currentChallan.Discount & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Discount = FormatNumber(Val(AppStartup.HistorySections(r).CessAmount), 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Discount & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Tax = FormatNumber(Val(AppStartup.HistorySections(r).TaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Tax & TextHelper.FieldSeparator()
                    Else
                        ' This branch passes TaxDeposited without Val. A value that cannot convert
                        ' to a number raises an exception and ends the whole call in the Catch.
                        _currentChallan.Tax = FormatNumber(AppStartup.HistorySections(r).TaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Tax & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Subtotal = ""
                        str = str & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Subtotal = FormatNumber(AppStartup.HistorySections(r).EducationCess, 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Remarks = ""
                    Else
                        _currentChallan.Remarks = FormatNumber(AppStartup.HistorySections(r).HigherEduCess, 2, TriState.True, TriState.False, TriState.False)
                    End If
                    str = str & _currentChallan.Remarks & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Rate = ""
                        str = str & _currentChallan.Rate & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Rate = FormatNumber(AppStartup.HistorySections(r).TotalDeposited, 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Rate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.DueDate = ""
                        str = str & _currentChallan.DueDate & TextHelper.FieldSeparator()
                    Else
                        ' CDate parses with the current culture. A blank or unparsable PaymentDate
                        ' throws and aborts the call.
                        _currentChallan.DueDate = FormatDateKey(CDate(AppStartup.HistorySections(r).PaymentDate))
                        str = str & _currentChallan.DueDate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.StartDate = ""
                        str = str & _currentChallan.StartDate & TextHelper.FieldSeparator()
                    Else
                        ' This tests the formatted Total string, not the source value. It works
                        ' only because grouping is off: Val("1234.50") is 1234.5, but
                        ' Val("1,234.50") would be 1. A total of 0 gives "0.00" and Val 0, so the
                        ' deduction date stays empty.
                        If Val(_currentChallan.Total) > 0 Then
                            _currentChallan.StartDate = FormatDateKey(CDate(AppStartup.HistorySections(r).DeductionDate))
                        Else
                            _currentChallan.StartDate = ""
                        End If
                        str = str & _currentChallan.StartDate & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.EndDate = ""
                    str = str & _currentChallan.EndDate & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Category = ""
                        str = str & _currentChallan.Category & TextHelper.FieldSeparator()
                    Else
                        ' The rate keeps 4 decimals, so 10 becomes "10.0000".
                        _currentChallan.Category = FormatNumber(AppStartup.HistorySections(r).TaxRate, 4, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Category & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Channel = ""
                    str = str & _currentChallan.Channel & TextHelper.FieldSeparator()

                    ' From 2013 on the reason column stays empty. Up to 2012 it carries
                    ' ReasonCode, except for type 28199. A yearText that is not numeric throws.
                    If CDbl(yearText) > 2012 Then
                        _currentChallan.Region = ""
                        str = str & _currentChallan.Region & TextHelper.FieldSeparator()
                    ElseIf AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Region = ""
                        str = str & _currentChallan.Region & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Region = AppStartup.HistorySections(r).ReasonCode
                        str = str & _currentChallan.Region & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Prefix = ""
                    str = str & _currentChallan.Prefix & TextHelper.FieldSeparator()

                    ' This depends on StatusText having been set for this row above. If no status
                    ' branch matched, the value left from an earlier row decides.
                    If _currentChallan.StatusText = StringDecoder.ReadString(34671) Then
                        If UCase(AppStartup.HistorySections(r).RemarkCode) = StringDecoder.ReadString(34644) Or UCase(AppStartup.HistorySections(r).RemarkCode) = StringDecoder.ReadString(34641) Or UCase(AppStartup.HistorySections(r).RemarkCode) = StringDecoder.ReadString(958) Then
                            _currentChallan.Unit = ""
                        Else
                            _currentChallan.Unit = AppStartup.HistorySections(r).RemarkCode
                        End If
                    Else
                        _currentChallan.Unit = AppStartup.HistorySections(r).RemarkCode
                    End If
                    str = str & _currentChallan.Unit & TextHelper.FieldSeparator()

                    ' Certificate data is written only from 2017 on, and only for the three listed
                    ' Deducteepan values. Every branch appends exactly two fields, so the column
                    ' count stays fixed.
                    If CDbl(yearText) >= 2017 Then
                        If AppStartup.HistorySections(r).Deducteepan = StringDecoder.ReadString(34487) Or AppStartup.HistorySections(r).Deducteepan = StringDecoder.ReadString(34466) Or AppStartup.HistorySections(r).Deducteepan = StringDecoder.ReadString(34445) Then
                            If Trim(AppStartup.HistorySections(r).CertificateFlag) = StringDecoder.ReadString(958) Then
                                _currentChallan.Suffix = Trim(AppStartup.HistorySections(r).CertificateFlag)
                                _currentChallan.Comment = Trim(AppStartup.HistorySections(r).CertificateNo)
                                str = str & _currentChallan.Suffix & TextHelper.FieldSeparator()
                                str = str & _currentChallan.Comment & TextHelper.FieldSeparator()
                            Else
                                _currentChallan.Suffix = Trim(AppStartup.HistorySections(r).CertificateFlag)
                                _currentChallan.Comment = ""
                                str = str & _currentChallan.Suffix & TextHelper.FieldSeparator()
                                str = str & _currentChallan.Comment & TextHelper.FieldSeparator()
                            End If
                        Else
                            _currentChallan.Suffix = ""
                            str = str & _currentChallan.Suffix & TextHelper.FieldSeparator()
                            _currentChallan.Comment = ""
                            str = str & _currentChallan.Comment & TextHelper.FieldSeparator()
                        End If
                    Else
                        _currentChallan.Suffix = ""
                        str = str & _currentChallan.Suffix & TextHelper.FieldSeparator()
                        _currentChallan.Comment = ""
                        str = str & _currentChallan.Comment & TextHelper.FieldSeparator()
                    End If

                    ' Phone and email are written only after 2012, and never for type 28199.
                    If CDbl(yearText) > 2012 Then
                        If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                            _currentChallan.Phone = ""
                            _currentChallan.Email = ""
                        Else
                            _currentChallan.Phone = Trim(AppStartup.HistorySections(r).PhoneNo)
                            _currentChallan.Email = AppStartup.HistorySections(r).EmailId
                        End If
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If
                    str = str & _currentChallan.Phone & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Email & TextHelper.FieldSeparator()

                    ' These cells are read from the SummarySheet row given by
                    ' LicenseValidator.RetryCount, columns 20 and 31. The same sheet row applies
                    ' to every line built in this call.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText).ToUpper() = StringDecoder.ReadString(35727) Or Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText).ToUpper() = StringDecoder.ReadString(34823) Then
                        If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 31).DisplayText).ToUpper() = StringDecoder.ReadString(35730) Then
                            _currentChallan.Street = StringDecoder.ReadString(958)
                        Else
                            _currentChallan.Street = StringDecoder.ReadString(955)
                        End If
                    Else
                        _currentChallan.Street = ""
                    End If

                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 34).DisplayText).ToUpper() = StringDecoder.ReadString(35730) Then
                        _currentChallan.City = PreAddZero(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 35).DisplayText), 5)
                        Dim dateText As String
                        ' CDate parses the cell's display text with the current culture. An empty
                        ' or unparsable cell throws.
                        Dim cellDate As DateTime = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 36).DisplayText)
                        dateText = cellDate.ToString(StringDecoder.ReadString(83842))
                        ' Removes three substrings from the formatted date, so Zip holds only the
                        ' characters that remain.
                        _currentChallan.Zip = Replace(Replace(Replace(dateText, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "")
                    Else
                        _currentChallan.City = ""
                        _currentChallan.Zip = ""
                    End If

                    _currentChallan.Country = ""
                    ' Street, City, Zip and Country are appended only after both branches above
                    ' have set them, which keeps their column order fixed.
                    str = str & _currentChallan.Street & TextHelper.FieldSeparator()
                    str = str & _currentChallan.City & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Zip & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Country & TextHelper.FieldSeparator()

                    ' These nine fields are always empty. They are still emitted so that every
                    ' line has the same number of columns.
                    _currentChallan.Note = ""
                    _currentChallan.Fax = ""
                    _currentChallan.Website = ""
                    _currentChallan.Mobile = ""
                    _currentChallan.Landline = ""
                    _currentChallan.Department = ""
                    _currentChallan.Title = ""
                    _currentChallan.Salutation = ""
                    _currentChallan.Nickname = ""
                    str = str & _currentChallan.Note & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Fax & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Website & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Mobile & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Landline & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Department & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Title & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Salutation & TextHelper.FieldSeparator()
                    ' xplaceHidetxt is applied once, to the whole assembled line including its
                    ' trailing separator, before the newline is added.
                    str = xplaceHidetxt(str & _currentChallan.Nickname & TextHelper.FieldSeparator()) & Environment.NewLine

                    ST.Append(str)
                End If
            Next

            ' The operands are joined with And, which does not short-circuit. CDbl(yearText) and
            ' the last HistoryRows element are evaluated even when _isTemplateLoaded is False, so
            ' a non-numeric year or an empty HistoryRows throws here. The summary is added only
            ' when the last row's SerialNo equals ordinalNo, so it is written once, after the
            ' final row.
            If _isTemplateLoaded And CDbl(yearText) > 2012 And CDbl(AppStartup.HistoryRows(UBound(AppStartup.HistoryRows)).SerialNo) = ordinalNo Then
                ' _excessAmount is set only when ErrorFlag is 0 and is never cleared in this
                ' method.
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                ' jk is 0 when no entry matched rowSeq.
                ST.Append(BuildReportText3(rowSeq, ordinalNo, yearText, jk))
            End If

            result = ST.ToString
        Catch ex As Exception
            ' The wait message is closed first so it does not stay open over the error box. result
            ' is never assigned on this path.
            AppStartup.CloseWaitMessage()
            MsgBox(StringDecoder.ReadString(85781) & CStr(RowCounter.GrossIncome) & StringDecoder.ReadString(85856) & AppStartup.HistorySections(r).DeducteeName & StringDecoder.ReadString(76829) & AppStartup.HistorySections(r).Deducteepan & StringDecoder.ReadString(76854) & ex.Message)
        End Try
        Return result
    End Function
End Class
