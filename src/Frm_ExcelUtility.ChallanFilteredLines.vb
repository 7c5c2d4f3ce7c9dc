' Turns the rows of the in-memory source table that belong to one challan number into delimited
' text lines, one line per row, and writes them to LicenseValidator.LogWriter in large batches.
' The function first selects the summary worksheet and scans the table for a zero-amount row. It
' then walks the matching rows in serial and ordinal order, filling every field of the shared
' _currentChallan record from a "kind" column and appending each field with its separator. When a
' zero-amount row was found, Fye is above 2012 and the table aggregate equals the section, a
' summary block from BuildReport follows the detail lines. State is shared through form fields and
' the global RowCounter, whose RecordNumber keeps counting across calls.
Imports WebtelPostActivity
Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports WebtelDownload
Imports WebtelDownload.Download
Imports RegistrationCommn.Reg
Imports System.Text
Imports System.IO.File
Imports Express
Imports System.ComponentModel
Imports definebase
Imports ExtExpress.BITMain
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System.Math
Imports System.Array
Imports Microsoft.VisualBasic.CompilerServices
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds and streams the detail lines for the challan CustomerWiseCNo and returns whatever
    ''' text is still buffered at the end. Because the buffer is flushed and cleared whenever
    ''' batchCount is below 50000 after the loop, the result is usually an empty string. It holds
    ''' text only when batchCount ends at exactly 50000. For example, 50000 matching rows leave
    ''' batchCount at 50000, so nothing is flushed and all 50000 lines are returned instead of
    ''' written. On an exception the function returns Nothing.
    ''' </summary>
    Private Function BuildReportText(ByVal CustomerWiseCNo As Double, ByVal section As Double, ByVal Fye As String, ByVal FinYear As Double) As String
        ' The filter is built with no source and then given the challan number, so the deferred
        ' Where clause below keeps only rows that Matches accepts for this challan.
        Dim challanFilter As New ChallanRowFilter(Nothing)
        challanFilter.ChallanNo = CustomerWiseCNo
        Dim sb As New StringBuilder
        Dim fso As New Scripting.FileSystemObject

        ' The worksheet is chosen by a decoded name and stored in the shared
        ' AppStartup.SummarySheet before any row is read. The range returned by GetDataRange is
        ' not kept.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        AppStartup.SummarySheet.GetDataRange()

        ' The flag is cleared on every call and is set again only by the zero-amount scan below,
        ' so a result from an earlier challan cannot switch on the summary block.
        _isTemplateLoaded = False

        Dim lineText As String
        Dim batchCount As Double
        ' ctr ends up holding the quantity of the last line written, and it is passed to
        ' BuildReport for the summary.
        Dim ctr As Integer = 0

        ctr = 0

        Dim row As DataRow
        Dim orderedRows As IEnumerable(Of DataRow)
        Dim zeroAmountRows As IEnumerable(Of DataRow)
        Dim OE As Double

        Try
            ' This query is deferred: nothing is filtered or sorted until the For Each below
            ' enumerates it. Rows are ordered by ReadSerialNumber and then by ReadOrdinal, which
            ' sets the order of the output lines.
            orderedRows = _sourceTable.AsEnumerable().Where(New Func(Of DataRow, Boolean)(AddressOf challanFilter.Matches)).OrderBy(New Func(Of DataRow, Integer)(AddressOf DelegateCache.Instance.ReadSerialNumber)).ThenBy(New Func(Of DataRow, Integer)(AddressOf DelegateCache.Instance.ReadOrdinal)).Select(New Func(Of DataRow, DataRow)(AddressOf DelegateCache.Instance.DeliverRow))

            ' This second deferred query selects rows through IsKindOneOrTwoZeroAmount across the
            ' whole table, not only this challan. The loop below checks those rows for the two
            ' zero columns.
            zeroAmountRows = _sourceTable.AsEnumerable().Where(New Func(Of DataRow, Boolean)(AddressOf DelegateCache.Instance.IsKindOneOrTwoZeroAmount)).Select(New Func(Of DataRow, DataRow)(AddressOf DelegateCache.Instance.LeadRow))

            ' The scan stops at the first row whose two compared columns are both 0. The VB = on
            ' Object values compares them late-bound, so numeric text such as "0" also counts as
            ' equal to 0.
            For Each r As DataRow In zeroAmountRows
                If r(StringDecoder.ReadString(15639)) = 0 And r(StringDecoder.ReadString(58298)) = 0 Then
                    _isTemplateLoaded = True
                    Exit For
                End If
            Next

            ' Compute evaluates an aggregate expression over the rows picked by a filter
            ' expression, and Val turns its text form into a number. Text that Val cannot parse
            ' yields 0. OE is later compared with section to decide whether the summary is
            ' appended.
            OE = Val(LicenseValidator.ToSafeString(_sourceTable.Compute(StringDecoder.ReadString(85555), StringDecoder.ReadString(85596))))

            ' Each sorted row is checked once more against the challan number before any field is
            ' built, so rows the filter lets through with another challan number are skipped.
            For Each row In orderedRows
                If row(StringDecoder.ReadString(58298)) = CustomerWiseCNo Then
                    lineText = ""

                    ' RecordNumber is not reset here, so line numbers continue from whatever value
                    ' the counter held before this call.
                    RowCounter.RecordNumber += 1
                    _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                    ' Every field is followed by a separator, even when it is empty, so each line
                    ' keeps a fixed number of columns and ends with a separator before the
                    ' newline.
                    lineText = lineText & _currentChallan.RowNumber & TextHelper.Separator()

                    _currentChallan.Header = StringDecoder.ReadString(961)
                    lineText = lineText & _currentChallan.Header & TextHelper.Separator()

                    ' The same _totalAmount value is written into this column on every line of the
                    ' call.
                    _currentChallan.Code = CStr(_totalAmount)
                    lineText = lineText & _currentChallan.Code & TextHelper.Separator()

                    _currentChallan.Ordinal = CStr(section)
                    lineText = lineText & _currentChallan.Ordinal & TextHelper.Separator()

                    ' The "kind" column drives most of the branches below, which test it against
                    ' three decoded values. For the kind tested here, the quantity comes from
                    ' IncrementRowCounter with the row's challan number; every other kind copies
                    ' it from a column.
                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Quantity = CStr(IncrementRowCounter(CDbl(row(StringDecoder.ReadString(58298)))))
                    Else
                        _currentChallan.Quantity = CStr(row(StringDecoder.ReadString(24119)))
                    End If
                    ' Val reads only the leading numeric part of the quantity, so text that is not
                    ' a number gives ctr = 0.
                    ctr = CInt(Val(_currentChallan.Quantity))
                    If RowCounter.RecordNumber = 3617 Then
                        ctr = CInt(Val(_currentChallan.Quantity))
                    End If
                    If RowCounter.RecordNumber = 154 Then
                        ctr = CInt(Val(_currentChallan.Quantity))
                    End If
                    lineText = lineText & _currentChallan.Quantity & TextHelper.Separator()

                    ' Each of the three kinds maps to its own decoded status text, and any other
                    ' kind gets an empty status. StatusText is read again later when the unit is
                    ' chosen.
                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(29815)
                        lineText = lineText & _currentChallan.StatusText & TextHelper.Separator()
                    ElseIf row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34671)
                        lineText = lineText & _currentChallan.StatusText & TextHelper.Separator()
                    ElseIf row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34644)
                        lineText = lineText & _currentChallan.StatusText & TextHelper.Separator()
                    Else
                        _currentChallan.StatusText = ""
                        lineText = lineText & _currentChallan.StatusText & TextHelper.Separator()
                    End If

                    ' Blank fields like this one are still written so that later columns keep
                    ' their positions.
                    _currentChallan.ShortCode = ""
                    lineText = lineText & _currentChallan.ShortCode & TextHelper.Separator()

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Description = ""
                        lineText = lineText & _currentChallan.Description & TextHelper.Separator()
                    Else
                        ' Prefixing "" turns a DBNull value into an empty string before trimming,
                        ' so a missing description gives an empty field instead of an error.
                        _currentChallan.Description = Trim("" & row(StringDecoder.ReadString(57694)))
                        lineText = lineText & _currentChallan.Description & TextHelper.Separator()
                    End If

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Name2 = ""
                        lineText = lineText & _currentChallan.Name2 & TextHelper.Separator()
                    Else
                        ' The cleaned-up first name column is used when RowExists accepts its
                        ' value; otherwise the field falls back to a second column. Both paths
                        ' strip disallowed characters, trim, and uppercase the value. Only the
                        ' first path also removes a decoded substring.
                        If RowExists(CStr(row(StringDecoder.ReadString(57719)))) Then
                            _currentChallan.Name2 = StripDisallowedChars(CStr(row(StringDecoder.ReadString(57719)))).Replace(StringDecoder.ReadString(29794), "").Trim().ToUpper()
                        Else
                            _currentChallan.Name2 = StripDisallowedChars(CStr(row(StringDecoder.ReadString(58553)))).Trim().ToUpper()
                        End If
                        lineText = lineText & _currentChallan.Name2 & TextHelper.Separator()
                    End If

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ' Owner is taken from the same column with the same cleanup whatever the
                        ' row's kind.
                        _currentChallan.Owner = StripDisallowedChars(CStr(row(StringDecoder.ReadString(57719)))).Replace(StringDecoder.ReadString(29794), "").Trim().ToUpper()
                    Else
                        _currentChallan.Owner = StripDisallowedChars(CStr(row(StringDecoder.ReadString(57719)))).Replace(StringDecoder.ReadString(29794), "").Trim().ToUpper()
                    End If
                    lineText = lineText & _currentChallan.Owner & TextHelper.Separator()

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Notes = ""
                    Else
                        ' Notes are left empty for the quantity-counted kind. All other kinds
                        ' format the amount column with a width argument of 10.
                        _currentChallan.Notes = AppStartup.FormatAmountToWidth(CStr(row(StringDecoder.ReadString(57781))), 10)
                    End If
                    lineText = lineText & _currentChallan.Notes & TextHelper.Separator()

                    ' The Tag column is chosen like this. The first two kinds always format one
                    ' column. The third kind formats the other column, but only when that column
                    ' is not empty. Any other kind formats the first column only when the second
                    ' is non-blank after trimming. For example, an unlisted kind whose second
                    ' column is "  " gets an empty Tag.
                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Or row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr(row(StringDecoder.ReadString(57764))), 10)
                    ElseIf row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        If Len("" & row(StringDecoder.ReadString(57781))) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr(row(StringDecoder.ReadString(57781))), 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf Len(Trim("" & row(StringDecoder.ReadString(57781)))) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr(row(StringDecoder.ReadString(57764))), 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                    lineText = lineText & _currentChallan.Tag & TextHelper.Separator()

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Reference = ""
                        lineText = lineText & _currentChallan.Reference & TextHelper.Separator()
                    Else
                        _currentChallan.Reference = StripDisallowedChars("" & row(StringDecoder.ReadString(57820)))
                        lineText = lineText & _currentChallan.Reference & TextHelper.Separator()
                    End If

                    ' FormatNumber gives two decimals, a leading zero and no digit grouping. For
                    ' example, 1234.5 becomes "1234.50", and an empty or DBNull value becomes
                    ' "0.00" through Val("").
                    _currentChallan.Weight = FormatNumber(Val("" & row(StringDecoder.ReadString(15639))), 2, TriState.True, TriState.False, TriState.False)
                    lineText = lineText & _currentChallan.Weight & TextHelper.Separator()

                    _currentChallan.Width2 = FormatNumber(Val("" & row(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                    lineText = lineText & _currentChallan.Width2 & TextHelper.Separator()

                    _currentChallan.Height = FormatNumber(Val("" & row(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                    lineText = lineText & _currentChallan.Height & TextHelper.Separator()

                    ' Leaving out grouping matters here, because the start-date check below reads
                    ' Total back with Val, which stops at a comma. "1,234.50" would read as 1,
                    ' while "1234.50" reads as 1234.5.
                    _currentChallan.Total = FormatNumber(Val("" & row(StringDecoder.ReadString(58095))), 2, TriState.True, TriState.False, TriState.False)
                    lineText = lineText & _currentChallan.Total & TextHelper.Separator()

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Discount = ""
                        lineText = lineText & _currentChallan.Discount & TextHelper.Separator()
                    Else
                        _currentChallan.Discount = FormatNumber(Val("" & row(StringDecoder.ReadString(58588))), 2, TriState.True, TriState.False, TriState.False)
                        lineText = lineText & _currentChallan.Discount & TextHelper.Separator()
                    End If

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ' Tax is formatted the same way for every kind.
                        _currentChallan.Tax = FormatNumber(Val("" & row(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                        lineText = lineText & _currentChallan.Tax & TextHelper.Separator()
                    Else
                        _currentChallan.Tax = FormatNumber(Val("" & row(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                        lineText = lineText & _currentChallan.Tax & TextHelper.Separator()
                    End If

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Subtotal = ""
                        lineText = lineText & _currentChallan.Subtotal & TextHelper.Separator()
                    Else
                        _currentChallan.Subtotal = FormatNumber(Val("" & row(StringDecoder.ReadString(53457))), 2, TriState.True, TriState.False, TriState.False)
                        lineText = lineText & _currentChallan.Subtotal & TextHelper.Separator()
                    End If

                    _currentChallan.Remarks = ""
                    lineText = lineText & _currentChallan.Remarks & TextHelper.Separator()

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Rate = ""
                        lineText = lineText & _currentChallan.Rate & TextHelper.Separator()
                    Else
                        _currentChallan.Rate = FormatNumber(Val("" & row(StringDecoder.ReadString(57849))), 2, TriState.True, TriState.False, TriState.False)
                        lineText = lineText & _currentChallan.Rate & TextHelper.Separator()
                    End If

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.DueDate = ""
                        lineText = lineText & _currentChallan.DueDate & TextHelper.Separator()
                    Else
                        ' CDate throws when the date column is empty or cannot be parsed. The
                        ' Catch below then ends the whole run, and lines already flushed stay
                        ' written.
                        _currentChallan.DueDate = FormatDateKey(CDate("" & row(StringDecoder.ReadString(57935))))
                        lineText = lineText & _currentChallan.DueDate & TextHelper.Separator()
                    End If

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.StartDate = ""
                        lineText = lineText & _currentChallan.StartDate & TextHelper.Separator()
                    Else
                        ' The start date is written only when the formatted Total is positive. A
                        ' zero or negative total leaves it empty without reading the date column,
                        ' so that column may be empty in such rows.
                        If Val(_currentChallan.Total) > 0.0 Then
                            _currentChallan.StartDate = FormatDateKey(CDate("" & row(StringDecoder.ReadString(58144))))
                        Else
                            _currentChallan.StartDate = ""
                        End If
                        lineText = lineText & _currentChallan.StartDate & TextHelper.Separator()
                    End If

                    _currentChallan.EndDate = ""
                    lineText = lineText & _currentChallan.EndDate & TextHelper.Separator()

                    If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Category = ""
                        lineText = lineText & _currentChallan.Category & TextHelper.Separator()
                    Else
                        ' Category uses four decimals, unlike the two-decimal amount columns.
                        _currentChallan.Category = FormatNumber("" & row(StringDecoder.ReadString(58011)), 4, TriState.True, TriState.False, TriState.False)
                        lineText = lineText & _currentChallan.Category & TextHelper.Separator()
                    End If

                    _currentChallan.Channel = ""
                    lineText = lineText & _currentChallan.Channel & TextHelper.Separator()

                    ' Fye is converted with CDbl, so a non-numeric Fye throws into the Catch.
                    ' Above 2012 the Region column is always empty.
                    If CDbl(Fye) > 2012 Then
                        _currentChallan.Region = ""
                        lineText = lineText & _currentChallan.Region & TextHelper.Separator()
                    ElseIf row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Region = ""
                        lineText = lineText & _currentChallan.Region & TextHelper.Separator()
                    Else
                        _currentChallan.Region = "" & row(StringDecoder.ReadString(57978))
                        lineText = lineText & _currentChallan.Region & TextHelper.Separator()
                    End If

                    _currentChallan.Prefix = ""
                    lineText = lineText & _currentChallan.Prefix & TextHelper.Separator()

                    ' The unit column is cleared only for rows carrying this status text, and only
                    ' when a Strings function, called late-bound by a decoded name on the unit
                    ' value, returns one of three decoded values. Every other row copies the unit
                    ' as it stands.
                    If _currentChallan.StatusText = StringDecoder.ReadString(34671) Then
                        If NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34644) Or NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34641) Or NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(958) Then
                            _currentChallan.Unit = ""
                        Else
                            _currentChallan.Unit = "" & row(StringDecoder.ReadString(58329))
                        End If
                    Else
                        _currentChallan.Unit = "" & row(StringDecoder.ReadString(58329))
                    End If
                    lineText = lineText & _currentChallan.Unit & TextHelper.Separator()

                    _currentChallan.Suffix = ""
                    lineText = lineText & _currentChallan.Suffix & TextHelper.Separator()

                    _currentChallan.Comment = ""
                    lineText = lineText & _currentChallan.Comment & TextHelper.Separator()

                    ' Phone and Email are filled only when Fye is above 2012 and the row is not of
                    ' the third kind. The phone text goes through ResolveReportLabel first.
                    If CDbl(Fye) > 2012 Then
                        If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                            _currentChallan.Phone = ""
                            _currentChallan.Email = ""
                        Else
                            _currentChallan.Phone = ResolveReportLabel(Trim(CStr(row(StringDecoder.ReadString(52677)))))
                            _currentChallan.Email = CStr(row(StringDecoder.ReadString(58709)))
                        End If
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If
                    lineText = lineText & _currentChallan.Phone & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Email & TextHelper.Separator()

                    ' Street, City and Zip are written here, but Country is written only after the
                    ' landline is resolved. Column order still follows the sequence of these
                    ' assignments.
                    _currentChallan.Street = ""
                    _currentChallan.City = ""
                    _currentChallan.Zip = ""
                    _currentChallan.Country = ""
                    lineText = lineText & _currentChallan.Street & TextHelper.Separator()
                    lineText = lineText & _currentChallan.City & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Zip & TextHelper.Separator()

                    _currentChallan.Note = ""
                    _currentChallan.Fax = ""
                    _currentChallan.Website = ""
                    _currentChallan.Mobile = ""

                    ' Landline is set only when the phone column equals a decoded value. A
                    ' positive amount is formatted with two decimals; otherwise a decoded constant
                    ' is written.
                    If row(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                        If Val(row(StringDecoder.ReadString(58398))) > 0.0 Then
                            _currentChallan.Landline = FormatNumber(Val("" & row(StringDecoder.ReadString(58398))), 2, TriState.True, TriState.False, TriState.False)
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

                    lineText = lineText & _currentChallan.Country & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Note & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Fax & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Website & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Mobile & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Landline & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Department & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Title & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Salutation & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Nickname & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Alias & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Gender & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Nationality & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Occupation & TextHelper.Separator()
                    lineText = lineText & _currentChallan.Employer & TextHelper.Separator()
                    ' xplaceHidetxt is applied to the whole assembled line, separators included,
                    ' before the newline is added.
                    lineText = xplaceHidetxt(lineText & _currentChallan.Memo & TextHelper.Separator()) & Environment.NewLine

                    sb.Append(lineText)

                    ' The check runs after the current line has been appended, so the first flush
                    ' happens on the 50001st line and writes 50001 lines. Each later flush writes
                    ' 50000 lines. After a flush batchCount restarts at 1, because of the
                    ' increment that follows.
                    If batchCount = 50000 Then
                        batchCount = 0
                        LicenseValidator.LogWriter.Write(sb)
                        sb.Clear()
                    End If
                    batchCount = batchCount + 1
                End If
            Next

            ' The summary is added only when the zero-amount scan set the flag, Fye is above 2012
            ' and the computed aggregate OE equals section. _excessAmount is set to 1 only when
            ' RowCounter.ErrorFlag is 0.
            If _isTemplateLoaded And CDbl(Fye) > 2012 And OE = section Then
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                ' Pending detail lines are written before the summary is appended, so the summary
                ' follows them in the output. Resetting batchCount lets the final block below write the
                ' summary as well.
                If batchCount < 50000 Then
                    batchCount = 0
                    LicenseValidator.LogWriter.Write(sb)
                    sb.Clear()
                End If
                ' BuildReport receives ctr, the quantity of the last detail line. When batchCount
                ' was exactly 50000 the pending lines were not flushed, so the summary joins them
                ' in the buffer.
                sb.Append(BuildReport(CustomerWiseCNo, section, Fye, ctr))
            End If

            ' This final flush writes any remaining lines, plus the summary, whenever batchCount
            ' is below 50000. An empty buffer is not written.
            If batchCount < 50000 Then
                batchCount = 0
                If sb.Length > 0 Then
                    LicenseValidator.LogWriter.Write(sb)
                    sb.Clear()
                End If
            End If

            ' The returned text is whatever the flushes above left in the buffer.
            BuildReportText = sb.ToString
        Catch ex As Exception
            ' On failure the wait message is closed first, so the message box is not hidden behind
            ' it.
            AppStartup.CloseWaitMessage()
            ' The message shows the current record number and two column values from the row being
            ' processed. If the failure happens before the first row, row is still Nothing and
            ' both values are shown as empty.
            MsgBox(StringDecoder.ReadString(85633) & CStr(RowCounter.RecordNumber) & StringDecoder.ReadString(76794) & If(row Is Nothing, "", row(StringDecoder.ReadString(57820))) & StringDecoder.ReadString(76829) & If(row Is Nothing, "", row(StringDecoder.ReadString(57719))) & StringDecoder.ReadString(76854) & ex.Message, MsgBoxStyle.OkOnly)
            ' The error text is also logged with the download URL, so a failed run is recorded
            ' even after the message box is dismissed.
            AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(85437) & AppStartup.DownloadUrl, StringDecoder.ReadString(85706))
        End Try

    End Function

End Class
