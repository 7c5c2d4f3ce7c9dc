' Builds the delimited detail lines for one section of _sourceTable and streams them to
' LicenseValidator.LogWriter in batches. Each matching row fills the shared _currentChallan object
' field by field, and the same values are appended to a line string, each followed by
' TextHelper.Separator(). Which column feeds a field, or whether the field stays empty, depends on
' the code in column 20 and on thresholds of the year argument. Lines are buffered in a
' StringBuilder and written out every 50000 rows and at the end. An optional trailer from
' BuildReportText3 is written after the rows.
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns only the text still buffered after the last write to LogWriter; in most paths that
    ''' text is empty because every batch has already been written. On an exception it returns
    ''' Nothing, since the function variable is never assigned.
    ''' </summary>
    Private Function BuildSectionDetailLines(intSection As Double, intMonth As Double, strYear As String, dblExtra As Double) As String
        Dim strBuilder As New StringBuilder
        Dim tdsRule As String
        ' Counts the rows appended since the last write to LogWriter, despite its name; it is also
        ' used as an index in the error handler.
        Dim TempPath As Double
        Dim FileSystemOBJ As New Scripting.FileSystemObject
        ' Holds the quantity of the last processed row only. That value, not a total, is passed to
        ' BuildReportText3.
        Dim rowCount As Integer = 0
        rowCount = 0
        Dim datRow As DataRow
        Dim dtNewTDS As IEnumerable(Of DataRow)
        Dim dtOrdered As IEnumerable(Of DataRow)
        Dim totTdsAmt As Double
        Try
            ' LINQ queries are deferred, so the filter on column 7 and the sort by column 0 run
            ' when the For Each below enumerates. Rows therefore come out in column-0 order within
            ' the section.
            dtOrdered = From row In _sourceTable Where row.Field(Of Double)(7) = intSection Order By row.Field(Of Integer)(0) Select row
            ' Any row in the whole table, not just this section, with 0 in column 18 sets
            ' _isTemplateLoaded. The flag is only ever set to True here and is never reset, so a
            ' True from an earlier call persists.
            dtNewTDS = From row In _sourceTable Where row.Field(Of Double)(18) = 0 Select row
            For Each row In dtNewTDS
                If row(18) = 0 Then
                    _isTemplateLoaded = True
                    Exit For
                End If
            Next
            ' Sums the TDS_Amount column over every row of the table. Val turns the text into a
            ' number, so text that is not numeric yields 0. The total is later compared with
            ' intMonth to decide whether the trailer is written.
            totTdsAmt = Val(LicenseValidator.ToSafeString(_sourceTable.Compute("Sum(TDS_Amount)", "")))
            If intSection = 3 Then
                tdsRule = ""
            End If

            ' Each section row produces exactly one output line, with the same fixed sequence of
            ' fields in every case. Fields that do not apply still contribute an empty value plus
            ' a separator, so column positions stay aligned across rows.
            For Each datRow In dtOrdered
                If datRow(7) = intSection Then
                    tdsRule = ""
                    ' RowCounter.RecordNumber is not reset in this method, so numbering
                    ' continues across calls and sections.
                    RowCounter.RecordNumber += 1
                    If RowCounter.RecordNumber = 192893 Then
                        tdsRule = ""
                    End If
                    ' The running record number becomes the first field of the line.
                    _currentChallan.RowNumber = RowCounter.RecordNumber
                    tdsRule = tdsRule & _currentChallan.RowNumber & TextHelper.Separator()

                    _currentChallan.Header = "961"
                    tdsRule = tdsRule & _currentChallan.Header & TextHelper.Separator()
                    ' _totalAmount and intMonth are taken unchanged from form state and the
                    ' argument, so every line in one call carries the same values in these two
                    ' positions.
                    _currentChallan.Code = _totalAmount
                    tdsRule = tdsRule & _currentChallan.Code & TextHelper.Separator()
                    _currentChallan.Ordinal = intMonth
                    tdsRule = tdsRule & _currentChallan.Ordinal & TextHelper.Separator()
                    If datRow.Item(7) = 8 Or datRow.Item(7) = 9 Then
                        Dim dtTDSAcc As Boolean = (datRow.Item(20) = "ASAH")
                    End If
                    If datRow.Item(20) = "ASAH" Then
                        ' For ASAH rows the quantity comes from IncrementRowCounter keyed on the
                        ' section value. All other rows take it directly from column 10.
                        _currentChallan.Quantity = IncrementRowCounter(CDbl(datRow.Item(7)))
                    Else
                        _currentChallan.Quantity = datRow.Item(10)
                    End If
                    ' Val followed by CInt gives 0 for text that is not numeric and rounds a
                    ' fractional quantity, for example "3.6" becomes 4.
                    rowCount = CInt(Val(_currentChallan.Quantity))
                    tdsRule = tdsRule & _currentChallan.Quantity & TextHelper.Separator()

                    ' Only the three listed codes add a field here. A row with any other code in
                    ' column 20 appends nothing at this position, so its later fields sit one
                    ' position earlier than in other rows.
                    If datRow.Item(20) = "ASAI" Then
                        _currentChallan.StatusText = "Mr."
                        tdsRule = tdsRule & _currentChallan.StatusText & TextHelper.Separator()
                    ElseIf datRow.Item(20) = "ASAJ" Then
                        _currentChallan.StatusText = "Mrs."
                        tdsRule = tdsRule & _currentChallan.StatusText & TextHelper.Separator()
                    ElseIf datRow.Item(20) = "ASAH" Then
                        _currentChallan.StatusText = "M/s"
                        tdsRule = tdsRule & _currentChallan.StatusText & TextHelper.Separator()
                    End If
                    _currentChallan.ShortCode = ""
                    tdsRule = tdsRule & _currentChallan.ShortCode & TextHelper.Separator()
                    If datRow.Item(20) = "ASAJ" Then
                        _currentChallan.Description = ""
                        tdsRule = tdsRule & _currentChallan.Description & TextHelper.Separator()
                    Else
                        _currentChallan.Description = Trim("" & datRow.Item(39))
                        tdsRule = tdsRule & _currentChallan.Description & TextHelper.Separator()
                    End If
                    If datRow.Item(20) = "ASAH" Then
                        _currentChallan.Name2 = ""
                        tdsRule = tdsRule & _currentChallan.Name2 & TextHelper.Separator()
                    Else
                        ' When RowExists accepts the space-adjusted column 40 value, it is used
                        ' trimmed and upper-cased. Otherwise the raw column 43 text is used
                        ' instead.
                        If RowExists(SpaceReplace(CStr(datRow.Item(40)))) Then
                            _currentChallan.Name2 = SpaceReplace(CStr(datRow.Item(40))).Trim.ToUpper
                            tdsRule = tdsRule & _currentChallan.Name2 & TextHelper.Separator()
                        Else
                            _currentChallan.Name2 = "" & datRow.Item(43)
                            tdsRule = tdsRule & _currentChallan.Name2 & TextHelper.Separator()
                        End If
                    End If
                    If datRow.Item(20) = "ASAH" Then
                        _currentChallan.Owner = SpaceReplace(CStr(datRow.Item(40))).Trim.ToUpper
                    Else
                        _currentChallan.Owner = SpaceReplace(CStr(datRow.Item(40))).Trim.ToUpper
                    End If
                    tdsRule = tdsRule & _currentChallan.Owner & TextHelper.Separator()
                    If datRow.Item(20) = "ASAH" Then
                        _currentChallan.Notes = ""
                    Else
                        ' Column 41 is padded or formatted by FormatAmountToWidth to width 10 for
                        ' every code except ASAH, which leaves Notes empty.
                        _currentChallan.Notes = AppStartup.FormatAmountToWidth("" & datRow.Item(41), 10)
                    End If
                    tdsRule = tdsRule & _currentChallan.Notes & TextHelper.Separator()
                    ' ASAH and ASAI rows always take Tag from column 23. ASAJ rows take it from
                    ' column 41 only when that column is non-empty. Any other code takes column
                    ' 23, but only when column 41 is non-blank after trimming.
                    If datRow.Item(20) = "ASAH" Or datRow.Item(20) = "ASAI" Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr(datRow.Item(23)), 10)
                    ElseIf datRow.Item(20) = "ASAJ" Then
                        If Len("" & datRow.Item(41)) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth("" & datRow.Item(41), 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf Len(Trim("" & datRow.Item(41))) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr(datRow.Item(23)), 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                    tdsRule = tdsRule & _currentChallan.Tag & TextHelper.Separator()

                    If datRow.Item(20) = "ASAJ" Then
                        _currentChallan.Reference = ""
                        tdsRule = tdsRule & _currentChallan.Reference & TextHelper.Separator()
                    Else
                        _currentChallan.Reference = StripDisallowedChars("" & datRow.Item(44))
                        tdsRule = tdsRule & _currentChallan.Reference & TextHelper.Separator()
                    End If

                    ' FormatNumber with 2 decimals, a leading zero, no parentheses and no digit
                    ' grouping gives, for example, 1234.5 as "1234.50" and 0.5 as "0.50". Val maps
                    ' empty or non-numeric text to "0.00".
                    _currentChallan.Weight = FormatNumber(Val("" & datRow.Item(18)), 2, TriState.True, TriState.False, TriState.False)
                    tdsRule = tdsRule & _currentChallan.Weight & TextHelper.Separator()
                    _currentChallan.Width2 = FormatNumber(Val("" & datRow.Item(29)), 2, TriState.True, TriState.False, TriState.False)
                    tdsRule = tdsRule & _currentChallan.Width2 & TextHelper.Separator()
                    _currentChallan.Height = FormatNumber(Val("" & datRow.Item(30)), 2, TriState.True, TriState.False, TriState.False)
                    tdsRule = tdsRule & _currentChallan.Height & TextHelper.Separator()
                    _currentChallan.Total = FormatNumber(Val("" & datRow.Item(61)), 2, TriState.True, TriState.False, TriState.False)
                    tdsRule = tdsRule & _currentChallan.Total & TextHelper.Separator()

                    If datRow.Item(20) = "ASAH" Then
                        _currentChallan.Discount = ""
                        tdsRule = tdsRule & _currentChallan.Discount & TextHelper.Separator()
                    Else
                        _currentChallan.Discount = FormatNumber(Val("" & datRow.Item(26)), 2, TriState.True, TriState.False, TriState.False)
                        tdsRule = tdsRule & _currentChallan.Discount & TextHelper.Separator()
                    End If
                    If datRow.Item(20) = "ASAH" Then
                        _currentChallan.Tax = FormatNumber(Val("" & datRow.Item(50)), 2, TriState.True, TriState.False, TriState.False)
                        tdsRule = tdsRule & _currentChallan.Tax & TextHelper.Separator()
                    Else
                        ' Here the raw text goes to FormatNumber without Val. Empty or non-numeric
                        ' text therefore raises an exception, which the Catch block reports, where
                        ' the ASAH branch would yield "0.00".
                        _currentChallan.Tax = FormatNumber("" & datRow.Item(50), 2, TriState.True, TriState.False, TriState.False)
                        tdsRule = tdsRule & _currentChallan.Tax & TextHelper.Separator()
                    End If
                    If datRow.Item(20) = "ASAH" Then
                        _currentChallan.Subtotal = ""
                        tdsRule = tdsRule & _currentChallan.Subtotal & TextHelper.Separator()
                    Else
                        _currentChallan.Subtotal = FormatNumber("" & datRow.Item(51), 2, TriState.True, TriState.False, TriState.False)
                        tdsRule = tdsRule & _currentChallan.Subtotal & TextHelper.Separator()
                    End If
                    If datRow.Item(20) = "ASAJ" Then
                        _currentChallan.Remarks = ""
                    Else
                        _currentChallan.Remarks = FormatNumber(Val("" & datRow.Item(52)), 2, TriState.True, TriState.False, TriState.False)
                    End If
                    tdsRule = tdsRule & _currentChallan.Remarks & TextHelper.Separator()
                    If datRow.Item(20) = "ASAJ" Then
                        _currentChallan.Rate = ""
                        tdsRule = tdsRule & _currentChallan.Rate & TextHelper.Separator()
                    Else
                        _currentChallan.Rate = FormatNumber(Val("" & datRow.Item(57)), 2, TriState.True, TriState.False, TriState.False)
                        tdsRule = tdsRule & _currentChallan.Rate & TextHelper.Separator()
                    End If
                    If datRow.Item(20) = "ASAJ" Then
                        _currentChallan.DueDate = ""
                        tdsRule = tdsRule & _currentChallan.DueDate & TextHelper.Separator()
                    Else
                        ' CDate on the column 53 text throws when the value is empty or not a
                        ' date, which ends the whole method through the Catch block.
                        _currentChallan.DueDate = FormatDateKey(CDate("" & datRow.Item(53)))
                        tdsRule = tdsRule & _currentChallan.DueDate & TextHelper.Separator()
                    End If
                    If datRow.Item(20) = "ASAJ" Then
                        _currentChallan.StartDate = ""
                        tdsRule = tdsRule & _currentChallan.StartDate & TextHelper.Separator()
                    Else
                        ' StartDate is filled only when the already formatted Total is positive.
                        ' For example, "0.00" gives Val 0 and an empty field, so column 54 is not
                        ' parsed at all in that case.
                        If Val(_currentChallan.Total) > 0 Then
                            _currentChallan.StartDate = FormatDateKey(CDate("" & datRow.Item(54)))
                        Else
                            _currentChallan.StartDate = ""
                        End If
                        tdsRule = tdsRule & _currentChallan.StartDate & TextHelper.Separator()
                    End If

                    _currentChallan.EndDate = ""
                    tdsRule = tdsRule & _currentChallan.EndDate & TextHelper.Separator()

                    If datRow.Item(20) = "ASAJ" Then
                        _currentChallan.Category = ""
                        tdsRule = tdsRule & _currentChallan.Category & TextHelper.Separator()
                    Else
                        ' Uses four decimals instead of two, so 0.1 becomes "0.1000".
                        _currentChallan.Category = FormatNumber(Val("" & datRow.Item(11)), 4, TriState.True, TriState.False, TriState.False)
                        tdsRule = tdsRule & _currentChallan.Category & TextHelper.Separator()
                    End If

                    _currentChallan.Channel = ""
                    tdsRule = tdsRule & _currentChallan.Channel & TextHelper.Separator()

                    ' CDbl on strYear throws for non-numeric text. For years after 2012 Region is
                    ' always empty, and for earlier years it comes from column 56 except on ASAJ
                    ' rows.
                    If CDbl(strYear) > 2012 Then
                        _currentChallan.Region = ""
                        tdsRule = tdsRule & _currentChallan.Region & TextHelper.Separator()
                    ElseIf datRow.Item(20) = "ASAJ" Then
                        _currentChallan.Region = ""
                        tdsRule = tdsRule & _currentChallan.Region & TextHelper.Separator()
                    Else
                        _currentChallan.Region = "" & datRow.Item(56)
                        tdsRule = tdsRule & _currentChallan.Region & TextHelper.Separator()
                    End If

                    _currentChallan.Prefix = ""
                    tdsRule = tdsRule & _currentChallan.Prefix & TextHelper.Separator()

                    ' Only rows labelled "Mrs." above filter column 58. There, the values M/S, NA
                    ' or N, compared case-insensitively, become empty, while every other row
                    ' copies column 58 as is.
                    If _currentChallan.StatusText = "Mrs." Then
                        If UCase("" & datRow.Item(58)) = "M/S" Or UCase("" & datRow.Item(58)) = "NA" Or UCase("" & datRow.Item(58)) = "N" Then
                            _currentChallan.Unit = ""
                        Else
                            _currentChallan.Unit = "" & datRow.Item(58)
                        End If
                    Else
                        _currentChallan.Unit = "" & datRow.Item(58)
                    End If
                    tdsRule = tdsRule & _currentChallan.Unit & TextHelper.Separator()

                    ' From 2017 on, Suffix and Comment are filled only when column 40 holds one of
                    ' the three listed codes. Comment takes column 28 only when column 27 trims to
                    ' "N".
                    If CDbl(strYear) >= 2017 Then
                        If datRow.Item(40) = "ASBH" Or datRow.Item(40) = "ASBI" Or datRow.Item(40) = "ASBJ" Then
                            If Trim("" & datRow.Item(27)) = "N" Then
                                _currentChallan.Suffix = Trim("" & datRow.Item(27))
                                _currentChallan.Comment = Trim("" & datRow.Item(28))
                                tdsRule = tdsRule & _currentChallan.Suffix & TextHelper.Separator()
                                tdsRule = tdsRule & _currentChallan.Comment & TextHelper.Separator()
                            Else
                                _currentChallan.Suffix = Trim("" & datRow.Item(27))
                                _currentChallan.Comment = ""
                                tdsRule = tdsRule & _currentChallan.Suffix & TextHelper.Separator()
                                tdsRule = tdsRule & _currentChallan.Comment & TextHelper.Separator()
                            End If
                        Else
                            _currentChallan.Suffix = ""
                            tdsRule = tdsRule & _currentChallan.Suffix & TextHelper.Separator()
                            _currentChallan.Comment = ""
                            tdsRule = tdsRule & _currentChallan.Comment & TextHelper.Separator()
                        End If
                    Else
                        _currentChallan.Suffix = ""
                        tdsRule = tdsRule & _currentChallan.Suffix & TextHelper.Separator()
                        _currentChallan.Comment = ""
                        tdsRule = tdsRule & _currentChallan.Comment & TextHelper.Separator()
                    End If

                    ' Phone and Email are always appended, as empty values when the year is 2012
                    ' or earlier or the row is ASAJ.
                    If CDbl(strYear) > 2012 Then
                        If datRow.Item(20) = "ASAJ" Then
                            _currentChallan.Phone = ""
                            _currentChallan.Email = ""
                        Else
                            _currentChallan.Phone = Trim(CStr(datRow.Item(70)))
                            _currentChallan.Email = CStr(datRow.Item(66))
                        End If
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If
                    tdsRule = tdsRule & _currentChallan.Phone & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Email & TextHelper.Separator()

                    ' Column 58, the same column used for Unit, switches the Street flag. When it
                    ' reads YES or TRUE, column 55 decides between "N" and "Y"; otherwise Street
                    ' stays empty.
                    If Trim("" & datRow.Item(58)).ToUpper = "YES" Or Trim("" & datRow.Item(58)).ToUpper = "TRUE" Then
                        If Trim("" & datRow.Item(55)).ToUpper = "NO" Or Trim("" & datRow.Item(55)).ToUpper = "N" Then
                            _currentChallan.Street = "N"
                        Else
                            _currentChallan.Street = "Y"
                        End If
                    Else
                        _currentChallan.Street = ""
                    End If
                    ' City and Zip depend only on column 55, independently of the Street check
                    ' above. Column 65 is passed to PreAddZero with width 5.
                    If Trim("" & datRow.Item(55)).ToUpper = "NO" Or Trim("" & datRow.Item(55)).ToUpper = "N" Then
                        _currentChallan.City = PreAddZero(Trim("" & datRow.Item(65)), 5)
                        Dim strDate As String = CDate("" & datRow.Item(71)).ToString("dd/MM/yyyy")
                        ' The column 71 date is formatted as dd/MM/yyyy and its separators are
                        ' stripped, giving eight digits in ddMMyyyy order.
                        _currentChallan.Zip = Replace(Replace(Replace(strDate, "/", ""), "-", ""), " ", "")
                    Else
                        _currentChallan.City = ""
                        _currentChallan.Zip = ""
                    End If
                    _currentChallan.Country = ""
                    tdsRule = tdsRule & _currentChallan.Street & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.City & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Zip & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Country & TextHelper.Separator()

                    _currentChallan.Note = ""
                    _currentChallan.Fax = ""
                    _currentChallan.Website = ""
                    _currentChallan.Mobile = ""
                    _currentChallan.Landline = ""
                    _currentChallan.Department = ""
                    _currentChallan.Title = ""
                    _currentChallan.Salutation = ""
                    _currentChallan.Nickname = ""
                    _currentChallan.Alias = ""
                    ' Gender is the only field of this block taken from the row, and only for
                    ' years of 2023 or later. The other fields are always empty placeholders.
                    If CDbl(strYear) >= 2023 Then
                        _currentChallan.Gender = Trim("" & datRow.Item(59))
                    Else
                        _currentChallan.Gender = ""
                    End If
                    _currentChallan.Nationality = ""
                    _currentChallan.Occupation = ""
                    _currentChallan.Employer = ""
                    _currentChallan.Memo = ""

                    tdsRule = tdsRule & _currentChallan.Note & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Fax & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Website & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Mobile & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Landline & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Department & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Title & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Salutation & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Nickname & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Alias & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Gender & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Nationality & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Occupation & TextHelper.Separator()
                    tdsRule = tdsRule & _currentChallan.Employer & TextHelper.Separator()
                    ' xplaceHidetxt is applied to the whole assembled line, trailing separator
                    ' included, not to single fields. The line then ends with a separator followed
                    ' by a newline.
                    tdsRule = xplaceHidetxt(tdsRule & _currentChallan.Memo & TextHelper.Separator()) & Environment.NewLine

                    strBuilder.Append(tdsRule)
                    ' The check runs before the increment, so the first write happens after 50001
                    ' rows. Each later write happens after a further 50000 rows, because the
                    ' counter restarts at 0 and is then incremented to 1.
                    If TempPath = 50000 Then
                        TempPath = 0
                        LicenseValidator.LogWriter.Write(strBuilder)
                        strBuilder.Clear()
                    End If
                    TempPath += 1
                End If
            Next

            If RowCounter.RecordNumber = 192893 Then
                tdsRule = ""
            End If
            ' The trailer is added only when a zero in column 18 was seen, the year is after 2012,
            ' and the TDS_Amount total equals intMonth. _excessAmount is set only when
            ' RowCounter.ErrorFlag is 0.
            If _isTemplateLoaded = True And CDbl(strYear) > 2012 And totTdsAmt = intMonth Then
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                ' Pending rows are written before the trailer so that the trailer follows the
                ' detail lines in the log output. TempPath is reset so that the final write below
                ' also runs.
                If TempPath < 50000 Then
                    TempPath = 0
                    LicenseValidator.LogWriter.Write(strBuilder)
                    strBuilder.Clear()
                End If
                ' BuildReportText3 receives the same section, month and year arguments plus the
                ' quantity of the last row processed.
                strBuilder.Append(BuildReportText3(intSection, intMonth, strYear, rowCount))
            End If

            ' Writes whatever is still buffered, including any trailer. When exactly 50000 rows
            ' are pending, this check is false and those rows stay in the builder, so they become
            ' the return value instead of being written.
            If TempPath < 50000 Then
                TempPath = 0
                If strBuilder.Length > 0 Then
                    LicenseValidator.LogWriter.Write(strBuilder)
                    strBuilder.Clear()
                End If
            End If
            ' Assigning the function name sets the value that the final Return statement reads
            ' back.
            BuildSectionDetailLines = strBuilder.ToString

        Catch ex As Exception
            ' The wait message is closed before the message box is shown.
            AppStartup.CloseWaitMessage()
            Dim strCompany As String = ""
            Dim strRowKey As String = ""
            Try
                ' Uses the pending-row count as an index into HistorySections. Any failure here is
                ' swallowed so that the message can still be shown, with an empty company code.
                strCompany = "" & AppStartup.HistorySections(CInt(TempPath)).CompanyCode
            Catch
            End Try
            If datRow IsNot Nothing Then
                strRowKey = "" & datRow.Item(40)
            End If
            MsgBox("Error in format" & RowCounter.RecordNumber & " of " & strCompany & " Company   ---- " & strRowKey & " ---- " & ex.Message)
        End Try

        ' Returns the value set at the end of the Try block, or Nothing when an exception skipped
        ' that assignment.
        Return BuildSectionDetailLines
    End Function

End Class
