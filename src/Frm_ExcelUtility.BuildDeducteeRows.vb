' Builds the output text for every entry in AppStartup.HistorySections whose seq equals rowSeq,
' producing one line per matching entry. Each line is a fixed run of fields, each followed by
' TextHelper.FieldSeparator(), and the shared ReportLine fields are filled along the way. Which
' fields are filled or left blank depends on the entry's EntryType, on the numeric value of
' yearText, and on cells of AppStartup.SummarySheet in the row given by
' LicenseValidator.RetryCount. RowCounter.RecordNumber is shared state that advances once per
' line. After the loop, text from BuildReportText3 may be appended. Any exception shows a message
' box, and the function then returns Nothing.
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' rowSeq selects the sections to output. ordinalNo is written into each line and is also
    ''' compared with the last HistoryRows serial number. yearText must convert with CDbl, because a
    ''' non-numeric year throws as soon as the first matching entry reaches the year checks.
    ''' </summary>
    Private Function BuildDeducteeRows(ByVal rowSeq As Double, ByVal ordinalNo As Double, ByVal yearText As String, ByVal depositeeOffice As Double) As String
        Dim result As String
        Dim ST As New StringBuilder
        Dim str As String
        ' r is declared outside the Try so the Catch can report the entry being processed. Once
        ' the loop finishes normally, r is one past UBound(HistorySections).
        Dim r As Double = 0
        Dim FS As New Scripting.FileSystemObject
        Dim jk As Integer = 0

        jk = 0
        Try
            ' The whole array is scanned and more than one entry can match. Each match adds its
            ' own line, in array order.
            For r = 0 To UBound(AppStartup.HistorySections)
                ' seq is compared numerically through CDbl, so "05" matches a rowSeq of 5. A seq
                ' that cannot convert throws, and the Catch handles it.
                If CDbl(AppStartup.HistorySections(r).seq) = rowSeq Then
                    str = ""
                    ' RowCounter.RecordNumber is not reset here. Line numbers therefore continue
                    ' across calls, and the error message uses the same count to identify the
                    ' failing line.
                    RowCounter.RecordNumber += 1
                    ReportLine.RowNumber = CStr(RowCounter.RecordNumber)
                    str = str & ReportLine.RowNumber & TextHelper.FieldSeparator()

                    ReportLine.Header = StringDecoder.ReadString(961)
                    str = str & ReportLine.Header & TextHelper.FieldSeparator()

                    ' Code is the form field _totalAmount, so every line built in one call carries
                    ' the same value.
                    ReportLine.Code = CStr(_totalAmount)
                    str = str & ReportLine.Code & TextHelper.FieldSeparator()

                    ReportLine.Ordinal = CStr(ordinalNo)
                    str = str & ReportLine.Ordinal & TextHelper.FieldSeparator()

                    ' For the entry type read at 28087, Quantity comes from IncrementRowCounter,
                    ' which is called once for each such line. Other types use the entry's own
                    ' SerialNo.
                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        ReportLine.Quantity = CStr(IncrementRowCounter(CDbl(AppStartup.HistorySections(r).seq)))
                    Else
                        ReportLine.Quantity = AppStartup.HistorySections(r).SerialNo
                    End If
                    ' jk keeps the quantity of the last matching row and is passed to
                    ' BuildReportText3. Val reads leading digits only, so "12abc" gives 12 and
                    ' non-numeric text gives 0. CInt then rounds to even.
                    jk = CInt(Val(ReportLine.Quantity))
                    str = str & ReportLine.Quantity & TextHelper.FieldSeparator()

                    ' The status text is picked for three entry types. A type matching none of
                    ' them appends no field here, and StatusText keeps whatever value it held
                    ' before. This matters for the Unit check further down.
                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28448) Then
                        ReportLine.StatusText = StringDecoder.ReadString(29815)
                        str = str & ReportLine.StatusText & TextHelper.FieldSeparator()
                    ElseIf AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.StatusText = StringDecoder.ReadString(34671)
                        str = str & ReportLine.StatusText & TextHelper.FieldSeparator()
                    ElseIf AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        ReportLine.StatusText = StringDecoder.ReadString(34644)
                        str = str & ReportLine.StatusText & TextHelper.FieldSeparator()
                    End If

                    ReportLine.ShortCode = ""
                    str = str & ReportLine.ShortCode & TextHelper.FieldSeparator()

                    ' The 28199 entry type leaves Description blank, and every other type writes
                    ' SectionCode.
                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.Description = ""
                        str = str & ReportLine.Description & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Description = AppStartup.HistorySections(r).SectionCode
                        str = str & ReportLine.Description & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        ReportLine.Name2 = ""
                        str = str & ReportLine.Name2 & TextHelper.FieldSeparator()
                    Else
                        ' For types other than 28087, the PAN with spaces handled by SpaceReplace
                        ' is used when RowExists accepts it. Otherwise PanReference is written
                        ' instead.
                        If RowExists(SpaceReplace(AppStartup.HistorySections(r).Deducteepan)) Then
                            ReportLine.Name2 = SpaceReplace(AppStartup.HistorySections(r).Deducteepan)
                        Else
                            ReportLine.Name2 = AppStartup.HistorySections(r).PanReference
                        End If
                        str = str & ReportLine.Name2 & TextHelper.FieldSeparator()
                    End If

                    ' Both branches give the same value, so Owner is always the space-replaced
                    ' Deducteepan, whatever the type.
                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        ReportLine.Owner = SpaceReplace(AppStartup.HistorySections(r).Deducteepan)
                    Else
                        ReportLine.Owner = SpaceReplace(AppStartup.HistorySections(r).Deducteepan)
                    End If
                    str = str & ReportLine.Owner & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        ReportLine.Notes = ""
                    Else
                        ' Notes is dateTimeBSR passed through FormatAmountToWidth with width 10,
                        ' and it is left blank for the 28087 type.
                        ReportLine.Notes = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(r).dateTimeBSR, 10)
                    End If
                    str = str & ReportLine.Notes & TextHelper.FieldSeparator()

                    ' Tag selection works as follows. Types 28087 and 28448 always use
                    ' TransactionDate. Type 28199 uses dateTimeBSR itself, and only when it is
                    ' non-empty without trimming, so "  " still counts as present. Any other type
                    ' uses TransactionDate only when the trimmed dateTimeBSR is non-empty, so a
                    ' dateTimeBSR of "  " gives a blank Tag.
                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28448) Then
                        ReportLine.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(r).TransactionDate, 10)
                    ElseIf AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        If Len(AppStartup.HistorySections(r).dateTimeBSR) > 0 Then
                            ReportLine.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(r).dateTimeBSR, 10)
                        Else
                            ReportLine.Tag = ""
                        End If
                    ElseIf Len(Trim(AppStartup.HistorySections(r).dateTimeBSR)) > 0 Then
                        ReportLine.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(r).TransactionDate, 10)
                    Else
                        ReportLine.Tag = ""
                    End If
                    str = str & ReportLine.Tag & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.Reference = ""
                        str = str & ReportLine.Reference & TextHelper.FieldSeparator()
                    Else
                        ' For types other than 28199, Reference is DeducteeName after
                        ' StripDisallowedChars.
                        ReportLine.Reference = StripDisallowedChars(AppStartup.HistorySections(r).DeducteeName)
                        str = str & ReportLine.Reference & TextHelper.FieldSeparator()
                    End If

                    ' Amounts go through Val and then FormatNumber with 2 decimals, a leading
                    ' zero, no parentheses for negatives and no digit grouping. For example,
                    ' "1234.5" gives "1234.50", ".5" gives "0.50", and "abc" gives "0.00".
                    ReportLine.Weight = FormatNumber(Val(AppStartup.HistorySections(r).AmountPaid), 2, TriState.True, TriState.False, TriState.False)
                    str = str & ReportLine.Weight & TextHelper.FieldSeparator()

                    ReportLine.Width2 = FormatNumber(Val(AppStartup.HistorySections(r).TdsAmount), 2, TriState.True, TriState.False, TriState.False)
                    str = str & ReportLine.Width2 & TextHelper.FieldSeparator()

                    ReportLine.Height = FormatNumber(Val(AppStartup.HistorySections(r).SurchargeAmount), 2, TriState.True, TriState.False, TriState.False)
                    str = str & ReportLine.Height & TextHelper.FieldSeparator()

                    ReportLine.Total = FormatNumber(Val(AppStartup.HistorySections(r).TotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    str = str & ReportLine.Total & TextHelper.FieldSeparator()

                    ' The 28087 type leaves Discount blank, and other types format CessAmount the
                    ' same way as the amounts above.
                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        ReportLine.Discount = ""
                        str = str & ReportLine.Discount & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Discount = FormatNumber(Val(AppStartup.HistorySections(r).CessAmount), 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Discount & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        ReportLine.Tax = FormatNumber(Val(AppStartup.HistorySections(r).TaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Tax & TextHelper.FieldSeparator()
                    Else
                        ' This branch passes TaxDeposited without Val. A blank value becomes 0.00; a
                        ' value that cannot convert to a number raises an exception and ends the
                        ' whole call in the Catch.
                        ReportLine.Tax = FormatNumber(If(Trim(AppStartup.HistorySections(r).TaxDeposited) = "", "0", AppStartup.HistorySections(r).TaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Tax & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28087) Then
                        ReportLine.Subtotal = ""
                        str = str & ReportLine.Subtotal & TextHelper.FieldSeparator()
                    Else
                        ' EducationCess, HigherEduCess and TotalDeposited are given to
                        ' FormatNumber without Val. A value that cannot convert to a number,
                        ' including blank, raises an exception, and the Catch ends the call.
                        ReportLine.Subtotal = FormatNumber(AppStartup.HistorySections(r).EducationCess, 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Subtotal & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.Remarks = ""
                    Else
                        ReportLine.Remarks = FormatNumber(AppStartup.HistorySections(r).HigherEduCess, 2, TriState.True, TriState.False, TriState.False)
                    End If
                    str = str & ReportLine.Remarks & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.Rate = ""
                        str = str & ReportLine.Rate & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Rate = FormatNumber(AppStartup.HistorySections(r).TotalDeposited, 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Rate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.DueDate = ""
                        str = str & ReportLine.DueDate & TextHelper.FieldSeparator()
                    Else
                        ' PaymentDate must parse with CDate under the current culture, otherwise
                        ' the call fails into the Catch. The result is then formatted by
                        ' FormatDateKey.
                        ReportLine.DueDate = FormatDateKey(CDate(AppStartup.HistorySections(r).PaymentDate))
                        str = str & ReportLine.DueDate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.StartDate = ""
                        str = str & ReportLine.StartDate & TextHelper.FieldSeparator()
                    Else
                        ' The check reuses the already formatted Total. For example,
                        ' TotalTaxDeducted "150" becomes "150.00", Val gives 150, and
                        ' DeductionDate is written. A Total of "0.00" leaves StartDate blank and
                        ' DeductionDate is never parsed.
                        If Val(ReportLine.Total) > 0 Then
                            ReportLine.StartDate = FormatDateKey(CDate(AppStartup.HistorySections(r).DeductionDate))
                        Else
                            ReportLine.StartDate = ""
                        End If
                        str = str & ReportLine.StartDate & TextHelper.FieldSeparator()
                    End If

                    ReportLine.EndDate = ""
                    str = str & ReportLine.EndDate & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.Category = ""
                        str = str & ReportLine.Category & TextHelper.FieldSeparator()
                    Else
                        ' TaxRate is formatted with four decimals, so "10" becomes "10.0000". A
                        ' value that cannot convert throws, like the amounts above.
                        ReportLine.Category = FormatNumber(AppStartup.HistorySections(r).TaxRate, 4, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Category & TextHelper.FieldSeparator()
                    End If

                    ReportLine.Channel = ""
                    str = str & ReportLine.Channel & TextHelper.FieldSeparator()

                    ' Region is written only when yearText is 2012 or lower and the type is not
                    ' 28199. For example, "2012" writes ReasonCode and "2013" writes a blank.
                    If CDbl(yearText) > 2012 Then
                        ReportLine.Region = ""
                        str = str & ReportLine.Region & TextHelper.FieldSeparator()
                    ElseIf AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                        ReportLine.Region = ""
                        str = str & ReportLine.Region & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Region = AppStartup.HistorySections(r).ReasonCode
                        str = str & ReportLine.Region & TextHelper.FieldSeparator()
                    End If

                    ReportLine.Prefix = ""
                    str = str & ReportLine.Prefix & TextHelper.FieldSeparator()

                    ' StatusText matches 34671 only when this entry's type was 28199, or when a
                    ' previous line left that value and this type set none. In that case
                    ' RemarkCode is compared upper-cased against three values and blanked on a
                    ' match. Otherwise RemarkCode is written as stored, with its original case.
                    If ReportLine.StatusText = StringDecoder.ReadString(34671) Then
                        If UCase(AppStartup.HistorySections(r).RemarkCode) = StringDecoder.ReadString(34644) Or UCase(AppStartup.HistorySections(r).RemarkCode) = StringDecoder.ReadString(34641) Or UCase(AppStartup.HistorySections(r).RemarkCode) = StringDecoder.ReadString(958) Then
                            ReportLine.Unit = ""
                        Else
                            ReportLine.Unit = AppStartup.HistorySections(r).RemarkCode
                        End If
                    Else
                        ReportLine.Unit = AppStartup.HistorySections(r).RemarkCode
                    End If
                    str = str & ReportLine.Unit & TextHelper.FieldSeparator()

                    ' From year 2017 on, and only for a Deducteepan equal to one of three values
                    ' (compared raw, not space-replaced), Suffix is written as the trimmed
                    ' CertificateFlag. Comment is written as CertificateNo only when that flag
                    ' equals the 958 value. Every other path writes two blank fields, so the
                    ' column count stays the same.
                    If CDbl(yearText) >= 2017 Then
                        If AppStartup.HistorySections(r).Deducteepan = StringDecoder.ReadString(34487) Or AppStartup.HistorySections(r).Deducteepan = StringDecoder.ReadString(34466) Or AppStartup.HistorySections(r).Deducteepan = StringDecoder.ReadString(34445) Then
                            If Trim(AppStartup.HistorySections(r).CertificateFlag) = StringDecoder.ReadString(958) Then
                                ReportLine.Suffix = Trim(AppStartup.HistorySections(r).CertificateFlag)
                                ReportLine.Comment = Trim(AppStartup.HistorySections(r).CertificateNo)
                                str = str & ReportLine.Suffix & TextHelper.FieldSeparator()
                                str = str & ReportLine.Comment & TextHelper.FieldSeparator()
                            Else
                                ReportLine.Suffix = Trim(AppStartup.HistorySections(r).CertificateFlag)
                                ReportLine.Comment = ""
                                str = str & ReportLine.Suffix & TextHelper.FieldSeparator()
                                str = str & ReportLine.Comment & TextHelper.FieldSeparator()
                            End If
                        Else
                            ReportLine.Suffix = ""
                            str = str & ReportLine.Suffix & TextHelper.FieldSeparator()
                            ReportLine.Comment = ""
                            str = str & ReportLine.Comment & TextHelper.FieldSeparator()
                        End If
                    Else
                        ReportLine.Suffix = ""
                        str = str & ReportLine.Suffix & TextHelper.FieldSeparator()
                        ReportLine.Comment = ""
                        str = str & ReportLine.Comment & TextHelper.FieldSeparator()
                    End If

                    ' Phone and Email are filled only after 2012 and only for types other than
                    ' 28199. Both are appended together after the branch, so each path yields
                    ' exactly two fields.
                    If CDbl(yearText) > 2012 Then
                        If AppStartup.HistorySections(r).EntryType = StringDecoder.ReadString(28199) Then
                            ReportLine.Phone = ""
                            ReportLine.Email = ""
                        Else
                            ReportLine.Phone = Trim(AppStartup.HistorySections(r).PhoneNo)
                            ReportLine.Email = AppStartup.HistorySections(r).EmailId
                        End If
                    Else
                        ReportLine.Phone = ""
                        ReportLine.Email = ""
                    End If
                    str = str & ReportLine.Phone & TextHelper.FieldSeparator()
                    str = str & ReportLine.Email & TextHelper.FieldSeparator()

                    ' Street comes from SummarySheet columns 20 and 31 of the row
                    ' LicenseValidator.RetryCount, not from the entry. It is therefore identical
                    ' for every line built in this call. The cell text is trimmed and upper-cased
                    ' before comparison.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText).ToUpper() = StringDecoder.ReadString(35727) Or Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText).ToUpper() = StringDecoder.ReadString(34823) Then
                        If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 31).DisplayText).ToUpper() = StringDecoder.ReadString(35730) Then
                            ReportLine.Street = StringDecoder.ReadString(958)
                        Else
                            ReportLine.Street = StringDecoder.ReadString(955)
                        End If
                    Else
                        ReportLine.Street = ""
                    End If

                    ' When column 34 matches, City is column 35 padded by PreAddZero to 5
                    ' characters. Zip is column 36 parsed with CDate, formatted with the 83842
                    ' format, and then stripped of three separator strings. A column 36 that does
                    ' not parse as a date throws into the Catch.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 34).DisplayText).ToUpper() = StringDecoder.ReadString(35730) Then
                        ReportLine.City = PreAddZero(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 35).DisplayText), 5)
                        Dim dateText As String
                        Dim cellDate As DateTime = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 36).DisplayText)
                        dateText = cellDate.ToString(StringDecoder.ReadString(83842))
                        ReportLine.Zip = Replace(Replace(Replace(dateText, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "")
                    Else
                        ReportLine.City = ""
                        ReportLine.Zip = ""
                    End If

                    ' Street, City and Zip are appended only here, after all three are decided,
                    ' followed by the always-blank Country.
                    ReportLine.Country = ""
                    str = str & ReportLine.Street & TextHelper.FieldSeparator()
                    str = str & ReportLine.City & TextHelper.FieldSeparator()
                    str = str & ReportLine.Zip & TextHelper.FieldSeparator()
                    str = str & ReportLine.Country & TextHelper.FieldSeparator()

                    ' The nine trailing fields are always blank, but each still adds a separator,
                    ' so every line keeps the same field count.
                    ReportLine.Note = ""
                    ReportLine.Fax = ""
                    ReportLine.Website = ""
                    ReportLine.Mobile = ""
                    ReportLine.Landline = ""
                    ReportLine.Department = ""
                    ReportLine.Title = ""
                    ReportLine.Salutation = ""
                    ReportLine.Nickname = ""
                    str = str & ReportLine.Note & TextHelper.FieldSeparator()
                    str = str & ReportLine.Fax & TextHelper.FieldSeparator()
                    str = str & ReportLine.Website & TextHelper.FieldSeparator()
                    str = str & ReportLine.Mobile & TextHelper.FieldSeparator()
                    str = str & ReportLine.Landline & TextHelper.FieldSeparator()
                    str = str & ReportLine.Department & TextHelper.FieldSeparator()
                    str = str & ReportLine.Title & TextHelper.FieldSeparator()
                    str = str & ReportLine.Salutation & TextHelper.FieldSeparator()
                    ' xplaceHidetxt is applied to the whole assembled line. The newline is added
                    ' after that call, so it is not passed through it.
                    str = xplaceHidetxt(str & ReportLine.Nickname & TextHelper.FieldSeparator()) & Environment.NewLine

                    ST.Append(str)
                End If
            Next

            ' And does not short-circuit, so CDbl(yearText) and the lookup of the last HistoryRows
            ' entry run even when _isTemplateLoaded is False. A HistoryRows that is Nothing, or a
            ' SerialNo that is not numeric, therefore throws here.
            If _isTemplateLoaded And CDbl(yearText) > 2012 And CDbl(AppStartup.HistoryRows(UBound(AppStartup.HistoryRows)).SerialNo) = ordinalNo Then
                ' _excessAmount is set before BuildReportText3 runs and only when
                ' RowCounter.ErrorFlag is 0. jk carries the quantity of the last matching entry,
                ' or 0 when no entry matched rowSeq.
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                ST.Append(BuildReportText3(rowSeq, ordinalNo, yearText, jk))
            End If

            ' result is assigned only on success. Every path through the Catch leaves it as
            ' Nothing.
            result = ST.ToString
        Catch ex As Exception
            ' The wait message is closed before the message box appears.
            AppStartup.CloseWaitMessage()
            ' After a failure past the loop (in the checks above or in BuildReportText3), r equals
            ' UBound + 1, so indexing the array would fail. That case, and a HistorySections that
            ' is Nothing, take the shorter message without name and PAN. RowCounter.RecordNumber
            ' in the message is the line count reached so far.
            If AppStartup.HistorySections IsNot Nothing AndAlso r <= UBound(AppStartup.HistorySections) Then
                MsgBox(StringDecoder.ReadString(85781) & CStr(RowCounter.RecordNumber) & StringDecoder.ReadString(85856) & AppStartup.HistorySections(r).DeducteeName & StringDecoder.ReadString(76829) & AppStartup.HistorySections(r).Deducteepan & StringDecoder.ReadString(76854) & ex.Message)
            Else
                MsgBox(StringDecoder.ReadString(85781) & CStr(RowCounter.RecordNumber) & StringDecoder.ReadString(76854) & ex.Message)
            End If
        End Try
        ' On failure the caller receives Nothing rather than partial text, because the lines built
        ' so far in ST are discarded.
        Return result
    End Function
End Class
