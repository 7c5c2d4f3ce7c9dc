' Turns the rows of _sourceTable that match one deductee code into delimited text lines, one per
' row, and passes them in batches to LicenseValidator.LogWriter. For each matching row,
' BuildReport2 fills the shared _currentChallan object field by field. It appends each value plus
' TextHelper.FieldSeparator() in a fixed column order, so the append order is the output layout.
' Most fields depend on the row's Utype (P, R or O) and on whether yearText is above 2009 or 2012.
' Line numbers come from the shared RowCounter.RecordNumber. When a template flag, the year and a
' row count line up, BuildRecordText's text follows the detail lines.
Imports System.Text
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns only text still held in the builder when the method ends, so lines already passed to
    ''' LogWriter.Write are not in the result. On an exception the result is never assigned and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function BuildReport2(ByVal deducteeCode As Double, ByVal recordCount As Double, ByVal yearText As String, ByVal extraValue As Double, ByVal defaultDate As String) As String
        Dim sWrite As String
        Dim targetCode As Double = deducteeCode
        Dim sb As New StringBuilder
        Dim fileSystem As Scripting.FileSystemObject = New Scripting.FileSystemObject

        ' Replaces the shared AppStartup.SummarySheet with the "TDS" worksheet as a side effect.
        ' This runs before the Try, so any exception here goes to the caller instead of the
        ' message box below.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("TDS")
        Dim dataRange As Range = AppStartup.SummarySheet.GetDataRange()
        ' Reset on each call so the scan below decides the flag afresh from the current table.
        _isTemplateLoaded = False
        Dim challanDate As String
        Dim writeCount As Double
        ' Ends up holding the Quantity of the last row written, which is passed on to
        ' BuildRecordText.
        Dim refNumber As Integer = 0
        refNumber = 0
        Dim row As DataRow
        Dim deducteeRows As IEnumerable(Of DataRow)
        Dim flagRows As IEnumerable(Of DataRow)
        Dim unitCount As Double
        Try
            ' The query is deferred and is evaluated by the For Each below. UnitId is converted
            ' with CInt for sorting, so a non-numeric UnitId throws there and is caught.
            deducteeRows = From r In _sourceTable Where r("DeducteeCode") = targetCode Order By CInt(r("UnitId")) Select r
            ' Rows with UnitId of 0, 1 or a negative value form the set scanned for a zero Salary.
            flagRows = From r In _sourceTable Where CInt(r("UnitId")) <= 1 Select r

            ' The flag turns on if any of those rows has Salary 0. The loop stops at the first one
            ' found.
            For Each flagRow As DataRow In flagRows
                If flagRow("Salary") = 0 Then
                    _isTemplateLoaded = True
                    Exit For
                End If
            Next
            ' Counts non-null UnitId values across the whole table, not just this deductee. It is
            ' compared with recordCount at the end to decide whether BuildRecordText runs.
            unitCount = Val(LicenseValidator.ToSafeString(_sourceTable.Compute("count(UnitId)", "")))
            For Each row In deducteeRows
                If row("DeducteeCode") = targetCode Then
                    sWrite = ""
                    ' RowCounter.RecordNumber is shared state that is never reset here. Line
                    ' numbers therefore continue from any earlier call.
                    RowCounter.RecordNumber += 1
                    If (RowCounter.RecordNumber = 23) Then
                        _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                    End If
                    _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                    sWrite = sWrite & _currentChallan.RowNumber & TextHelper.FieldSeparator()

                    _currentChallan.Header = "N"
                    sWrite = sWrite & _currentChallan.Header & TextHelper.FieldSeparator()

                    ' Every line from this call gets the same _totalAmount and the same
                    ' recordCount in these two columns.
                    _currentChallan.Code = CStr(_totalAmount)
                    sWrite = sWrite & _currentChallan.Code & TextHelper.FieldSeparator()

                    _currentChallan.Ordinal = CStr(recordCount)
                    sWrite = sWrite & _currentChallan.Ordinal & TextHelper.FieldSeparator()
                    ' This comparison uses ToUpper, so a lowercase "o" takes the same branch as
                    ' "O".
                    If row("Utype").ToString.ToUpper = "O" Then
                        ' O rows get a number from IncrementRowCounter keyed by deductee code.
                        ' Other rows reuse DeducteeRefNum. The CInt below throws if either value
                        ' is not numeric.
                        _currentChallan.Quantity = IncrementRowCounter(CDbl(row("DeducteeCode")))
                    Else
                        _currentChallan.Quantity = row("DeducteeRefNum")
                    End If
                    refNumber = CInt(_currentChallan.Quantity)
                    sWrite = sWrite & _currentChallan.Quantity & TextHelper.FieldSeparator()
                    ' Only P, R and O produce a status field. A row with any other Utype appends
                    ' nothing here, so its later fields sit one column earlier.
                    If row("Utype").ToString.ToUpper = "P" Then
                        _currentChallan.StatusText = "NRES"
                        sWrite = sWrite & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    ElseIf row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.StatusText = "RES"
                        sWrite = sWrite & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    ElseIf row("Utype").ToString.ToUpper = "O" Then
                        _currentChallan.StatusText = "NRES"
                        sWrite = sWrite & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    End If

                    If (CDbl(yearText) > 2009) Then
                        ' For yearText above 2009, PANNo is written only when PAN holds one of the
                        ' three placeholder values, compared after trimming and uppercasing. Any
                        ' real PAN leaves the column blank.
                        If Trim(UCase(row("PAN"))) = "NOTCOLLECTED" Or Trim(UCase(row("PAN"))) = "NOTAPPLICABLE" Or Trim(UCase(row("PAN"))) = StringDecoder.ReadString(34487) Then
                            _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(CStr(row("PANNo")), 9)
                        Else
                            _currentChallan.ShortCode = ""
                        End If
                    ElseIf row("Utype").ToString.ToUpper = "O" Or row("Utype").ToString.ToUpper = "P" Then
                        If Trim(UCase(row("PAN"))) = "NOTCOLLECTED" Or Trim(UCase(row("PAN"))) = "NOTAPPLICABLE" Or Trim(UCase(row("PAN"))) = StringDecoder.ReadString(34487) Then
                            _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(CStr(row("PANNo")), 9)
                        ElseIf Len(Trim(CStr(row("PANNo")))) > 0 Then
                            If Val(Trim(CStr("" & row("PANNo")))) > 0 Then
                                _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(CStr("" & row("PANNo")), 9)
                            Else
                                _currentChallan.ShortCode = ""
                            End If
                        Else
                            _currentChallan.ShortCode = ""
                        End If
                    Else
                        _currentChallan.ShortCode = ""
                    End If
                    sWrite = sWrite & _currentChallan.ShortCode & TextHelper.FieldSeparator()
                    ' R rows leave the name column blank. All others write the trimmed
                    ' DeducteeName.
                    If row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.Description = ""
                        sWrite = sWrite & _currentChallan.Description & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Description = Trim(CStr("" & row("DeducteeName")))
                        sWrite = sWrite & _currentChallan.Description & TextHelper.FieldSeparator()
                    End If
                    If row("Utype").ToString.ToUpper = "O" Then
                        _currentChallan.Name2 = ""
                        sWrite = sWrite & _currentChallan.Name2 & TextHelper.FieldSeparator()
                    Else
                        ' Uses the PAN when RowExists accepts it, otherwise the TAN. In both cases
                        ' a property named by the decoded string is read from the trimmed value by
                        ' late binding.
                        If RowExists(CStr("" & row("PAN"))) Then
                            _currentChallan.Name2 = "" & CallByName(row("PAN").Trim(), StringDecoder.ReadString(83881), CallType.Get)
                        Else
                            _currentChallan.Name2 = "" & CallByName(row("TAN").Trim(), StringDecoder.ReadString(83881), CallType.Get)
                        End If
                        sWrite = sWrite & _currentChallan.Name2 & TextHelper.FieldSeparator()
                    End If
                    ' Both branches read Owner from PAN the same way, so Utype does not change
                    ' this column.
                    If row("Utype").ToString.ToUpper = "O" Then
                        _currentChallan.Owner = "" & CallByName(row("PAN").Trim(), StringDecoder.ReadString(83881), CallType.Get)
                    Else
                        _currentChallan.Owner = "" & CallByName(row("PAN").Trim(), StringDecoder.ReadString(83881), CallType.Get)
                    End If
                    sWrite = sWrite & _currentChallan.Owner & TextHelper.FieldSeparator()

                    If row("Utype").ToString.ToUpper = "O" Then
                        _currentChallan.Notes = ""
                    Else
                        _currentChallan.Notes = ""
                    End If
                    sWrite = sWrite & _currentChallan.Notes & TextHelper.FieldSeparator()

                    ' Above 2009, O and P rows take PANNo, while R rows and any other Utype take
                    ' CompanyTelNo when it is non-empty, all at width 10. For 2009 or earlier only
                    ' R rows can fill it.
                    If (CDbl(yearText) > 2009) Then
                        If row("Utype").ToString.ToUpper = "O" Or row("Utype").ToString.ToUpper = "P" Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr("" & row("PANNo")), 10)
                        ElseIf row("Utype").ToString.ToUpper = "R" Then
                            If Len("" & row("CompanyTelNo")) > 0 Then
                                _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr("" & row("CompanyTelNo")), 10)
                            Else
                                _currentChallan.Tag = ""
                            End If
                        ElseIf Len(Trim(CStr("" & row("CompanyTelNo")))) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr("" & row("CompanyTelNo")), 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf row("Utype").ToString.ToUpper = "R" Then
                        If Len("" & row("CompanyTelNo")) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr("" & row("CompanyTelNo")), 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    Else
                        _currentChallan.Tag = ""
                    End If
                    sWrite = sWrite & _currentChallan.Tag & TextHelper.FieldSeparator()

                    If row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.Reference = ""
                        sWrite = sWrite & _currentChallan.Reference & TextHelper.FieldSeparator()
                    Else
                        ' Non-R rows write CPAddress1 after it passes through
                        ' StripDisallowedChars.
                        _currentChallan.Reference = StripDisallowedChars(CStr("" & row("CPAddress1")))
                        sWrite = sWrite & _currentChallan.Reference & TextHelper.FieldSeparator()
                    End If
                    ' Val turns empty or non-numeric text into 0. The amount is then shown with
                    ' two decimals, a leading zero and no grouping, so "1234.5" becomes "1234.50"
                    ' and "" becomes "0.00".
                    _currentChallan.Weight = FormatNumber(Val("" & row("Salary")), 2, TriState.True, TriState.False, TriState.False)
                    sWrite = sWrite & _currentChallan.Weight & TextHelper.FieldSeparator()

                    _currentChallan.Width2 = FormatNumber(Val("" & row("OtherIncome")), 2, TriState.True, TriState.False, TriState.False)
                    sWrite = sWrite & _currentChallan.Width2 & TextHelper.FieldSeparator()

                    _currentChallan.Height = FormatNumber(Val("" & row("Bonus")), 2, TriState.True, TriState.False, TriState.False)
                    sWrite = sWrite & _currentChallan.Height & TextHelper.FieldSeparator()

                    _currentChallan.Total = FormatNumber(Val("" & row("EmployerPF")), 2, TriState.True, TriState.False, TriState.False)
                    sWrite = sWrite & _currentChallan.Total & TextHelper.FieldSeparator()

                    ' O rows leave the Discount and Subtotal columns blank. Every Utype gets the
                    ' IT amount in the Tax column between them.
                    If row("Utype").ToString.ToUpper = "O" Then
                        _currentChallan.Discount = ""
                        sWrite = sWrite & _currentChallan.Discount & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Discount = FormatNumber(Val("" & row("DeducteeEligible80C")), 2, TriState.True, TriState.False, TriState.False)
                        sWrite = sWrite & _currentChallan.Discount & TextHelper.FieldSeparator()
                    End If
                    If row("Utype") = "O" Then
                        _currentChallan.Tax = FormatNumber(Val("" & row("IT")), 2, TriState.True, TriState.False, TriState.False)
                        sWrite = sWrite & _currentChallan.Tax & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Tax = FormatNumber(Val("" & row("IT")), 2, TriState.True, TriState.False, TriState.False)
                        sWrite = sWrite & _currentChallan.Tax & TextHelper.FieldSeparator()
                    End If

                    If row("Utype").ToString.ToUpper = "O" Then
                        _currentChallan.Subtotal = ""
                        sWrite = sWrite & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Subtotal = FormatNumber(Val("" & row("tds")), 2, TriState.True, TriState.False, TriState.False)
                        sWrite = sWrite & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Remarks = ""
                    sWrite = sWrite & _currentChallan.Remarks & TextHelper.FieldSeparator()

                    If row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.Rate = ""
                        sWrite = sWrite & _currentChallan.Rate & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Rate = FormatNumber(Val("" & row("RebateOrMarginalRelief")), 2, TriState.True, TriState.False, TriState.False)
                        sWrite = sWrite & _currentChallan.Rate & TextHelper.FieldSeparator()
                    End If

                    If row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.DueDate = ""
                        sWrite = sWrite & _currentChallan.DueDate & TextHelper.FieldSeparator()
                    Else
                        ' CDate throws on an empty or unparseable DateofEntryandPayable, so a
                        ' non-R row without that date stops the whole call in the Catch.
                        _currentChallan.DueDate = FormatDateKey(CDate("" & row("DateofEntryandPayable")))
                        sWrite = sWrite & _currentChallan.DueDate & TextHelper.FieldSeparator()
                    End If
                    If row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.StartDate = ""
                        sWrite = sWrite & _currentChallan.StartDate & TextHelper.FieldSeparator()
                    Else
                        ' Val reads the formatted EmployerPF back, for example "1500.00" gives
                        ' 1500. Because Val stops at a comma, this relies on Total having no digit
                        ' grouping. The PF date is written only when that amount is positive and
                        ' the date is non-empty.
                        If Val(_currentChallan.Total) > 0 Then
                            If "" & row("DateofEmployerPF") <> "" Then
                                _currentChallan.StartDate = FormatDateKey(CDate("" & row("DateofEmployerPF")))
                            Else
                                _currentChallan.StartDate = ""
                            End If
                        Else
                            _currentChallan.StartDate = ""
                        End If
                        sWrite = sWrite & _currentChallan.StartDate & TextHelper.FieldSeparator()
                    End If

                    If row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.EndDate = ""
                        sWrite = sWrite & _currentChallan.EndDate & TextHelper.FieldSeparator()
                    Else
                        ' A missing receipt date falls back to defaultDate. challanDate changes
                        ' only when a row has its own date, so it keeps the last one seen. It
                        ' stays unassigned if no row has one.
                        If LicenseValidator.ToSafeString(row("DateofChallanReceipt")) <> "" Then
                            _currentChallan.EndDate = FormatDateKey(CDate("" & row("DateofChallanReceipt")))
                            challanDate = CStr("" & row("DateofChallanReceipt"))
                        Else
                            _currentChallan.EndDate = FormatDateKey(CDate(defaultDate))
                        End If
                        sWrite = sWrite & _currentChallan.EndDate & TextHelper.FieldSeparator()
                    End If

                    If row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.Category = ""
                        sWrite = sWrite & _currentChallan.Category & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Category = ""
                        sWrite = sWrite & _currentChallan.Category & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Channel = ""
                    sWrite = sWrite & _currentChallan.Channel & TextHelper.FieldSeparator()

                    If row("Utype").ToString.ToUpper = "R" Then
                        _currentChallan.Region = ""
                        sWrite = sWrite & _currentChallan.Region & TextHelper.FieldSeparator()
                    Else
                        ' Above 2012 this column is blank. For 2012 or earlier it carries
                        ' FlagDeleteRevis, which later years use below to pick the Phone value.
                        If CDbl(yearText) > 2012 Then
                            _currentChallan.Region = ""
                        Else
                            _currentChallan.Region = CStr("" & row("FlagDeleteRevis"))
                        End If
                        sWrite = sWrite & _currentChallan.Region & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Prefix = ""
                    sWrite = sWrite & _currentChallan.Prefix & TextHelper.FieldSeparator()
                    ' Above 2009 the bank name is written as stored. For 2009 or earlier a
                    ' trimmed, uppercased "NOTAPPLICABLE" becomes blank.
                    If (CDbl(yearText) > 2009) Then
                        _currentChallan.Unit = CStr("" & row("DeducteeBankName"))
                    ElseIf Trim(UCase("" & row("DeducteeBankName"))) = "NOTAPPLICABLE" Then
                        _currentChallan.Unit = ""
                    Else
                        _currentChallan.Unit = CStr("" & row("DeducteeBankName"))
                    End If
                    sWrite = sWrite & _currentChallan.Unit & TextHelper.FieldSeparator()
                    _currentChallan.Suffix = ""
                    sWrite = sWrite & _currentChallan.Suffix & TextHelper.FieldSeparator()
                    _currentChallan.Comment = ""
                    sWrite = sWrite & _currentChallan.Comment & TextHelper.FieldSeparator()

                    ' Only non-R rows with yearText above 2012 fill these two columns. Phone is
                    ' one of two decoded strings chosen by whether FlagDeleteRevis is exactly
                    ' "IFSCCODE", and Email is the Ctg value.
                    If CDbl(yearText) > 2012 Then
                        If row("Utype").ToString.ToUpper = "R" Then
                            _currentChallan.Phone = ""
                            _currentChallan.Email = ""
                        Else
                            If Trim(CStr("" & row("FlagDeleteRevis"))) = "IFSCCODE" Then
                                _currentChallan.Phone = Trim(StringDecoder.ReadString(59297))
                            Else
                                _currentChallan.Phone = Trim(StringDecoder.ReadString(59304))
                            End If
                            _currentChallan.Email = CStr("" & row("Ctg"))
                        End If
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If

                    sWrite = sWrite & _currentChallan.Phone & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Email & TextHelper.FieldSeparator()

                    ' These columns are always blank. Their output order is set by the appends
                    ' that follow, not by the order of these assignments.
                    _currentChallan.Street = ""
                    _currentChallan.City = ""
                    _currentChallan.Zip = ""
                    _currentChallan.Country = ""

                    sWrite = sWrite & _currentChallan.Street & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.City & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Zip & TextHelper.FieldSeparator()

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
                    _currentChallan.Gender = ""
                    _currentChallan.Nationality = ""
                    _currentChallan.Occupation = ""
                    _currentChallan.Employer = ""
                    _currentChallan.Memo = ""

                    sWrite = sWrite & _currentChallan.Country & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Note & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Fax & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Website & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Mobile & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Landline & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Department & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Title & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Salutation & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Nickname & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Alias & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Gender & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Nationality & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Occupation & TextHelper.FieldSeparator()
                    sWrite = sWrite & _currentChallan.Employer & TextHelper.FieldSeparator()
                    ' The whole line, including its final separator, passes through xplaceHidetxt
                    ' before the newline is added.
                    sWrite = xplaceHidetxt(sWrite & _currentChallan.Memo & TextHelper.FieldSeparator()) & Environment.NewLine

                    sb.Append(sWrite)
                    ' The count is checked before it is incremented. The first flush therefore
                    ' happens when the 50,001st line is added, and later flushes come every 50,000
                    ' lines.
                    If writeCount = 50000 Then
                        writeCount = 0
                        LicenseValidator.LogWriter.Write(sb)
                        sb.Clear()
                    End If
                    writeCount = writeCount + 1

                End If
            Next row

            ' And does not short-circuit, so CDbl(yearText) is evaluated even when the flag is
            ' off. All three conditions must hold: a zero Salary was found, the year is above
            ' 2012, and the table-wide UnitId count equals recordCount.
            If _isTemplateLoaded = True And CDbl(yearText) > 2012 And unitCount = recordCount Then
                ' _excessAmount is set to 1 only when RowCounter reports no error. Otherwise it
                ' keeps its earlier value.
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                ' Pending detail lines are flushed first, so BuildRecordText's text comes after
                ' them in LogWriter's output.
                If (writeCount < 50000) Then
                    writeCount = 0
                    LicenseValidator.LogWriter.Write(sb)
                    sb.Clear()
                End If
                ' Receives the last receipt date and the last Quantity from the loop, together
                ' with the caller's code, count and year.
                sb.Append(BuildRecordText(targetCode, recordCount, challanDate, yearText, refNumber))
            End If
            ' Sends any remaining text, including BuildRecordText output, to LogWriter. The check
            ' on sb.Length skips an empty write.
            If (writeCount < 50000) Then
                writeCount = 0
                If sb.Length > 0 Then
                    LicenseValidator.LogWriter.Write(sb)
                    sb.Clear()
                End If
            End If

            BuildReport2 = sb.ToString()
        Catch ex As Exception
            ' The wait message is closed before the box appears, so it does not stay open behind
            ' the error.
            AppStartup.CloseWaitMessage()
            ' The challan shown is the one this call builds lines for, as the caller passed it.
            MsgBox("Error on mProcessAllowed " & RowCounter.RecordNumber & "Challan No " & targetCode & "Challan Date " & defaultDate & " Pls reprocess this month after closing revision form. Error : " & ex.Message)
        End Try
    End Function
End Class
