Imports System.Text
Imports Microsoft.VisualBasic.CompilerServices
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Builds one line for each row matching acntno and writes the lines in batches through
    ''' LicenseValidator.LogWriter, returning only text left unwritten. refno goes into every line
    ''' and is compared with the computed value; acess selects the column layout by year.
    ''' </summary>
    Private Function ExportRowsToText(ByVal acntno As Double, ByVal refno As Double, ByVal acess As String, ByVal barno As Double) As String
        Dim amountFilter As New AmountRowFilter3()
        amountFilter.Amount = acntno
        Dim strResult As String

        Dim fso As New Scripting.FileSystemObject

        Dim txtFile1 As StringBuilder = New StringBuilder

        '=== Range
        Dim rng As DevExpress.Spreadsheet.Range
        ' This runs before the Try, so a failure here goes to the caller rather than to the
        ' message box. It also replaces the shared SummarySheet.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        rng = AppStartup.SummarySheet.GetDataRange()

        ' This flag is reset on every call, set below when a zero-amount row of the other kind is
        ' found, and read only at the end to decide on the default entry.
        _isTemplateLoaded = False

        Dim str As String
        Dim stri As String
        Dim lineCount As Double
        Dim trcount As Integer = 0
        trcount = 0
        Dim AzRw As DataRow
        Dim strRw As IEnumerable(Of DataRow)
        Dim azxRw As IEnumerable(Of DataRow)
        Dim crntdte As Double

        Try
            ' Both queries are deferred. The filter, the ordering and the projection run only when
            ' the loops below enumerate them, so any error they raise is caught inside this Try.
            strRw = _sourceTable.AsEnumerable().Where(New Func(Of DataRow, Boolean)(AddressOf amountFilter.Matches)).OrderBy(New Func(Of DataRow, Integer)(AddressOf DelegateCache.Instance.ReadSerialCode)).Select(New Func(Of DataRow, DataRow)(AddressOf DelegateCache.Instance.BearRow))
            azxRw = _sourceTable.AsEnumerable().Where(New Func(Of DataRow, Boolean)(AddressOf DelegateCache.Instance.IsOtherKindZeroAmount)).Select(New Func(Of DataRow, DataRow)(AddressOf DelegateCache.Instance.TraceRow))

            For Each zeroRow As DataRow In azxRw
                ' One match is enough, so the loop stops at the first one.
                If zeroRow(StringDecoder.ReadString(15639)) = 0 Then
                    _isTemplateLoaded = True
                    Exit For
                End If
            Next

            ' Compute evaluates an aggregate over the filtered rows, and Val turns a non-numeric
            ' result into 0. The value is used only in the comparison with refno at the end.
            crntdte = Val(LicenseValidator.ToSafeString(_sourceTable.Compute(StringDecoder.ReadString(85555), StringDecoder.ReadString(85596))))

            For Each AzRw In strRw
                ' Rows reaching here are still compared with acntno, and only matching rows
                ' produce a line and advance the counters.
                If AzRw(StringDecoder.ReadString(58298)) = acntno Then
                    str = ""
                    ' This shared counter is never reset in this method, so row numbers continue
                    ' across calls. It is raised before the line is built, so the error message
                    ' shows the number of the failing row.
                    RowCounter.GrossIncome += 1

                    _currentChallan.RowNumber = CStr(RowCounter.GrossIncome)
                    str = str & _currentChallan.RowNumber & TextHelper.FieldSeparator()

                    _currentChallan.Header = StringDecoder.ReadString(961)
                    str = str & _currentChallan.Header & TextHelper.FieldSeparator()
                    _currentChallan.Code = CStr(_totalAmount)
                    str = str & _currentChallan.Code & TextHelper.FieldSeparator()
                    _currentChallan.Ordinal = CStr(refno)
                    str = str & _currentChallan.Ordinal & TextHelper.FieldSeparator()

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Quantity = CStr(IncrementRowCounter(CDbl(AzRw(StringDecoder.ReadString(58298)))))
                    Else
                        _currentChallan.Quantity = CStr(AzRw(StringDecoder.ReadString(24119)))
                    End If
                    ' Val gives 0 for text that does not start with a number. trcount keeps only
                    ' the value from the last row written.
                    trcount = CInt(Val(_currentChallan.Quantity))
                    str = str & _currentChallan.Quantity & TextHelper.FieldSeparator()

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(29815)
                        str = str & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    ElseIf AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34671)
                        str = str & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    ElseIf AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.StatusText = StringDecoder.ReadString(34644)
                        str = str & _currentChallan.StatusText & TextHelper.FieldSeparator()
                    End If

                    ' These fixed blank columns keep every later field in place; removing one
                    ' shifts every field that follows.
                    _currentChallan.ShortCode = ""
                    str = str & _currentChallan.ShortCode & TextHelper.FieldSeparator()

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Description = ""
                        str = str & _currentChallan.Description & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Description = Trim("" & AzRw(StringDecoder.ReadString(57694)))
                        str = str & _currentChallan.Description & TextHelper.FieldSeparator()
                    End If

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Name2 = ""
                        str = str & _currentChallan.Name2 & TextHelper.FieldSeparator()
                    Else
                        ' CallByName reads two properties by name at run time, so a missing member
                        ' raises and ends in the Catch. CStr on an empty (DBNull) cell also
                        ' raises, whereas the "" & form used elsewhere yields an empty string.
                        If RowExists(CStr(AzRw(StringDecoder.ReadString(57719)))) Then
                            _currentChallan.Name2 = CStr(CallByName(CallByName(AzRw(StringDecoder.ReadString(57719)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get))
                        Else
                            _currentChallan.Name2 = CStr(CallByName(CallByName(AzRw(StringDecoder.ReadString(58553)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get))
                        End If
                        str = str & _currentChallan.Name2 & TextHelper.FieldSeparator()
                    End If

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Owner = CStr(CallByName(CallByName(AzRw(StringDecoder.ReadString(57719)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get))
                    Else
                        _currentChallan.Owner = CStr(CallByName(CallByName(AzRw(StringDecoder.ReadString(57719)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get))
                    End If
                    str = str & _currentChallan.Owner & TextHelper.FieldSeparator()

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Notes = ""
                    Else
                        _currentChallan.Notes = AppStartup.FormatAmountToWidth(CStr(AzRw(StringDecoder.ReadString(57781))), 10)
                    End If
                    str = str & _currentChallan.Notes & TextHelper.FieldSeparator()

                    ' Two kinds take the first amount column. The third kind takes the second
                    ' column only when it is not empty. Every other kind takes the first column
                    ' only when the second is not blank.
                    If (AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190)) Or (AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093)) Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr(AzRw(StringDecoder.ReadString(57764))), 10)
                    ElseIf AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        If Len(AzRw(StringDecoder.ReadString(57781))) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr(AzRw(StringDecoder.ReadString(57781))), 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf Len(Trim(CStr(AzRw(StringDecoder.ReadString(57781))))) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr(AzRw(StringDecoder.ReadString(57764))), 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                    str = str & _currentChallan.Tag & TextHelper.FieldSeparator()

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Reference = ""
                        str = str & _currentChallan.Reference & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Reference = StripDisallowedChars("" & AzRw(StringDecoder.ReadString(57820)))
                        str = str & _currentChallan.Reference & TextHelper.FieldSeparator()
                    End If

                    ' Each amount gets two decimals, a leading zero, no parentheses and no
                    ' grouping. 1234.5 gives "1234.50", 0.5 gives "0.50" and -3 gives "-3.00". No
                    ' thousands separator enters the field. Val turns an empty cell into 0, which
                    ' gives "0.00".
                    _currentChallan.Weight = FormatNumber(Val("" & AzRw(StringDecoder.ReadString(15639))), 2, TriState.True, TriState.False, TriState.False)
                    str = str & _currentChallan.Weight & TextHelper.FieldSeparator()
                    _currentChallan.Width2 = FormatNumber(Val("" & AzRw(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                    str = str & _currentChallan.Width2 & TextHelper.FieldSeparator()
                    _currentChallan.Height = FormatNumber(Val("" & AzRw(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                    str = str & _currentChallan.Height & TextHelper.FieldSeparator()
                    _currentChallan.Total = FormatNumber(Val("" & AzRw(StringDecoder.ReadString(58095))), 2, TriState.True, TriState.False, TriState.False)
                    str = str & _currentChallan.Total & TextHelper.FieldSeparator()

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Discount = ""
                        str = str & _currentChallan.Discount & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Discount = FormatNumber(Val("" & AzRw(StringDecoder.ReadString(58588))), 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Discount & TextHelper.FieldSeparator()
                    End If

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Tax = FormatNumber(Val("" & AzRw(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Tax & TextHelper.FieldSeparator()
                    Else
                        ' Unlike the Val form above, the cell text goes straight to FormatNumber.
                        ' An empty or non-numeric cell therefore raises and ends the export
                        ' through the Catch. The same holds for Subtotal, Rate and Category.
                        _currentChallan.Tax = FormatNumber("" & AzRw(StringDecoder.ReadString(23811)), 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Tax & TextHelper.FieldSeparator()
                    End If

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                        _currentChallan.Subtotal = ""
                        str = str & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Subtotal = FormatNumber("" & AzRw(StringDecoder.ReadString(53457)), 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Remarks = ""
                    str = str & _currentChallan.Remarks & TextHelper.FieldSeparator()

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Rate = ""
                        str = str & _currentChallan.Rate & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Rate = FormatNumber("" & AzRw(StringDecoder.ReadString(57849)), 2, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Rate & TextHelper.FieldSeparator()
                    End If

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.DueDate = ""
                        str = str & _currentChallan.DueDate & TextHelper.FieldSeparator()
                    Else
                        ' CDate parses using the current culture and raises on an empty cell; that
                        ' also lands in the Catch.
                        _currentChallan.DueDate = FormatDateKey(CDate(AzRw(StringDecoder.ReadString(57935))))
                        str = str & _currentChallan.DueDate & TextHelper.FieldSeparator()
                    End If

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.StartDate = ""
                        str = str & _currentChallan.StartDate & TextHelper.FieldSeparator()
                    Else
                        ' Val reads back the Total text just formatted. A total of "0.00" or a
                        ' negative one gives no start date, and the date cell is then not read at
                        ' all.
                        If Val(_currentChallan.Total) > 0 Then
                            _currentChallan.StartDate = FormatDateKey(CDate("" & AzRw(StringDecoder.ReadString(58144))))
                        Else
                            _currentChallan.StartDate = ""
                        End If
                        str = str & _currentChallan.StartDate & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.EndDate = ""
                    str = str & _currentChallan.EndDate & TextHelper.FieldSeparator()

                    If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Category = ""
                        str = str & _currentChallan.Category & TextHelper.FieldSeparator()
                    Else
                        ' Four decimals are used here, so 2.5 gives "2.5000".
                        _currentChallan.Category = FormatNumber("" & AzRw(StringDecoder.ReadString(58011)), 4, TriState.True, TriState.False, TriState.False)
                        str = str & _currentChallan.Category & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Channel = ""
                    str = str & _currentChallan.Channel & TextHelper.FieldSeparator()

                    ' acess is read as a year, and the columns change with it. After 2012, Region
                    ' is blank and the phone, email and address columns are filled. From 2016 the
                    ' composite Website and related fields are filled, but only for three codes.
                    ' From 2023 Gender is filled. CDbl raises when acess is not numeric.
                    If CDbl(acess) > 2012 Then
                        _currentChallan.Region = ""
                        str = str & _currentChallan.Region & TextHelper.FieldSeparator()
                    ElseIf AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                        _currentChallan.Region = ""
                        str = str & _currentChallan.Region & TextHelper.FieldSeparator()
                    Else
                        _currentChallan.Region = "" & AzRw(StringDecoder.ReadString(57978))
                        str = str & _currentChallan.Region & TextHelper.FieldSeparator()
                    End If

                    _currentChallan.Prefix = ""
                    str = str & _currentChallan.Prefix & TextHelper.FieldSeparator()

                    If _currentChallan.StatusText = StringDecoder.ReadString(34671) Then
                        ' The late-bound Strings call runs up to three times on the same text.
                        ' Unit is blanked only when StatusText has this one value and the result
                        ' matches one of the three values.
                        If (NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & AzRw(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34644)) Or (NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & AzRw(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(34641)) Or (NewLateBinding.LateGet(Nothing, GetType(Strings), StringDecoder.ReadString(264), New Object() {"" & AzRw(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing) = StringDecoder.ReadString(958)) Then
                            _currentChallan.Unit = ""
                        Else
                            _currentChallan.Unit = "" & AzRw(StringDecoder.ReadString(58329))
                        End If
                    Else
                        _currentChallan.Unit = "" & AzRw(StringDecoder.ReadString(58329))
                    End If
                    str = str & _currentChallan.Unit & TextHelper.FieldSeparator()

                    _currentChallan.Suffix = ""
                    str = str & _currentChallan.Suffix & TextHelper.FieldSeparator()
                    _currentChallan.Comment = ""
                    str = str & _currentChallan.Comment & TextHelper.FieldSeparator()

                    If CDbl(acess) > 2012 Then
                        If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                            _currentChallan.Phone = ""
                            _currentChallan.Email = ""
                        Else
                            _currentChallan.Phone = getSectionCode27(Trim(CStr(AzRw(StringDecoder.ReadString(52677)))))
                            _currentChallan.Email = CStr(AzRw(StringDecoder.ReadString(58709)))
                        End If
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If
                    str = str & _currentChallan.Phone & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Email & TextHelper.FieldSeparator()

                    If CDbl(acess) > 2012 Then
                        If AzRw(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                            _currentChallan.Street = ""
                            _currentChallan.City = ""
                            _currentChallan.Zip = ""
                            _currentChallan.Country = ""
                        Else
                            _currentChallan.Street = Trim("" & AzRw(StringDecoder.ReadString(58775)))
                            _currentChallan.City = RowCounter.NormalizeCity(Trim("" & AzRw(StringDecoder.ReadString(58790))))
                            _currentChallan.Zip = Trim("" & AzRw(StringDecoder.ReadString(58819)))
                            _currentChallan.Country = RowCounter.NormalizeCountry("" & AzRw(StringDecoder.ReadString(58846)))
                        End If
                    Else
                        _currentChallan.Street = ""
                        _currentChallan.City = ""
                        _currentChallan.Zip = ""
                        _currentChallan.Country = ""
                    End If
                    str = str & _currentChallan.Street & TextHelper.FieldSeparator()
                    str = str & _currentChallan.City & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Zip & TextHelper.FieldSeparator()
                    str = str & _currentChallan.Country & TextHelper.FieldSeparator()

                    ' Six parts are joined with the same separator and trimmed after each join. An
                    ' empty part still adds its separator, so the number of parts stays fixed.
                    If CDbl(acess) >= 2016 Then
                        stri = ""
                        stri = Trim("" & AzRw(StringDecoder.ReadString(58869)))
                        stri = Trim(stri)
                        stri = stri & StringDecoder.ReadString(29794) & Trim("" & AzRw(StringDecoder.ReadString(58898)))
                        stri = Trim(stri)
                        stri = stri & StringDecoder.ReadString(29794) & Trim("" & AzRw(StringDecoder.ReadString(58927)))
                        stri = Trim(stri)
                        stri = stri & StringDecoder.ReadString(29794) & Trim("" & AzRw(StringDecoder.ReadString(58952)))
                        stri = Trim(stri)
                        stri = stri & StringDecoder.ReadString(29794) & Trim("" & AzRw(StringDecoder.ReadString(58985)))
                        stri = Trim(stri)
                        ' A zero or non-numeric sixth part adds only the separator, so "0" is
                        ' never written there.
                        If Val(AzRw(StringDecoder.ReadString(58996))) = 0 Then
                            stri = stri & StringDecoder.ReadString(29794)
                        Else
                            stri = stri & StringDecoder.ReadString(29794) & Trim("" & AzRw(StringDecoder.ReadString(58996)))
                        End If
                        stri = Trim(stri)

                        ' Note, Fax, Website and Mobile come from the row only for these three
                        ' codes and are blank for every other code. Landline and Gender are filled
                        ' the same way in both branches.
                        If CDbl(acess) >= 2016 And (Trim(CStr(AzRw(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34445) Or Trim(CStr(AzRw(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34466) Or Trim(CStr(AzRw(StringDecoder.ReadString(57719)))) = StringDecoder.ReadString(34487)) Then
                            _currentChallan.Note = Trim(StripDisallowedChars(CStr(AzRw(StringDecoder.ReadString(59003)))) & "")
                            _currentChallan.Fax = Trim(StripDisallowedChars(CStr(AzRw(StringDecoder.ReadString(59018)))) & "")
                            _currentChallan.Website = StripDisallowedChars(stri)
                            _currentChallan.Mobile = Trim("" & AzRw(StringDecoder.ReadString(59037)))
                            ' Landline is filled only when this cell equals that code. If the
                            ' amount cell is empty, a fixed text is written instead of a number.
                            If AzRw(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                                If ("" & AzRw(StringDecoder.ReadString(58398))) <> "" Then
                                    _currentChallan.Landline = FormatNumber("" & AzRw(StringDecoder.ReadString(58398)), 2, TriState.True, TriState.False, TriState.False)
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
                            _currentChallan.[Alias] = ""
                            If CDbl(acess) >= 2023 Then
                                _currentChallan.Gender = Trim("" & AzRw(StringDecoder.ReadString(59263)))
                            Else
                                _currentChallan.Gender = ""
                            End If
                            _currentChallan.Nationality = ""
                            _currentChallan.Occupation = ""
                            _currentChallan.Employer = ""
                            _currentChallan.Memo = ""
                            str = str & _currentChallan.Note & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Fax & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Website & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Mobile & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Landline & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Department & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Title & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Salutation & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Nickname & TextHelper.FieldSeparator()
                            str = str & _currentChallan.[Alias] & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Gender & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Nationality & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Occupation & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Employer & TextHelper.FieldSeparator()
                            ' xplaceHidetxt is applied to the whole line, separators included, and
                            ' the newline is added after it.
                            str = xplaceHidetxt(str & _currentChallan.Memo & TextHelper.FieldSeparator()) & Environment.NewLine
                        Else
                            _currentChallan.Note = ""
                            _currentChallan.Fax = ""
                            _currentChallan.Website = ""
                            _currentChallan.Mobile = ""
                            _currentChallan.Mobile = ""
                            If AzRw(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                                If ("" & AzRw(StringDecoder.ReadString(58398))) <> "" Then
                                    _currentChallan.Landline = FormatNumber("" & AzRw(StringDecoder.ReadString(58398)), 2, TriState.True, TriState.False, TriState.False)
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
                            _currentChallan.[Alias] = ""
                            If CDbl(acess) >= 2023 Then
                                _currentChallan.Gender = Trim("" & AzRw(StringDecoder.ReadString(59263)))
                            Else
                                _currentChallan.Gender = ""
                            End If
                            _currentChallan.Nationality = ""
                            _currentChallan.Occupation = ""
                            _currentChallan.Employer = ""
                            _currentChallan.Memo = ""
                            str = str & _currentChallan.Note & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Fax & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Website & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Mobile & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Landline & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Department & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Title & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Salutation & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Nickname & TextHelper.FieldSeparator()
                            str = str & _currentChallan.[Alias] & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Gender & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Nationality & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Occupation & TextHelper.FieldSeparator()
                            str = str & _currentChallan.Employer & TextHelper.FieldSeparator()
                            str = xplaceHidetxt(str & _currentChallan.Memo & TextHelper.FieldSeparator()) & Environment.NewLine
                        End If
                    Else
                        _currentChallan.Note = ""
                        _currentChallan.Fax = ""
                        _currentChallan.Website = ""
                        _currentChallan.Mobile = ""
                        _currentChallan.Mobile = ""
                        If ("" & AzRw(StringDecoder.ReadString(52677))) = StringDecoder.ReadString(34556) Then
                            If ("" & AzRw(StringDecoder.ReadString(58398))) <> "" Then
                                _currentChallan.Landline = FormatNumber("" & AzRw(StringDecoder.ReadString(58398)), 2, TriState.True, TriState.False, TriState.False)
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
                        _currentChallan.[Alias] = ""
                        If CDbl(acess) >= 2023 Then
                            _currentChallan.Gender = Trim("" & AzRw(StringDecoder.ReadString(59263)))
                        Else
                            _currentChallan.Gender = ""
                        End If
                        _currentChallan.Nationality = ""
                        _currentChallan.Occupation = ""
                        _currentChallan.Employer = ""
                        _currentChallan.Memo = ""
                        str = str & _currentChallan.Country & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Note & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Fax & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Website & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Mobile & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Landline & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Department & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Title & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Salutation & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Nickname & TextHelper.FieldSeparator()
                        str = str & _currentChallan.[Alias] & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Gender & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Nationality & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Occupation & TextHelper.FieldSeparator()
                        str = str & _currentChallan.Employer & TextHelper.FieldSeparator()
                        str = xplaceHidetxt(str & _currentChallan.Memo & TextHelper.FieldSeparator()) & Environment.NewLine
                    End If

                    txtFile1.Append(str)
                    ' The check runs after the append and before the increment. The first batch
                    ' therefore holds 50,001 lines and each later batch 50,000. After a write,
                    ' lineCount restarts at 1, not 0.
                    If lineCount = 50000 Then
                        lineCount = 0
                        LicenseValidator.LogWriter.Write(txtFile1)
                        txtFile1.Clear()
                    End If
                    lineCount += 1
                End If
            Next

            ' The default entry is added only when three things hold: a zero-amount row of the
            ' other kind was seen, the year is after 2012, and the computed value equals refno.
            ' trcount carries the Quantity of the last row written, or 0 if none was written.
            If _isTemplateLoaded And CDbl(acess) > 2012 And crntdte = refno Then
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                ' The pending rows are written first so the default entry follows them. lineCount
                ' is then 0, so the block below always writes the default entry as well.
                If lineCount < 50000 Then
                    lineCount = 0
                    LicenseValidator.LogWriter.Write(txtFile1)
                    txtFile1.Clear()
                End If
                txtFile1.Append(BuildReportText2(acntno, refno, acess, trcount))
            End If

            ' After the loop lineCount is between 0 and 50,000. At exactly 50,000 this write is
            ' skipped, and the buffered lines come back in the return value instead. In every
            ' other case the buffer is written and emptied, and an empty string is returned.
            If lineCount < 50000 Then
                lineCount = 0
                ' An empty buffer is not written.
                If txtFile1.Length > 0 Then
                    LicenseValidator.LogWriter.Write(txtFile1)
                    txtFile1.Clear()
                End If
            End If

            strResult = txtFile1.ToString()
        Catch ex As Exception
            ' Batches written before the error stay written. The method then returns Nothing,
            ' because strResult is never assigned on this path.
            AppStartup.CloseWaitMessage()
            MsgBox(StringDecoder.ReadString(85633) & CStr(RowCounter.GrossIncome) & StringDecoder.ReadString(76794) & AzRw(StringDecoder.ReadString(57820)) & StringDecoder.ReadString(85753) & AzRw(StringDecoder.ReadString(57719)) & StringDecoder.ReadString(76854) & ex.Message, MsgBoxStyle.OkOnly)
        End Try

        Return strResult
    End Function

End Class
