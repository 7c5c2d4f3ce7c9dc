' Turns rows of the form's source table into separator-delimited text lines and writes them in
' batches to LicenseValidator.LogWriter. Rows are chosen by an ExportChallanRowFilter keyed on the
' account number, ordered by DelegateCache.Instance.ReadSerialCode, and checked again against the
' key column. Each row's values pass through the shared ReportLine properties in a fixed column
' order, with the row-type column and the numeric acess thresholds deciding which fields are
' filled and which are left blank. Shared state read or changed includes RowCounter.RecordNumber,
' _isTemplateLoaded, _excessAmount, _totalAmount and AppStartup.SummarySheet. After the rows, a
' BuildReportText2 block may be added, and any error ends the export with a message box.
Imports System.Text
Imports Microsoft.VisualBasic.CompilerServices
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Returns only the text still held in the buffer after the last flush, which is usually empty.
    ''' acntno feeds both the row filter and the per-row key check. refno is written into every line
    ''' and compared with a computed table value. acess is converted with CDbl wherever it is
    ''' tested, so non-numeric text raises an exception that lands in the Catch block. If that
    ''' happens, Nothing is returned because strResult is never assigned.
    ''' </summary>
    Private Function ExportRowsToText(ByVal acntno As Double, ByVal refno As Double, ByVal acess As String, ByVal barno As Double) As String
        ' Matches on this filter is the first-stage predicate for the row query below, so
        ' ChallanNo must be set before that query is enumerated.
        Dim challanFilter As New ExportChallanRowFilter()
        challanFilter.ChallanNo = acntno
        Dim strResult As String

        Dim fso As New Scripting.FileSystemObject

        ' Holds the lines written since the last flush to LicenseValidator.LogWriter. Its leftover
        ' content becomes the return value.
        Dim txtFile1 As StringBuilder = New StringBuilder

        '=== Range
        Dim rng As DevExpress.Spreadsheet.Range
        ' Replaces the shared AppStartup.SummarySheet with a sheet looked up by name in the source
        ' workbook, a side effect that other code reading SummarySheet will see.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        rng = AppStartup.SummarySheet.GetDataRange()

        ' Reset on every call so the flag reflects only this call's scan of zeroAmountRows. That
        ' flag later gates the BuildReportText2 block.
        _isTemplateLoaded = False

        Dim str As String
        Dim stri As String
        ' Counts lines appended since the last flush and drives the 50000-line batching. It is
        ' held as a Double but only ever holds whole numbers.
        Dim lineCount As Double
        ' Ends up holding the quantity of the last emitted line, or 0 if no row is emitted, and is
        ' passed to BuildReportText2.
        Dim trcount As Integer = 0
        trcount = 0
        Dim matchRow As DataRow
        Dim matchingRows As IEnumerable(Of DataRow)
        Dim zeroAmountRows As IEnumerable(Of DataRow)
        Dim crntdte As Double

        Try
            ' Both LINQ queries are deferred, so they run against _sourceTable only when
            ' enumerated in the loops below. The OrderBy key fixes the line order, and with it the
            ' RecordNumber each row receives.
            matchingRows = _sourceTable.AsEnumerable().Where(New Func(Of DataRow, Boolean)(AddressOf challanFilter.Matches)).OrderBy(New Func(Of DataRow, Integer)(AddressOf DelegateCache.Instance.ReadSerialCode)).Select(New Func(Of DataRow, DataRow)(AddressOf DelegateCache.Instance.BearRow))
            zeroAmountRows = _sourceTable.AsEnumerable().Where(New Func(Of DataRow, Boolean)(AddressOf DelegateCache.Instance.IsOtherKindZeroAmount)).Select(New Func(Of DataRow, DataRow)(AddressOf DelegateCache.Instance.TraceRow))

            ' Stops at the first row whose amount column equals 0 and sets _isTemplateLoaded. If
            ' no such row exists, the flag stays False and the trailing BuildReportText2 block is
            ' skipped.
            For Each zeroRow As DataRow In zeroAmountRows
                If zeroRow(StringDecoder.ReadString(15639)) = 0 Then
                    _isTemplateLoaded = True
                    Exit For
                End If
            Next

            ' DataTable.Compute evaluates an expression over the rows that pass its filter. The
            ' result is turned into text and parsed with Val, which yields 0 when the text has no
            ' leading number. crntdte is then 0 and the later comparison only passes for refno 0.
            crntdte = Val(LicenseValidator.ToSafeString(_sourceTable.Compute(StringDecoder.ReadString(85555), StringDecoder.ReadString(85596))))

            For Each matchRow In matchingRows
                ' Rows that fail this equality check produce no line and do not advance
                ' RecordNumber, trcount or lineCount.
                If matchRow(StringDecoder.ReadString(58298)) = acntno Then
                    str = ""
                    ' RecordNumber is shared and is not reset here, so numbering continues from
                    ' whatever value earlier calls left. The same number also appears in the error
                    ' message.
                    RowCounter.RecordNumber += 1

                    ' Each field is followed by TextHelper.FieldSeparator(), and every branch
                    ' below appends exactly one value per field. Every line therefore carries 53
                    ' fields (38 here and 15 in the final group) before newline, and a field is
                    ' identified by position. Inserting or dropping a field shifts all later
                    ' columns.
                    ReportLine.RowNumber = CStr(RowCounter.RecordNumber)
                    str = str & ReportLine.RowNumber & TextHelper.FieldSeparator()

                    ReportLine.Header = StringDecoder.ReadString(961)
                    str = str & ReportLine.Header & TextHelper.FieldSeparator()
                    ' The same _totalAmount value is written into every line of this call.
                    ReportLine.Code = CStr(_totalAmount)
                    str = str & ReportLine.Code & TextHelper.FieldSeparator()
                    ReportLine.Ordinal = CStr(refno)
                    str = str & ReportLine.Ordinal & TextHelper.FieldSeparator()

                    ' For one row type, the quantity comes from IncrementRowCounter on the key
                    ' column, and for the others it comes from a column. CInt(Val(...)) rounds to
                    ' even: "12.6" gives 13 and "12.5" gives 12.
                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ReportLine.Quantity = CStr(IncrementRowCounter(CDbl(matchRow(StringDecoder.ReadString(58298)))))
                    Else
                        ReportLine.Quantity = CStr(matchRow(StringDecoder.ReadString(24119)))
                    End If
                    trcount = CInt(Val(ReportLine.Quantity))
                    str = str & ReportLine.Quantity & TextHelper.FieldSeparator()

                    ' Three known row-type values map to fixed status strings and any other type
                    ' gets an empty status. The Unit logic further down tests StatusText again.
                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                        ReportLine.StatusText = StringDecoder.ReadString(29815)
                        str = str & ReportLine.StatusText & TextHelper.FieldSeparator()
                    ElseIf matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        ReportLine.StatusText = StringDecoder.ReadString(34671)
                        str = str & ReportLine.StatusText & TextHelper.FieldSeparator()
                    ElseIf matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ReportLine.StatusText = StringDecoder.ReadString(34644)
                        str = str & ReportLine.StatusText & TextHelper.FieldSeparator()
                    Else
                        ReportLine.StatusText = ""
                        str = str & ReportLine.StatusText & TextHelper.FieldSeparator()
                    End If

                    ReportLine.ShortCode = ""
                    str = str & ReportLine.ShortCode & TextHelper.FieldSeparator()

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        ReportLine.Description = ""
                        str = str & ReportLine.Description & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Description = Trim("" & matchRow(StringDecoder.ReadString(57694)))
                        str = str & ReportLine.Description & TextHelper.FieldSeparator()
                    End If

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ReportLine.Name2 = ""
                        str = str & ReportLine.Name2 & TextHelper.FieldSeparator()
                    Else
                        ' Name2 and Owner read two nested properties through late-bound CallByName
                        ' calls on the column value. If a property is missing or the value is
                        ' null, the resulting exception ends the export through the Catch block.
                        ' Name2 uses the primary column when RowExists accepts its text, otherwise
                        ' a fallback column.
                        If RowExists(CStr(matchRow(StringDecoder.ReadString(57719)))) Then
                            ReportLine.Name2 = CStr(CallByName(CallByName(matchRow(StringDecoder.ReadString(57719)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get))
                        Else
                            ReportLine.Name2 = CStr(CallByName(CallByName(matchRow(StringDecoder.ReadString(58553)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get))
                        End If
                        str = str & ReportLine.Name2 & TextHelper.FieldSeparator()
                    End If

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ReportLine.Owner = CStr(CallByName(CallByName(matchRow(StringDecoder.ReadString(57719)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get))
                    Else
                        ReportLine.Owner = CStr(CallByName(CallByName(matchRow(StringDecoder.ReadString(57719)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get))
                    End If
                    str = str & ReportLine.Owner & TextHelper.FieldSeparator()

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ReportLine.Notes = ""
                    Else
                        ' Notes is blank for one row type. For the others, the column text is
                        ' formatted by AppStartup.FormatAmountToWidth with width 10.
                        ReportLine.Notes = AppStartup.FormatAmountToWidth(CStr(matchRow(StringDecoder.ReadString(57781))), 10)
                    End If
                    str = str & ReportLine.Notes & TextHelper.FieldSeparator()

                    ' Tag picks its source by row type. Two types always format one column. Type
                    ' 28199 formats the Notes column only when it is non-empty, and this check
                    ' uses Len without Trim, so text of spaces counts. Any other type formats the
                    ' first column only when the Notes column is non-blank after trimming.
                    If (matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190)) Or (matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093)) Then
                        ReportLine.Tag = AppStartup.FormatAmountToWidth(CStr(matchRow(StringDecoder.ReadString(57764))), 10)
                    ElseIf matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        If Len(matchRow(StringDecoder.ReadString(57781))) > 0 Then
                            ReportLine.Tag = AppStartup.FormatAmountToWidth(CStr(matchRow(StringDecoder.ReadString(57781))), 10)
                        Else
                            ReportLine.Tag = ""
                        End If
                    ElseIf Len(Trim(CStr(matchRow(StringDecoder.ReadString(57781))))) > 0 Then
                        ReportLine.Tag = AppStartup.FormatAmountToWidth(CStr(matchRow(StringDecoder.ReadString(57764))), 10)
                    Else
                        ReportLine.Tag = ""
                    End If
                    str = str & ReportLine.Tag & TextHelper.FieldSeparator()

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        ReportLine.Reference = ""
                        str = str & ReportLine.Reference & TextHelper.FieldSeparator()
                    Else
                        ' Reference text passes through StripDisallowedChars before it is written.
                        ReportLine.Reference = StripDisallowedChars("" & matchRow(StringDecoder.ReadString(57820)))
                        str = str & ReportLine.Reference & TextHelper.FieldSeparator()
                    End If

                    ' Val turns empty or non-numeric text into 0, so these fields never throw. The
                    ' FormatNumber flags give 2 decimals, a leading zero, a minus sign rather than
                    ' parentheses, and no digit grouping. For example, "1234.5" gives "1234.50",
                    ' "abc" gives "0.00" and "-0.5" gives "-0.50".
                    ReportLine.Weight = FormatNumber(Val("" & matchRow(StringDecoder.ReadString(15639))), 2, TriState.True, TriState.False, TriState.False)
                    str = str & ReportLine.Weight & TextHelper.FieldSeparator()
                    ReportLine.Width2 = FormatNumber(Val("" & matchRow(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                    str = str & ReportLine.Width2 & TextHelper.FieldSeparator()
                    ReportLine.Height = FormatNumber(Val("" & matchRow(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                    str = str & ReportLine.Height & TextHelper.FieldSeparator()
                    ReportLine.Total = FormatNumber(Val("" & matchRow(StringDecoder.ReadString(58095))), 2, TriState.True, TriState.False, TriState.False)
                    str = str & ReportLine.Total & TextHelper.FieldSeparator()

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ReportLine.Discount = ""
                        str = str & ReportLine.Discount & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Discount = FormatNumber(Val("" & matchRow(StringDecoder.ReadString(58588))), 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Discount & TextHelper.FieldSeparator()
                    End If

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ReportLine.Tax = FormatNumber(Val("" & matchRow(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Tax & TextHelper.FieldSeparator()
                    Else
                        ' Unlike the Val-based fields, the raw text is converted by FormatNumber
                        ' itself with culture-aware parsing. Empty or non-numeric text throws and
                        ' ends the export through the Catch block. The same applies to Subtotal,
                        ' Rate and Category below.
                        ReportLine.Tax = FormatNumber("" & matchRow(StringDecoder.ReadString(23811)), 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Tax & TextHelper.FieldSeparator()
                    End If

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        ReportLine.Subtotal = ""
                        str = str & ReportLine.Subtotal & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Subtotal = FormatNumber("" & matchRow(StringDecoder.ReadString(53457)), 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Subtotal & TextHelper.FieldSeparator()
                    End If

                    ReportLine.Remarks = ""
                    str = str & ReportLine.Remarks & TextHelper.FieldSeparator()

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        ReportLine.Rate = ""
                        str = str & ReportLine.Rate & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Rate = FormatNumber("" & matchRow(StringDecoder.ReadString(57849)), 2, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Rate & TextHelper.FieldSeparator()
                    End If

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        ReportLine.DueDate = ""
                        str = str & ReportLine.DueDate & TextHelper.FieldSeparator()
                    Else
                        ' CDate throws when the column value cannot be read as a date, which again
                        ' ends the whole export rather than just this row.
                        ReportLine.DueDate = FormatDateKey(CDate(matchRow(StringDecoder.ReadString(57935))))
                        str = str & ReportLine.DueDate & TextHelper.FieldSeparator()
                    End If

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        ReportLine.StartDate = ""
                        str = str & ReportLine.StartDate & TextHelper.FieldSeparator()
                    Else
                        ' Total was formatted without grouping, so Val reads it back exactly. For
                        ' example, "1234.50" gives 1234.5, while "0.00" or a negative total leaves
                        ' StartDate blank and skips the date conversion.
                        If Val(ReportLine.Total) > 0 Then
                            ReportLine.StartDate = FormatDateKey(CDate("" & matchRow(StringDecoder.ReadString(58144))))
                        Else
                            ReportLine.StartDate = ""
                        End If
                        str = str & ReportLine.StartDate & TextHelper.FieldSeparator()
                    End If

                    ReportLine.EndDate = ""
                    str = str & ReportLine.EndDate & TextHelper.FieldSeparator()

                    If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        ReportLine.Category = ""
                        str = str & ReportLine.Category & TextHelper.FieldSeparator()
                    Else
                        ' Category keeps 4 decimals where the other amounts keep 2, so "3.14159"
                        ' becomes "3.1416".
                        ReportLine.Category = FormatNumber("" & matchRow(StringDecoder.ReadString(58011)), 4, TriState.True, TriState.False, TriState.False)
                        str = str & ReportLine.Category & TextHelper.FieldSeparator()
                    End If

                    ReportLine.Channel = ""
                    str = str & ReportLine.Channel & TextHelper.FieldSeparator()

                    ' When acess is above 2012, Region is blank for every row. At 2012 or below it
                    ' is taken from its column except for row type 28199.
                    If CDbl(acess) > 2012 Then
                        ReportLine.Region = ""
                        str = str & ReportLine.Region & TextHelper.FieldSeparator()
                    ElseIf matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        ReportLine.Region = ""
                        str = str & ReportLine.Region & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Region = "" & matchRow(StringDecoder.ReadString(57978))
                        str = str & ReportLine.Region & TextHelper.FieldSeparator()
                    End If

                    ReportLine.Prefix = ""
                    str = str & ReportLine.Prefix & TextHelper.FieldSeparator()

                    ' Unit is blanked only for rows whose status is the 34671 string and whose
                    ' column text, passed through a Strings member named at run time, equals one
                    ' of three fixed values. Every other row writes the column text as is.
                    If ReportLine.StatusText = StringDecoder.ReadString(34671) Then
                        If (NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & matchRow(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34644)) Or (NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & matchRow(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34641)) Or (NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & matchRow(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(958)) Then
                            ReportLine.Unit = ""
                        Else
                            ReportLine.Unit = "" & matchRow(StringDecoder.ReadString(58329))
                        End If
                    Else
                        ReportLine.Unit = "" & matchRow(StringDecoder.ReadString(58329))
                    End If
                    str = str & ReportLine.Unit & TextHelper.FieldSeparator()

                    ReportLine.Suffix = ""
                    str = str & ReportLine.Suffix & TextHelper.FieldSeparator()
                    ReportLine.Comment = ""
                    str = str & ReportLine.Comment & TextHelper.FieldSeparator()

                    ' Phone and Email are filled only when acess is above 2012 and the row type is
                    ' not 28199. Phone passes the trimmed column through getSectionCode27.
                    If CDbl(acess) > 2012 Then
                        If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                            ReportLine.Phone = ""
                            ReportLine.Email = ""
                        Else
                            ReportLine.Phone = getSectionCode27(Trim(CStr(matchRow(StringDecoder.ReadString(52677)))))
                            ReportLine.Email = "" & matchRow(StringDecoder.ReadString(58709))
                        End If
                    Else
                        ReportLine.Phone = ""
                        ReportLine.Email = ""
                    End If
                    str = str & ReportLine.Phone & TextHelper.FieldSeparator()
                    str = str & ReportLine.Email & TextHelper.FieldSeparator()

                    ' The four address fields use the same gating as Phone and Email. City and
                    ' Country are normalised by RowCounter helpers, while Street and Zip are only
                    ' trimmed.
                    If CDbl(acess) > 2012 Then
                        If matchRow(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                            ReportLine.Street = ""
                            ReportLine.City = ""
                            ReportLine.Zip = ""
                            ReportLine.Country = ""
                        Else
                            ReportLine.Street = Trim("" & matchRow(StringDecoder.ReadString(58775)))
                            ReportLine.City = RowCounter.NormalizeCity(Trim("" & matchRow(StringDecoder.ReadString(58790))))
                            ReportLine.Zip = Trim("" & matchRow(StringDecoder.ReadString(58819)))
                            ReportLine.Country = RowCounter.NormalizeCountry("" & matchRow(StringDecoder.ReadString(58846)))
                        End If
                    Else
                        ReportLine.Street = ""
                        ReportLine.City = ""
                        ReportLine.Zip = ""
                        ReportLine.Country = ""
                    End If
                    str = str & ReportLine.Street & TextHelper.FieldSeparator()
                    str = str & ReportLine.City & TextHelper.FieldSeparator()
                    str = str & ReportLine.Zip & TextHelper.FieldSeparator()
                    str = str & ReportLine.Country & TextHelper.FieldSeparator()

                    ' Joins six trimmed columns with one separator string and trims the running
                    ' text after each step. An empty column still contributes its separator, so
                    ' later parts keep their positions.
                    If CDbl(acess) >= 2016 Then
                        stri = ""
                        stri = Trim("" & matchRow(StringDecoder.ReadString(58869)))
                        stri = Trim(stri)
                        stri = stri & StringDecoder.ReadString(29794) & Trim("" & matchRow(StringDecoder.ReadString(58898)))
                        stri = Trim(stri)
                        stri = stri & StringDecoder.ReadString(29794) & Trim("" & matchRow(StringDecoder.ReadString(58927)))
                        stri = Trim(stri)
                        stri = stri & StringDecoder.ReadString(29794) & Trim("" & matchRow(StringDecoder.ReadString(58952)))
                        stri = Trim(stri)
                        stri = stri & StringDecoder.ReadString(29794) & Trim("" & matchRow(StringDecoder.ReadString(58985)))
                        stri = Trim(stri)
                        ' A sixth value that Val reads as 0 adds only the separator. This covers
                        ' "0", empty text and text with no leading digits.
                        If Val(matchRow(StringDecoder.ReadString(58996))) = 0 Then
                            stri = stri & StringDecoder.ReadString(29794)
                        Else
                            stri = stri & StringDecoder.ReadString(29794) & Trim("" & matchRow(StringDecoder.ReadString(58996)))
                        End If
                        stri = Trim(stri)

                        ' The filled extended group is written only when the type-like column used
                        ' for Name2 matches one of three values. Other rows at acess 2016 or above
                        ' fall into the blank branch below.
                        If CDbl(acess) >= 2016 And (Trim(CStr(matchRow(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34445) Or Trim(CStr(matchRow(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34466) Or Trim(CStr(matchRow(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34487)) Then
                            ReportLine.Note = Trim(StripDisallowedChars("" & matchRow(StringDecoder.ReadString(59003))) & "")
                            ReportLine.Fax = Trim(StripDisallowedChars("" & matchRow(StringDecoder.ReadString(59018))) & "")
                            ReportLine.Website = StripDisallowedChars(stri)
                            ReportLine.Mobile = Trim("" & matchRow(StringDecoder.ReadString(59037)))
                            ' Landline is set only when the Phone source column equals a fixed
                            ' value. It is formatted to 2 decimals when its column has text and is
                            ' a fixed string when the column is empty. The other two branches
                            ' repeat this logic.
                            If matchRow(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                                If ("" & matchRow(StringDecoder.ReadString(58398))) <> "" Then
                                    ReportLine.Landline = FormatNumber("" & matchRow(StringDecoder.ReadString(58398)), 2, TriState.True, TriState.False, TriState.False)
                                Else
                                    ReportLine.Landline = StringDecoder.ReadString(1013)
                                End If
                            Else
                                ReportLine.Landline = ""
                            End If
                            ReportLine.Department = ""
                            ReportLine.Title = ""
                            ReportLine.Salutation = ""
                            ReportLine.Nickname = ""
                            ReportLine.[Alias] = ""
                            ' Gender is the only field in this group that depends on a third
                            ' threshold: it is filled only at acess 2023 or above, and the other
                            ' two branches do the same.
                            If CDbl(acess) >= 2023 Then
                                ReportLine.Gender = Trim("" & matchRow(StringDecoder.ReadString(59263)))
                            Else
                                ReportLine.Gender = ""
                            End If
                            ReportLine.Nationality = ""
                            ReportLine.Occupation = ""
                            ReportLine.Employer = ""
                            ReportLine.Memo = ""
                            str = str & ReportLine.Note & TextHelper.FieldSeparator()
                            str = str & ReportLine.Fax & TextHelper.FieldSeparator()
                            str = str & ReportLine.Website & TextHelper.FieldSeparator()
                            str = str & ReportLine.Mobile & TextHelper.FieldSeparator()
                            str = str & ReportLine.Landline & TextHelper.FieldSeparator()
                            str = str & ReportLine.Department & TextHelper.FieldSeparator()
                            str = str & ReportLine.Title & TextHelper.FieldSeparator()
                            str = str & ReportLine.Salutation & TextHelper.FieldSeparator()
                            str = str & ReportLine.Nickname & TextHelper.FieldSeparator()
                            str = str & ReportLine.[Alias] & TextHelper.FieldSeparator()
                            str = str & ReportLine.Gender & TextHelper.FieldSeparator()
                            str = str & ReportLine.Nationality & TextHelper.FieldSeparator()
                            str = str & ReportLine.Occupation & TextHelper.FieldSeparator()
                            str = str & ReportLine.Employer & TextHelper.FieldSeparator()
                            ' xplaceHidetxt receives the whole assembled line, separators
                            ' included, and the newline is added after it, so that function never
                            ' sees the line break.
                            str = xplaceHidetxt(str & ReportLine.Memo & TextHelper.FieldSeparator()) & Environment.NewLine
                        Else
                            ' Writes the same 15 trailing fields as the extended branch, with the
                            ' first four blank, so line width does not depend on which branch ran.
                            ReportLine.Note = ""
                            ReportLine.Fax = ""
                            ReportLine.Website = ""
                            ReportLine.Mobile = ""
                            ReportLine.Mobile = ""
                            If matchRow(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                                If ("" & matchRow(StringDecoder.ReadString(58398))) <> "" Then
                                    ReportLine.Landline = FormatNumber("" & matchRow(StringDecoder.ReadString(58398)), 2, TriState.True, TriState.False, TriState.False)
                                Else
                                    ReportLine.Landline = StringDecoder.ReadString(1013)
                                End If
                            Else
                                ReportLine.Landline = ""
                            End If
                            ReportLine.Department = ""
                            ReportLine.Title = ""
                            ReportLine.Salutation = ""
                            ReportLine.Nickname = ""
                            ReportLine.[Alias] = ""
                            If CDbl(acess) >= 2023 Then
                                ReportLine.Gender = Trim("" & matchRow(StringDecoder.ReadString(59263)))
                            Else
                                ReportLine.Gender = ""
                            End If
                            ReportLine.Nationality = ""
                            ReportLine.Occupation = ""
                            ReportLine.Employer = ""
                            ReportLine.Memo = ""
                            str = str & ReportLine.Note & TextHelper.FieldSeparator()
                            str = str & ReportLine.Fax & TextHelper.FieldSeparator()
                            str = str & ReportLine.Website & TextHelper.FieldSeparator()
                            str = str & ReportLine.Mobile & TextHelper.FieldSeparator()
                            str = str & ReportLine.Landline & TextHelper.FieldSeparator()
                            str = str & ReportLine.Department & TextHelper.FieldSeparator()
                            str = str & ReportLine.Title & TextHelper.FieldSeparator()
                            str = str & ReportLine.Salutation & TextHelper.FieldSeparator()
                            str = str & ReportLine.Nickname & TextHelper.FieldSeparator()
                            str = str & ReportLine.[Alias] & TextHelper.FieldSeparator()
                            str = str & ReportLine.Gender & TextHelper.FieldSeparator()
                            str = str & ReportLine.Nationality & TextHelper.FieldSeparator()
                            str = str & ReportLine.Occupation & TextHelper.FieldSeparator()
                            str = str & ReportLine.Employer & TextHelper.FieldSeparator()
                            str = xplaceHidetxt(str & ReportLine.Memo & TextHelper.FieldSeparator()) & Environment.NewLine
                        End If
                    Else
                        ' Below acess 2016, the address-detail fields are always blank, but
                        ' Landline and Gender follow the same rules as the other branches.
                        ReportLine.Note = ""
                        ReportLine.Fax = ""
                        ReportLine.Website = ""
                        ReportLine.Mobile = ""
                        ReportLine.Mobile = ""
                        If ("" & matchRow(StringDecoder.ReadString(52677))) = StringDecoder.ReadString(34556) Then
                            If ("" & matchRow(StringDecoder.ReadString(58398))) <> "" Then
                                ReportLine.Landline = FormatNumber("" & matchRow(StringDecoder.ReadString(58398)), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                ReportLine.Landline = StringDecoder.ReadString(1013)
                            End If
                        Else
                            ReportLine.Landline = ""
                        End If
                        ReportLine.Department = ""
                        ReportLine.Title = ""
                        ReportLine.Salutation = ""
                        ReportLine.Nickname = ""
                        ReportLine.[Alias] = ""
                        If CDbl(acess) >= 2023 Then
                            ReportLine.Gender = Trim("" & matchRow(StringDecoder.ReadString(59263)))
                        Else
                            ReportLine.Gender = ""
                        End If
                        ReportLine.Nationality = ""
                        ReportLine.Occupation = ""
                        ReportLine.Employer = ""
                        ReportLine.Memo = ""
                        str = str & ReportLine.Note & TextHelper.FieldSeparator()
                        str = str & ReportLine.Fax & TextHelper.FieldSeparator()
                        str = str & ReportLine.Website & TextHelper.FieldSeparator()
                        str = str & ReportLine.Mobile & TextHelper.FieldSeparator()
                        str = str & ReportLine.Landline & TextHelper.FieldSeparator()
                        str = str & ReportLine.Department & TextHelper.FieldSeparator()
                        str = str & ReportLine.Title & TextHelper.FieldSeparator()
                        str = str & ReportLine.Salutation & TextHelper.FieldSeparator()
                        str = str & ReportLine.Nickname & TextHelper.FieldSeparator()
                        str = str & ReportLine.[Alias] & TextHelper.FieldSeparator()
                        str = str & ReportLine.Gender & TextHelper.FieldSeparator()
                        str = str & ReportLine.Nationality & TextHelper.FieldSeparator()
                        str = str & ReportLine.Occupation & TextHelper.FieldSeparator()
                        str = str & ReportLine.Employer & TextHelper.FieldSeparator()
                        str = xplaceHidetxt(str & ReportLine.Memo & TextHelper.FieldSeparator()) & Environment.NewLine
                    End If

                    ' The line is appended before the batch check, so the line appended while the
                    ' counter reads 50000 goes out with that write. Tracing from 0, the first
                    ' write holds 50001 lines and each later write holds 50000.
                    txtFile1.Append(str)
                    If lineCount = 50000 Then
                        lineCount = 0
                        LicenseValidator.LogWriter.Write(txtFile1)
                        txtFile1.Clear()
                    End If
                    lineCount += 1
                End If
            Next

            ' The extra block needs a zero-amount row, acess above 2012, and the computed value
            ' equal to refno. Pending lines are flushed first so BuildReportText2's text follows
            ' them in the writer, and _excessAmount is set only while RowCounter.ErrorFlag is 0.
            If _isTemplateLoaded And CDbl(acess) > 2012 And crntdte = refno Then
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                If lineCount < 50000 Then
                    lineCount = 0
                    LicenseValidator.LogWriter.Write(txtFile1)
                    txtFile1.Clear()
                End If
                txtFile1.Append(BuildReportText2(acntno, refno, acess, trcount))
            End If

            ' Flushes any remaining text unless the counter stands at exactly 50000. In that case
            ' the unwritten lines, and any BuildReportText2 text, stay in the buffer and become
            ' the return value.
            If lineCount < 50000 Then
                lineCount = 0
                If txtFile1.Length > 0 Then
                    LicenseValidator.LogWriter.Write(txtFile1)
                    txtFile1.Clear()
                End If
            End If

            strResult = txtFile1.ToString()
        Catch ex As Exception
            ' Lines already written to LogWriter stay written. matchRow is Nothing if the failure
            ' happens before the first row, and it holds the current or last row afterwards. The
            ' guards keep the message from failing on Nothing.
            AppStartup.CloseWaitMessage()
            MsgBox(StringDecoder.ReadString(85633) & CStr(RowCounter.RecordNumber) & StringDecoder.ReadString(76794) & If(matchRow Is Nothing, "", matchRow(StringDecoder.ReadString(57820))) & StringDecoder.ReadString(85753) & If(matchRow Is Nothing, "", matchRow(StringDecoder.ReadString(57719))) & StringDecoder.ReadString(76854) & ex.Message, MsgBoxStyle.OkOnly)
        End Try

        Return strResult
    End Function

End Class
