' Builds a block of text lines, one for each history section whose quarter equals the requested
' quarter and whose income tax is above zero. Each line is a fixed sequence of fields, every field
' followed by TextHelper.Separator() and the line ended by a newline. A first pass over the
' summary sheet sets _isTemplateLoaded. That flag, a year above 2012 and ChallanRecNo matching the
' last history row together decide whether BuildReport's output is appended after the lines. State
' is shared through AppStartup (workbook, sheets, section arrays), RowCounter and the form fields
' _currentChallan, _totalAmount and _excessAmount. Any exception is reported and logged, and the
' function then returns Nothing.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "For create TDS file"
    ''' <summary>
    ''' qtr_value is matched against each section's Quarter. ChallanRecNo becomes the fourth field
    ''' of every line and is checked against the last history row. FinYr_str is parsed with CDbl
    ''' wherever the year rule applies. Because every field is also stored in _currentChallan, that
    ''' object holds the last line written once the method returns.
    ''' </summary>
    Private Function BuildReport2(ByVal qtr_value As Double, ByVal ChallanRecNo As Double, ByVal FinYr_str As String, ByVal Fin_year As Double) As String
        Dim Result_str As String
        Dim sb As New System.Text.StringBuilder
        Dim fso As New Scripting.FileSystemObject
        ' AppStartup.SummarySheet is shared, so this assignment replaces whatever sheet an earlier
        ' caller left there before the scan reads it.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        Dim Return_str_final As String
        Dim I As Double
        Dim RowIndex As Double
        Dim RowcodeStr As String
        ' The sheet's used data range is taken once, and its BottomRowIndex is the upper bound of
        ' the scan, so rows below the used range are never read.
        Dim ApplyRange As DevExpress.Spreadsheet.Range = AppStartup.SummarySheet.GetDataRange()
        ' The flag is reset on every call so a True from an earlier run cannot carry over; only
        ' the scan below can set it again.
        _isTemplateLoaded = False
        Dim QtyValue As Integer = 0
        QtyValue = 0
        Try
            ' Find where the data rows of the sheet end
            For RowIndex = 2 To ApplyRange.BottomRowIndex
                ' DevExpress cell indexes are zero-based, so the scan begins at the third sheet
                ' row. The code in this column is upper-cased and trimmed before it is compared.
                RowcodeStr = UCase(Trim(AppStartup.SummarySheet.Cells(RowIndex, 27).DisplayText))
                ' Scanning stops, leaving the flag False, at a row whose first column equals the
                ' decoded marker (compared case-insensitively) or whose second column is blank.
                If UCase(Trim(AppStartup.SummarySheet.Cells(RowIndex, 1).DisplayText)) = UCase(StringDecoder.ReadString(51556)) Or UCase(Trim(AppStartup.SummarySheet.Cells(RowIndex, 2).DisplayText)) = "" Then
                    Exit For
                ElseIf Val(AppStartup.SummarySheet.Cells(RowIndex, 10).DisplayText) <= 0 And Val(AppStartup.SummarySheet.Cells(RowIndex, 18).DisplayText) = 0 And RowcodeStr <> StringDecoder.ReadString(52093) Then
                    _isTemplateLoaded = True
                    Exit For
                End If
            Next

            ' If HistorySections has no elements, UBound returns -1, the loop body never runs and
            ' the result holds at most BuildReport's text. If the array is Nothing, UBound throws
            ' and control goes to the Catch.
            Dim n_TDS_App_Index As Double = UBound(AppStartup.HistorySections)
            For I = 0 To n_TDS_App_Index
                ' CDbl throws on a non-numeric Quarter, which ends the whole build in the Catch. A
                ' section whose IncomeTax Val-parses to 0 or less is skipped and uses no record
                ' number.
                If CDbl(AppStartup.HistorySections(I).Quarter) = qtr_value And Val(AppStartup.HistorySections(I).IncomeTax) > 0 Then
                    Return_str_final = ""
                    ' RowCounter.RecordNumber is not reset here, so numbering continues from
                    ' whatever earlier calls left. If it is 5 on entry, the first line written
                    ' is numbered 6.
                    RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                    ' Each field is stored in _currentChallan and also appended to the line. The
                    ' order of these appends fixes the column position of every field, so
                    ' inserting or removing one shifts all later columns.
                    _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                    Return_str_final = Return_str_final & _currentChallan.RowNumber & TextHelper.Separator()
                    ' The header field holds the same decoded text on every line.
                    _currentChallan.Header = StringDecoder.ReadString(961)
                    Return_str_final = Return_str_final & _currentChallan.Header & TextHelper.Separator()
                    ' _totalAmount is read from the form and is not changed here, so every line of
                    ' one call carries the same value in this field.
                    _currentChallan.Code = CStr(_totalAmount)
                    Return_str_final = Return_str_final & _currentChallan.Code & TextHelper.Separator()
                    _currentChallan.Ordinal = CStr(ChallanRecNo)
                    Return_str_final = Return_str_final & _currentChallan.Ordinal & TextHelper.Separator()

                    ' Deductee record number
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Then
                        ' For this action type the number comes from IncrementRowCounter, called
                        ' once per such line with the section's quarter. Every other type takes
                        ' the section's stored RecordNo instead.
                        _currentChallan.Quantity = CStr(IncrementRowCounter(CDbl(AppStartup.HistorySections(I).Quarter)))
                    Else
                        _currentChallan.Quantity = AppStartup.HistorySections(I).RecordNo
                    End If
                    ' QtyValue keeps only the quantity of the last line written and is later
                    ' passed to BuildReport. CInt rounds, so a quantity of "12.6" gives 13, and
                    ' one that Val cannot read gives 0.
                    QtyValue = CInt(Val(_currentChallan.Quantity))
                    If RowCounter.RecordNumber = 154 Then
                        QtyValue = CInt(Val(_currentChallan.Quantity))
                    End If
                    Return_str_final = Return_str_final & _currentChallan.Quantity & TextHelper.Separator()

                    ' Mode
                    _currentChallan.StatusText = ""
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28448) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(29815)
                        Return_str_final = Return_str_final & _currentChallan.StatusText & TextHelper.Separator()
                    ElseIf AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34671)
                        Return_str_final = Return_str_final & _currentChallan.StatusText & TextHelper.Separator()
                    ElseIf AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34644)
                        Return_str_final = Return_str_final & _currentChallan.StatusText & TextHelper.Separator()
                    End If

                    ' An empty field is written here, but its separator still keeps the column
                    ' count.
                    _currentChallan.ShortCode = ""
                    Return_str_final = Return_str_final & _currentChallan.ShortCode & TextHelper.Separator()

                    ' Deductee code
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Description = ""
                        Return_str_final = Return_str_final & _currentChallan.Description & TextHelper.Separator()
                    Else
                        _currentChallan.Description = AppStartup.HistorySections(I).DeducteeCode
                        Return_str_final = Return_str_final & _currentChallan.Description & TextHelper.Separator()
                    End If

                    ' Last PAN
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Name2 = ""
                        Return_str_final = Return_str_final & _currentChallan.Name2 & TextHelper.Separator()
                    Else
                        ' When RowExists returns True for the current PAN, that PAN fills this
                        ' field; otherwise the section's LastPan is used.
                        If RowExists(AppStartup.HistorySections(I).Pan) Then
                            _currentChallan.Name2 = AppStartup.HistorySections(I).Pan
                        Else
                            _currentChallan.Name2 = AppStartup.HistorySections(I).LastPan
                        End If
                        Return_str_final = Return_str_final & _currentChallan.Name2 & TextHelper.Separator()
                    End If

                    ' PAN
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Owner = AppStartup.HistorySections(I).Pan
                    Else
                        _currentChallan.Owner = AppStartup.HistorySections(I).Pan
                    End If
                    Return_str_final = Return_str_final & _currentChallan.Owner & TextHelper.Separator()

                    ' Last PAN reference number
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Notes = ""
                    Else
                        ' The previous reference number goes through FormatAmountToWidth with
                        ' width 10. The same call and width are used for the current reference
                        ' number below.
                        _currentChallan.Notes = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(I).LastPanRefNo, 10)
                    End If
                    Return_str_final = Return_str_final & _currentChallan.Notes & TextHelper.Separator()

                    ' PAN reference number
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28448) Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(I).PanRefNo, 10)
                    ElseIf AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        If Len(AppStartup.HistorySections(I).LastPanRefNo) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(I).LastPanRefNo, 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf Len(Trim(AppStartup.HistorySections(I).LastPanRefNo)) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(I).PanRefNo, 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                    Return_str_final = Return_str_final & _currentChallan.Tag & TextHelper.Separator()

                    ' Name of deductee
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Reference = ""
                        Return_str_final = Return_str_final & _currentChallan.Reference & TextHelper.Separator()
                    Else
                        ' The deductee name passes through StripDisallowedChars before it is
                        ' written.
                        _currentChallan.Reference = StripDisallowedChars(AppStartup.HistorySections(I).DeducteeName)
                        Return_str_final = Return_str_final & _currentChallan.Reference & TextHelper.Separator()
                    End If

                    ' Tax, surcharge, cess and total deducted
                    _currentChallan.Weight = FormatNumber(Val(AppStartup.HistorySections(I).IncomeTax), 2, TriState.True, TriState.False, TriState.False)
                    Return_str_final = Return_str_final & _currentChallan.Weight & TextHelper.Separator()
                    _currentChallan.Width2 = FormatNumber(Val(AppStartup.HistorySections(I).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    Return_str_final = Return_str_final & _currentChallan.Width2 & TextHelper.Separator()
                    _currentChallan.Height = FormatNumber(Val(AppStartup.HistorySections(I).Cess), 2, TriState.True, TriState.False, TriState.False)
                    Return_str_final = Return_str_final & _currentChallan.Height & TextHelper.Separator()
                    _currentChallan.Total = FormatNumber(Val(AppStartup.HistorySections(I).TotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    Return_str_final = Return_str_final & _currentChallan.Total & TextHelper.Separator()

                    ' For the 28087 type the previous total deducted is left empty; other types
                    ' write the Val of LastTotalTaxDeducted with two decimals.
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Discount = ""
                        Return_str_final = Return_str_final & _currentChallan.Discount & TextHelper.Separator()
                    Else
                        _currentChallan.Discount = FormatNumber(Val(AppStartup.HistorySections(I).LastTotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                        Return_str_final = Return_str_final & _currentChallan.Discount & TextHelper.Separator()
                    End If

                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Tax = FormatNumber(Val(AppStartup.HistorySections(I).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        Return_str_final = Return_str_final & _currentChallan.Tax & TextHelper.Separator()
                    Else
                        _currentChallan.Tax = FormatNumber(Val(AppStartup.HistorySections(I).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        Return_str_final = Return_str_final & _currentChallan.Tax & TextHelper.Separator()
                    End If

                    ' The previous total deposited follows the same rule: empty for the 28087
                    ' type, and the formatted LastTotalTaxDeposited otherwise.
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28087) Then
                        _currentChallan.Subtotal = ""
                        Return_str_final = Return_str_final & _currentChallan.Subtotal & TextHelper.Separator()
                    Else
                        _currentChallan.Subtotal = FormatNumber(Val(AppStartup.HistorySections(I).LastTotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        Return_str_final = Return_str_final & _currentChallan.Subtotal & TextHelper.Separator()
                    End If

                    _currentChallan.Remarks = ""
                    Return_str_final = Return_str_final & _currentChallan.Remarks & TextHelper.Separator()

                    ' Amount paid
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Rate = ""
                        Return_str_final = Return_str_final & _currentChallan.Rate & TextHelper.Separator()
                    Else
                        _currentChallan.Rate = FormatNumber(Val(AppStartup.HistorySections(I).AmountPaid), 2, TriState.True, TriState.False, TriState.False)
                        Return_str_final = Return_str_final & _currentChallan.Rate & TextHelper.Separator()
                    End If

                    ' Date of payment
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        _currentChallan.DueDate = ""
                        Return_str_final = Return_str_final & _currentChallan.DueDate & TextHelper.Separator()
                    Else
                        ' CDate throws on a PaymentDate it cannot parse, and that ends the whole
                        ' build in the Catch. Parsed dates go through FormatDateKey.
                        _currentChallan.DueDate = FormatDateKey(CDate(AppStartup.HistorySections(I).PaymentDate))
                        Return_str_final = Return_str_final & _currentChallan.DueDate & TextHelper.Separator()
                    End If

                    ' Date of deduction
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        _currentChallan.StartDate = ""
                        Return_str_final = Return_str_final & _currentChallan.StartDate & TextHelper.Separator()
                    Else
                        ' Total was formatted without grouping, so Val reads all of it back:
                        ' "1500.00" gives 1500 and a date is written, while "0.00" leaves the
                        ' deduction date empty.
                        If Val(_currentChallan.Total) > 0 Then
                            _currentChallan.StartDate = FormatDateKey(CDate(AppStartup.HistorySections(I).DeductionDate))
                        Else
                            _currentChallan.StartDate = ""
                        End If
                        Return_str_final = Return_str_final & _currentChallan.StartDate & TextHelper.Separator()
                    End If

                    _currentChallan.EndDate = ""
                    Return_str_final = Return_str_final & _currentChallan.EndDate & TextHelper.Separator()

                    ' Rate of deduction
                    If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Category = ""
                        Return_str_final = Return_str_final & _currentChallan.Category & TextHelper.Separator()
                    Else
                        ' TaxRate is passed to FormatNumber as it stands, with no Val, and is
                        ' written with four decimals. Text that cannot be converted throws into
                        ' the Catch.
                        _currentChallan.Category = FormatNumber(AppStartup.HistorySections(I).TaxRate, 4, TriState.True, TriState.False, TriState.False)
                        Return_str_final = Return_str_final & _currentChallan.Category & TextHelper.Separator()
                    End If

                    _currentChallan.Channel = ""
                    Return_str_final = Return_str_final & _currentChallan.Channel & TextHelper.Separator()

                    ' With FinYr_str "2013" this field is always empty. With "2012" it holds
                    ' BookEntryFlag unless the type is 28199.
                    If CDbl(FinYr_str) > 2012 Then
                        _currentChallan.Region = ""
                        Return_str_final = Return_str_final & _currentChallan.Region & TextHelper.Separator()
                    ElseIf AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                        _currentChallan.Region = ""
                        Return_str_final = Return_str_final & _currentChallan.Region & TextHelper.Separator()
                    Else
                        _currentChallan.Region = AppStartup.HistorySections(I).BookEntryFlag
                        Return_str_final = Return_str_final & _currentChallan.Region & TextHelper.Separator()
                    End If

                    _currentChallan.Prefix = ""
                    Return_str_final = Return_str_final & _currentChallan.Prefix & TextHelper.Separator()

                    ' Remarks
                    If _currentChallan.StatusText = StringDecoder.ReadString(34671) Then
                        If UCase(AppStartup.HistorySections(I).RemarkCode) = StringDecoder.ReadString(34644) Or UCase(AppStartup.HistorySections(I).RemarkCode) = StringDecoder.ReadString(34641) Or UCase(AppStartup.HistorySections(I).RemarkCode) = StringDecoder.ReadString(958) Then
                            _currentChallan.Unit = ""
                        Else
                            _currentChallan.Unit = AppStartup.HistorySections(I).RemarkCode
                        End If
                    Else
                        _currentChallan.Unit = AppStartup.HistorySections(I).RemarkCode
                    End If
                    Return_str_final = Return_str_final & _currentChallan.Unit & TextHelper.Separator()

                    _currentChallan.Suffix = ""
                    Return_str_final = Return_str_final & _currentChallan.Suffix & TextHelper.Separator()
                    _currentChallan.Comment = ""
                    Return_str_final = Return_str_final & _currentChallan.Comment & TextHelper.Separator()

                    ' Section code and certificate number
                    If CDbl(FinYr_str) > 2012 Then
                        If AppStartup.HistorySections(I).ActionType = StringDecoder.ReadString(28199) Then
                            _currentChallan.Phone = ""
                            _currentChallan.Email = ""
                        Else
                            _currentChallan.Phone = ResolveReportLabel(Trim(AppStartup.HistorySections(I).SectionCode))
                            _currentChallan.Email = AppStartup.HistorySections(I).CertificateNo
                        End If
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If
                    Return_str_final = Return_str_final & _currentChallan.Phone & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Email & TextHelper.Separator()

                    ' Street, City and Zip are appended right away. Country and the other fields
                    ' are appended only after Landline has been worked out, so their column order
                    ' comes from the append sequence and not from where they are assigned.
                    _currentChallan.Street = ""
                    _currentChallan.City = ""
                    _currentChallan.Zip = ""
                    _currentChallan.Country = ""
                    Return_str_final = Return_str_final & _currentChallan.Street & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.City & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Zip & TextHelper.Separator()
                    _currentChallan.Note = ""
                    _currentChallan.Fax = ""
                    _currentChallan.Website = ""
                    _currentChallan.Mobile = ""

                    ' SectionCode is compared here without trimming, so a code padded with spaces
                    ' fails this test even though the trimmed value was used above. A matching
                    ' section with an empty ThresholdAmount gets a fixed decoded value.
                    If AppStartup.HistorySections(I).SectionCode = StringDecoder.ReadString(34556) Then
                        If AppStartup.HistorySections(I).ThresholdAmount <> "" Then
                            _currentChallan.Landline = FormatNumber(AppStartup.HistorySections(I).ThresholdAmount, 2, TriState.True, TriState.False, TriState.False)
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
                    _currentChallan.Alias = ""
                    _currentChallan.Gender = ""
                    _currentChallan.Nationality = ""
                    _currentChallan.Occupation = ""
                    _currentChallan.Employer = ""
                    _currentChallan.Memo = ""
                    ' These appends finish the line in a fixed order, with Landline placed after
                    ' Country, Note, Fax, Website and Mobile.
                    Return_str_final = Return_str_final & _currentChallan.Country & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Note & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Fax & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Website & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Mobile & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Landline & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Department & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Title & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Salutation & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Nickname & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Alias & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Gender & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Nationality & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Occupation & TextHelper.Separator()
                    Return_str_final = Return_str_final & _currentChallan.Employer & TextHelper.Separator()
                    ' The whole line, including its trailing separator, passes through
                    ' xplaceHidetxt before the newline is added. Every line therefore ends with
                    ' Environment.NewLine.
                    Return_str_final = xplaceHidetxt(Return_str_final & _currentChallan.Memo & TextHelper.Separator()) & Environment.NewLine

                    ' Lines accumulate in HistorySections order.
                    sb.Append(Return_str_final)
                End If
            Next

            ' AndAlso stops at the first False test, so FinYr_str and HistoryRows are read
            ' only when _isTemplateLoaded is True. Then FinYr_str must parse as a number, and
            ' HistoryRows must have at least one element. Otherwise the exception goes to the
            ' Catch below.
            If _isTemplateLoaded AndAlso CDbl(FinYr_str) > 2012 AndAlso CDbl(AppStartup.HistoryRows(UBound(AppStartup.HistoryRows)).RecordNo) = ChallanRecNo Then
                ' _excessAmount is set to 1 only when RowCounter.ErrorFlag is 0; otherwise it
                ' keeps its earlier value. BuildReport receives QtyValue, which stays 0 if no line
                ' was written.
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                sb.Append(BuildReport(qtr_value, ChallanRecNo, FinYr_str, QtyValue))
            End If

            ' The result is assigned only on success. After an exception it stays Nothing, and any
            ' lines already built are discarded.
            Result_str = sb.ToString()
        Catch ex As Exception
            ' The wait message is closed before the message box opens, so the box is not shown
            ' alongside it.
            AppStartup.CloseWaitMessage()
            MsgBox(StringDecoder.ReadString(85633) & CStr(RowCounter.RecordNumber) & StringDecoder.ReadString(76794) & If(I >= 0 AndAlso I <= UBound(AppStartup.HistorySections), AppStartup.HistorySections(I).DeducteeName, "") & StringDecoder.ReadString(76829) & If(I >= 0 AndAlso I <= UBound(AppStartup.HistorySections), AppStartup.HistorySections(I).Pan, "") & StringDecoder.ReadString(76854) & ex.Message)
            ' The exception text is logged together with a decoded label joined to
            ' AppStartup.DownloadUrl.
            AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(85437) & AppStartup.DownloadUrl, StringDecoder.ReadString(85706))
        End Try

        ' Callers receive Nothing after a failure and must treat that differently from an empty
        ' string, which is what a successful run with no matching sections returns.
        Return Result_str
    End Function
#End Region
End Class
