Option Explicit On

Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "     Procedure for TDS Revise "

    ''' <summary>
    ''' Builds one text line per HistorySections entry whose SerialNo equals C1 and returns all
    ''' lines joined. The sheet scan below only decides whether one extra record is appended. If
    ''' anything in the second block throws, a message box is shown and the function returns
    ''' Nothing.
    ''' </summary>
    Private Function BuildReport(ByVal C1 As Double, ByVal Yr As Double, ByVal Rev As String, ByVal SNo As Double, ByVal StrBy As String) As String
        Dim SBField As New StringBuilder()
        Dim FSO As Scripting.FileSystemObject
        FSO = New Scripting.FileSystemObject
        ' This also repoints the shared SummarySheet to the "IT" worksheet, so other code reading
        ' SummarySheet afterwards sees this sheet.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("IT")
        Dim i As Double
        Dim j As Double
        Dim myrange As DevExpress.Spreadsheet.Range

        Dim CDesg As String

        Dim StrVal As String
        Dim LastDepositDate As String


        myrange = AppStartup.SummarySheet.GetDataRange()


        ' Cleared before every scan so that a value left from an earlier call cannot trigger the
        ' extra record at the end.
        _isTemplateLoaded = False
        Try
            ' DevExpress cell indices are zero-based, so j = 2 is the third sheet row.
            For j = 2 To myrange.BottomRowIndex

                CDesg = UCase(Trim(AppStartup.SummarySheet.Cells(j, 21).DisplayText))


                ' An "END" marker in column 1 or a blank column 3 ends the data. Rows below it are
                ' never checked.
                If (UCase(Trim(AppStartup.SummarySheet.Cells(j, 1).DisplayText)) = UCase("END") Or UCase(Trim(AppStartup.SummarySheet.Cells(j, 3).DisplayText)) = "") Then
                    Exit For
                End If


                ' Val returns 0 for blank or non-numeric text, so an empty column 11 counts as
                ' zero here. One matching row is enough to set the flag. Rows marked IT71B never
                ' count.
                If Val(AppStartup.SummarySheet.Cells(j, 7).DisplayText) <= 0 And Val(AppStartup.SummarySheet.Cells(j, 11).DisplayText) = 0 And CDesg <> "IT71B" Then
                    _isTemplateLoaded = True
                    Exit For
                End If


            Next
        Catch ex As Exception
        End Try

        ' An error during the scan above is swallowed, and the flag keeps whatever value it had
        ' reached. An error from here on aborts the whole build.
        Try
            ' Holds the Quantity of the last line written. It is handed to BuildRecordText, so it
            ' must reflect the final matching entry.
            Dim RecNo As Integer = 0

            For i = 0 To UBound(AppStartup.HistorySections)

                ' CDbl throws on a non-numeric SerialNo, which ends the build through the Catch
                ' below.
                If CDbl(AppStartup.HistorySections(i).SerialNo) = C1 Then

                    StrVal = ""

                    ' The counter is shared across calls and incremented before use, so line
                    ' numbers continue from the previous challan. For example, if two lines were
                    ' written earlier, this line gets 3.
                    RowCounter.GrossIncome += 1

                    _currentChallan.RowNumber = CStr(RowCounter.GrossIncome)

                    ' The order of these appends fixes the column positions in the output.
                    ' Inserting or dropping a field shifts every field after it.
                    StrVal = StrVal & _currentChallan.RowNumber & TextHelper.FieldSeparator()

                    _currentChallan.Header = "Inserted Line No"

                    StrVal = StrVal & _currentChallan.Header & TextHelper.FieldSeparator()

                    _currentChallan.Code = CStr(_totalAmount)

                    StrVal = StrVal & _currentChallan.Code & TextHelper.FieldSeparator()

                    _currentChallan.Ordinal = CStr(Yr)

                    StrVal = StrVal & _currentChallan.Ordinal & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        ' For this mode the line number comes from IncrementRowCounter, keyed by
                        ' the serial number, instead of the entry's stored RecordNo.
                        _currentChallan.Quantity = CStr(IncrementRowCounter(CDbl(AppStartup.HistorySections(i).SerialNo)))
                    Else
                        _currentChallan.Quantity = CStr(Val(AppStartup.HistorySections(i).RecordNo))
                    End If
                    ' CInt throws if Quantity is not numeric.
                    RecNo = CInt(_currentChallan.Quantity)
                    StrVal = StrVal & _currentChallan.Quantity & TextHelper.FieldSeparator()

                    ' Only these three modes write a status field. A mode matching none of them
                    ' adds no field at this position.
                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28448) Then

                        _currentChallan.StatusText = StringDecoder.ReadString(29815)
                        StrVal = StrVal & _currentChallan.StatusText & TextHelper.FieldSeparator()

                    ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then

                        _currentChallan.StatusText = StringDecoder.ReadString(34671)
                        StrVal = StrVal & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then

                        _currentChallan.StatusText = StringDecoder.ReadString(34644)
                        StrVal = StrVal & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    End If

                    ' From 2010 on, the short code is written only for the three listed PAN
                    ' values. Up to 2009, two modes also write it when PanRefNo is a positive
                    ' number. The value is padded to width 9.
                    If CDbl(Rev) > 2009 Then
                        If Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34445) Or Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34466) Or Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34487) Then
                            _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 9)
                        Else
                            _currentChallan.ShortCode = ""
                        End If
                    ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28448) Then
                        If Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34445) Or Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34466) Or Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34487) Then
                            _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 9)
                        ElseIf Len(Trim(AppStartup.HistorySections(i).PanRefNo)) > 0 Then
                            If Val(Trim(AppStartup.HistorySections(i).PanRefNo)) > 0 Then
                                _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 9)
                            Else
                                _currentChallan.ShortCode = ""
                            End If
                        Else
                            _currentChallan.ShortCode = ""
                        End If
                    End If
                    StrVal = StrVal & _currentChallan.ShortCode & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Description = ""
                        StrVal = StrVal & _currentChallan.Description & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Description = AppStartup.HistorySections(i).DeducteeCode
                        StrVal = StrVal & _currentChallan.Description & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Name2 = ""
                        StrVal = StrVal & _currentChallan.Name2 & TextHelper.FieldSeparator()
                    Else
                        ' The current PAN is used when RowExists accepts it; otherwise the
                        ' previous PAN is written.
                        If RowExists(AppStartup.HistorySections(i).PAN) Then
                            _currentChallan.Name2 = AppStartup.HistorySections(i).PAN
                        Else
                            _currentChallan.Name2 = AppStartup.HistorySections(i).LastPAN
                        End If
                        StrVal = StrVal & _currentChallan.Name2 & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Owner = AppStartup.HistorySections(i).PAN
                    Else
                        _currentChallan.Owner = AppStartup.HistorySections(i).PAN
                    End If
                    StrVal = StrVal & _currentChallan.Owner & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Notes = ""
                    Else
                        _currentChallan.Notes = ""
                    End If
                    StrVal = StrVal & _currentChallan.Notes & TextHelper.FieldSeparator()

                    ' The reference field is padded to width 10. For the 28199 mode the previous
                    ' reference is used instead, and only when one is present.
                    If CDbl(Rev) > 2009 Then
                        If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28448) Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 10)
                        ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                            If Len(AppStartup.HistorySections(i).LastPanRefNo) > 0 Then
                                _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).LastPanRefNo, 10)
                            Else
                                _currentChallan.Tag = ""
                            End If
                        ElseIf Len(Trim(AppStartup.HistorySections(i).LastPanRefNo)) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        If Len(AppStartup.HistorySections(i).LastPanRefNo) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).LastPanRefNo, 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    Else
                        _currentChallan.Tag = ""
                    End If
                    StrVal = StrVal & _currentChallan.Tag & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Reference = ""
                        StrVal = StrVal & _currentChallan.Reference & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Reference = StripDisallowedChars(AppStartup.HistorySections(i).DeducteeName)
                        StrVal = StrVal & _currentChallan.Reference & TextHelper.FieldSeparator()
                    End If

                    ' Two decimals, a leading zero, no parentheses and no digit grouping. For
                    ' example, 1234.5 becomes "1234.50", and a blank value becomes "0.00" through
                    ' Val.
                    _currentChallan.Weight = FormatNumber(Val(AppStartup.HistorySections(i).TDSAmount), 2, TriState.True, TriState.False, TriState.False)
                    StrVal = StrVal & _currentChallan.Weight & TextHelper.FieldSeparator()
                    _currentChallan.Width2 = FormatNumber(Val(AppStartup.HistorySections(i).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    StrVal = StrVal & _currentChallan.Width2 & TextHelper.FieldSeparator()
                    _currentChallan.Height = FormatNumber(Val(AppStartup.HistorySections(i).EduCess), 2, TriState.True, TriState.False, TriState.False)
                    StrVal = StrVal & _currentChallan.Height & TextHelper.FieldSeparator()
                    _currentChallan.Total = FormatNumber(Val(AppStartup.HistorySections(i).TotalDeducted), 2, TriState.True, TriState.False, TriState.False)
                    StrVal = StrVal & _currentChallan.Total & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Discount = ""
                        StrVal = StrVal & _currentChallan.Discount & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Discount = FormatNumber(Val(AppStartup.HistorySections(i).LastTotalDeducted), 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & _currentChallan.Discount & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Tax = FormatNumber(Val(AppStartup.HistorySections(i).TotalDeposited), 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & _currentChallan.Tax & TextHelper.FieldSeparator()
                    Else
                        ' This branch formats the raw value without Val, so a blank or non-numeric
                        ' TotalDeposited throws here rather than printing 0.00.
                        _currentChallan.Tax = FormatNumber(AppStartup.HistorySections(i).TotalDeposited, 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & _currentChallan.Tax & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        _currentChallan.Subtotal = ""
                        StrVal = StrVal & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Subtotal = FormatNumber(AppStartup.HistorySections(i).LastTotalDeposited, 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Remarks = ""
                    StrVal = StrVal & _currentChallan.Remarks & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Rate = ""
                        StrVal = StrVal & _currentChallan.Rate & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Rate = FormatNumber(AppStartup.HistorySections(i).AmountPaid, 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & _currentChallan.Rate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        _currentChallan.DueDate = ""
                        StrVal = StrVal & _currentChallan.DueDate & TextHelper.FieldSeparator()
                    Else
                        ' CDate throws on a blank or unparsable PaymentDate, so every entry not in
                        ' the 28199 mode needs a payment date.
                        _currentChallan.DueDate = FormatDateKey(CDate(AppStartup.HistorySections(i).PaymentDate))
                        StrVal = StrVal & _currentChallan.DueDate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        _currentChallan.StartDate = ""
                        StrVal = StrVal & _currentChallan.StartDate & TextHelper.FieldSeparator()
                    Else
                        ' The deduction date is written only when the total deducted, read back
                        ' from its formatted text, is above zero. "0.00" gives 0 and leaves the
                        ' date blank.
                        If Val(_currentChallan.Total) > 0 Then
                            If AppStartup.HistorySections(i).DeductionDate <> "" Then
                                _currentChallan.StartDate = FormatDateKey(CDate(AppStartup.HistorySections(i).DeductionDate))
                            Else
                                _currentChallan.StartDate = ""
                            End If
                        Else
                            _currentChallan.StartDate = ""
                        End If
                        StrVal = StrVal & _currentChallan.StartDate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        _currentChallan.EndDate = ""
                        StrVal = StrVal & _currentChallan.EndDate & TextHelper.FieldSeparator()
                    Else
                        ' A blank deposit date falls back to StrBy. Only real deposit dates are
                        ' remembered, and the last one is passed to BuildRecordText. It stays
                        ' Nothing if no entry had one.
                        If AppStartup.HistorySections(i).DepositDate <> "" Then
                            _currentChallan.EndDate = FormatDateKey(CDate(AppStartup.HistorySections(i).DepositDate))
                            LastDepositDate = AppStartup.HistorySections(i).DepositDate
                        Else
                            _currentChallan.EndDate = FormatDateKey(CDate(StrBy))
                        End If
                        StrVal = StrVal & _currentChallan.EndDate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Category = ""
                        StrVal = StrVal & _currentChallan.Category & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Category = ""
                        StrVal = StrVal & _currentChallan.Category & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Channel = ""
                    StrVal = StrVal & _currentChallan.Channel & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Region = ""
                        StrVal = StrVal & _currentChallan.Region & TextHelper.FieldSeparator()
                    Else
                        ' After 2012 BookEntry is not written in this field, but it still selects
                        ' the value written in the later field.
                        If CDbl(Rev) > 2012 Then
                            _currentChallan.Region = ""
                        Else
                            _currentChallan.Region = AppStartup.HistorySections(i).BookEntry
                        End If
                        StrVal = StrVal & _currentChallan.Region & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Prefix = ""
                    StrVal = StrVal & _currentChallan.Prefix & TextHelper.FieldSeparator()

                    ' From 2010 on, RemarkCode is written unchanged. Up to 2009, one specific code
                    ' is blanked out.
                    If CDbl(Rev) > 2009 Then
                        _currentChallan.Unit = AppStartup.HistorySections(i).RemarkCode
                    ElseIf Trim(UCase(AppStartup.HistorySections(i).RemarkCode)) = StringDecoder.ReadString(34647) Then
                        _currentChallan.Unit = ""
                    Else
                        _currentChallan.Unit = AppStartup.HistorySections(i).RemarkCode
                    End If
                    StrVal = StrVal & _currentChallan.Unit & TextHelper.FieldSeparator()

                    _currentChallan.Suffix = ""
                    StrVal = StrVal & _currentChallan.Suffix & TextHelper.FieldSeparator()
                    _currentChallan.Comment = ""
                    StrVal = StrVal & _currentChallan.Comment & TextHelper.FieldSeparator()

                    ' These two fields are filled only after 2012 and never for the 28199 mode.
                    ' Before that they stay empty but still occupy their columns.
                    If CDbl(Rev) > 2012 Then
                        If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                            _currentChallan.Phone = ""
                            _currentChallan.Email = ""
                        Else
                            If Trim(AppStartup.HistorySections(i).BookEntry) = StringDecoder.ReadString(958) Then
                                _currentChallan.Phone = Trim(StringDecoder.ReadString(59297))
                            Else
                                _currentChallan.Phone = Trim(StringDecoder.ReadString(59304))
                            End If
                            _currentChallan.Email = AppStartup.HistorySections(i).SectionInfo
                        End If
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If
                    StrVal = StrVal & _currentChallan.Phone & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Email & TextHelper.FieldSeparator()

                    _currentChallan.Street = ""
                    _currentChallan.City = ""
                    _currentChallan.Zip = ""
                    _currentChallan.Country = ""
                    StrVal = StrVal & _currentChallan.Street & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.City & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Zip & TextHelper.FieldSeparator()
                    _currentChallan.Note = ""
                    _currentChallan.Fax = ""
                    _currentChallan.Website = ""
                    _currentChallan.Mobile = ""
                    _currentChallan.Landline = ""
                    _currentChallan.Department = ""
                    _currentChallan.Title = ""
                    _currentChallan.Salutation = ""
                    _currentChallan.Nickname = ""
                    StrVal = StrVal & _currentChallan.Country & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Note & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Fax & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Website & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Mobile & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Landline & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Department & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Title & TextHelper.FieldSeparator()
                    StrVal = StrVal & _currentChallan.Salutation & TextHelper.FieldSeparator()
                    ' xplaceHidetxt is applied to the whole line, including its trailing
                    ' separator, before the newline is added. Every line therefore ends with a
                    ' separator.
                    StrVal = xplaceHidetxt(StrVal & _currentChallan.Nickname & TextHelper.FieldSeparator()) & System.Environment.NewLine

                    SBField.Append(StrVal)

                End If
            Next

            ' The extra record is appended at most once per call. That happens only when the scan
            ' found a qualifying row, the year is after 2012, and the last HistoryRows entry's
            ' RecordNo equals Yr.
            If _isTemplateLoaded And CDbl(Rev) > 2012 And CDbl(AppStartup.HistoryRows(AppStartup.HistoryRows.Length - 1).RecordNo) = Yr Then

                ' _excessAmount is raised only while no error has been flagged; otherwise it keeps
                ' its current value.
                If RowCounter.ErrorFlag = 0 Then _excessAmount = 1

                ' Receives the last deposit date and line number from the loop above, so this call
                ' must stay after the loop.
                SBField.Append(BuildRecordText(C1, Yr, LastDepositDate, Rev, RecNo))

            End If
            BuildReport = SBField.ToString

        Catch ex As Exception
            AppStartup.CloseWaitMessage()
            ' The message reports the running line counter and the name and PAN of the entry at
            ' index i, to locate the entry being processed.
            MsgBox("Sheet : " & CStr(RowCounter.GrossIncome) & " == " & AppStartup.HistorySections(i).DeducteeName & " CP OR CH  == " & AppStartup.HistorySections(i).PAN & vbCrLf & ex.Message)

        End Try

    End Function


#End Region


End Class
