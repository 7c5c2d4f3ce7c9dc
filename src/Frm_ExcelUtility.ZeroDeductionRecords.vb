' Builds a text report with one record for each row of _sourceTable whose Deduction is 0 and whose
' DEDUCTEEPANNO gives 0 under Val. Each record is a fixed sequence of fields joined by
' TextHelper.LineBreak(). The fields are filled through the form's shared _currentChallan object,
' and most are chosen by the row's RECTIFY value and by the FinYear argument. Records collect in a
' StringBuilder, which is written to LicenseValidator.LogWriter in batches and once more after the
' loop. RowCounter.RecordNumber and _currentChallan live outside the method, so record numbers
' carry on across calls and _currentChallan keeps the last record's values on return.
Imports System.Text
Imports Activation


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' PAYTotalAmountNONTDS is copied unchanged into every record. fileindex is the starting point
    ''' of the running Quantity number. FinYear must convert with CDbl, because it is compared with
    ''' 2012 and a non-numeric value throws.
    ''' </summary>
    Private Function BuildReport(ByVal PAYTOTALAmount As Double, ByVal PAYTotalAmountNONTDS As Double, ByVal FinYear As String, ByVal fileindex As Double) As String

        ' c counts the records appended since the buffer was last written out. It drives the
        ' batching at the end of the loop and starts at 0.
        Dim c As Double
        Dim sb As StringBuilder
        sb = New StringBuilder()
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject()
        Dim i As Double
        ' i starts at fileindex and rises by one for each qualifying row. With fileindex 5, the
        ' first record gets Quantity 6.
        i = fileindex
        Dim query As EnumerableRowCollection(Of DataRow) = _sourceTable.AsEnumerable()
        ' The query is lazy, so the filter runs when the loops enumerate it. A DBNull Deduction
        ' makes Field(Of Double) throw at that point rather than here.
        Dim rowcnt As EnumerableRowCollection(Of DataRow) = query.Where(Function(row) row.Field(Of Double)("Deduction") = 0)
        Dim query1 As IEnumerable(Of DataRow) = rowcnt.Select(Function(row) row)

        Dim query2 As EnumerableRowCollection(Of DataRow) = _sourceTable.AsEnumerable()
        Dim rowcnt2 As EnumerableRowCollection(Of DataRow) = query2.Where(Function(row) row.Field(Of Double)("Deduction") = 0)
        Dim query21 As IEnumerable(Of DataRow) = rowcnt2.Select(Function(row) row)

        ' Every row in this sequence already has Deduction 0. _isTemplateLoaded therefore becomes
        ' True exactly when at least one zero-deduction row exists, and it is left as it was
        ' otherwise.
        For Each row In query21
            If row.Item("Deduction") = 0 Then
                _isTemplateLoaded = True
                Exit For
            End If
        Next

        For Each currentDataRow In query1
            ' Val reads only a leading number. A text such as "ABCDE1234F" or an empty cell gives
            ' 0 and the row qualifies, while a value beginning with digits, such as "123", gives
            ' 123 and the row is skipped.
            If currentDataRow.Item("Deduction") = 0 And Val("" & currentDataRow.Item("DEDUCTEEPANNO")) = 0 Then
                Dim SerialNoS As String = ""
                ' RowCounter.RecordNumber is not reset here. Numbering continues from whatever
                ' earlier calls left, so two calls of three records each number them 1 to 6.
                RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                SerialNoS = SerialNoS & _currentChallan.RowNumber & TextHelper.LineBreak()
                ' The header line is the same decoded constant for every record.
                _currentChallan.Header = StringDecoder.ReadString(961)
                SerialNoS = SerialNoS & _currentChallan.Header & TextHelper.LineBreak()
                ' _totalAmount is a form field read as is, so every record in one call carries the
                ' same value on this line.
                _currentChallan.Code = CStr(_totalAmount)
                SerialNoS = SerialNoS & _currentChallan.Code & TextHelper.LineBreak()
                _currentChallan.Ordinal = CStr(PAYTotalAmountNONTDS)
                SerialNoS = SerialNoS & _currentChallan.Ordinal & TextHelper.LineBreak()
                i = i + 1
                _currentChallan.Quantity = CStr(i)
                ' Continue For skips only this row, and later rows are still read.
                ' RowCounter.RecordNumber and i have already been advanced for this row, but
                ' nothing of it is appended.
                If currentDataRow.Item(StringDecoder.ReadString(57719)) = "" And currentDataRow.Item(StringDecoder.ReadString(57820)) = "" Then
                    Continue For
                End If
                SerialNoS = SerialNoS & _currentChallan.Quantity & TextHelper.LineBreak()
                ' Only the exact texts "No", "YES" and "BLANK" add a status line. Any other
                ' RECTIFY value adds no line here and leaves StatusText empty, since it is
                ' cleared first for each record.
                _currentChallan.StatusText = ""
                If currentDataRow.Item("RECTIFY") = "No" Then
                    _currentChallan.StatusText = "DDO/TO has not applied to Tin NSDL Portal for the concerned period"   ' If DDO/TO not applied for concerned period rectification
                    SerialNoS = SerialNoS & _currentChallan.StatusText & TextHelper.LineBreak()
                ElseIf currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.StatusText = "PAN Details for the concerned years are nil or no records exist"   'DDO/TO applied for concerned period rectification
                    SerialNoS = SerialNoS & _currentChallan.StatusText & TextHelper.LineBreak()
                ElseIf currentDataRow.Item("RECTIFY") = "BLANK" Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34644)
                    SerialNoS = SerialNoS & _currentChallan.StatusText & TextHelper.LineBreak()
                End If
                ' Fields that are blank still append their separator. This keeps every later field
                ' at the same line position whatever RECTIFY holds.
                _currentChallan.ShortCode = ""
                SerialNoS = SerialNoS & _currentChallan.ShortCode & TextHelper.LineBreak()
                If currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.Description = ""
                    SerialNoS = SerialNoS & _currentChallan.Description & TextHelper.LineBreak()
                Else
                    ' Except for "YES" rows, Description is the cell text converted with CStr.
                    _currentChallan.Description = CStr(currentDataRow.Item(StringDecoder.ReadString(57694)))
                    SerialNoS = SerialNoS & _currentChallan.Description & TextHelper.LineBreak()
                End If
                If currentDataRow.Item("RECTIFY") = "BLANK" Then
                    _currentChallan.Name2 = ""
                    SerialNoS = SerialNoS & _currentChallan.Name2 & TextHelper.LineBreak()
                Else
                    ' Name2 is blank only for "BLANK" rows. Otherwise it takes the column-57719
                    ' value when RowExists accepts it, and falls back to column 58553 when it does
                    ' not.
                    If RowExists(CStr(currentDataRow.Item(StringDecoder.ReadString(57719)))) Then
                        _currentChallan.Name2 = "" & currentDataRow.Item(StringDecoder.ReadString(57719))
                    Else
                        _currentChallan.Name2 = "" & currentDataRow.Item(StringDecoder.ReadString(58553))
                    End If
                    SerialNoS = SerialNoS & _currentChallan.Name2 & TextHelper.LineBreak()
                End If
                If currentDataRow.Item("RECTIFY") = "BLANK" Then
                    ' Both branches read column 57719, so Owner is the same for every RECTIFY
                    ' value.
                    _currentChallan.Owner = "" & currentDataRow.Item(StringDecoder.ReadString(57719))
                Else
                    _currentChallan.Owner = "" & currentDataRow.Item(StringDecoder.ReadString(57719))
                End If
                SerialNoS = SerialNoS & _currentChallan.Owner & TextHelper.LineBreak()
                If currentDataRow.Item("RECTIFY") = "BLANK" Then
                    _currentChallan.Notes = ""
                Else
                    ' Notes is blank for "BLANK" rows. Otherwise it is the column-57781 text
                    ' passed through AppStartup.FormatAmountToWidth with width 10.
                    _currentChallan.Notes = AppStartup.FormatAmountToWidth("" & currentDataRow.Item(StringDecoder.ReadString(57781)), 10)
                End If
                SerialNoS = SerialNoS & _currentChallan.Notes & TextHelper.LineBreak()
                ' "BLANK" and "No" take column 57764, and "YES" takes column 57781. Any other
                ' RECTIFY text takes column 57764 only when column 57781 is non-blank after
                ' trimming, and is blank otherwise.
                If currentDataRow.Item("RECTIFY") = "BLANK" Or currentDataRow.Item("RECTIFY") = "No" Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth("" & currentDataRow.Item(StringDecoder.ReadString(57764)), 10)
                ElseIf currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth("" & currentDataRow.Item(StringDecoder.ReadString(57781)), 10)
                ElseIf Len(Trim("" & currentDataRow.Item(StringDecoder.ReadString(57781)))) > 0 Then
                    _currentChallan.Tag = AppStartup.FormatAmountToWidth("" & currentDataRow.Item(StringDecoder.ReadString(57764)), 10)
                Else
                    _currentChallan.Tag = ""
                End If
                SerialNoS = SerialNoS & _currentChallan.Tag & TextHelper.LineBreak()
                If currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.Reference = ""
                    SerialNoS = SerialNoS & _currentChallan.Reference & TextHelper.LineBreak()
                Else
                    ' Except for "YES" rows, Reference is the column-57820 text after
                    ' StripDisallowedChars.
                    _currentChallan.Reference = StripDisallowedChars("" & currentDataRow.Item(StringDecoder.ReadString(57820)))
                    SerialNoS = SerialNoS & _currentChallan.Reference & TextHelper.LineBreak()
                End If
                ' FormatNumber here gives two decimals with a leading zero, a minus sign rather
                ' than parentheses, and no digit grouping. Val("1234.5") becomes "1234.50", and an
                ' empty cell becomes "0.00".
                _currentChallan.Weight = FormatNumber(Val("" & currentDataRow.Item("Deduction")), 2, TriState.True, TriState.False, TriState.False)
                SerialNoS = SerialNoS & _currentChallan.Weight & TextHelper.LineBreak()
                _currentChallan.Width2 = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                SerialNoS = SerialNoS & _currentChallan.Width2 & TextHelper.LineBreak()
                _currentChallan.Height = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                SerialNoS = SerialNoS & _currentChallan.Height & TextHelper.LineBreak()
                _currentChallan.Total = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(58095))), 2, TriState.True, TriState.False, TriState.False)
                SerialNoS = SerialNoS & _currentChallan.Total & TextHelper.LineBreak()
                If currentDataRow.Item("RECTIFY") = "BLANK" Then
                    _currentChallan.Discount = ""
                    SerialNoS = SerialNoS & _currentChallan.Discount & TextHelper.LineBreak()
                Else
                    _currentChallan.Discount = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(58588))), 2, TriState.True, TriState.False, TriState.False)
                    SerialNoS = SerialNoS & _currentChallan.Discount & TextHelper.LineBreak()
                End If
                If currentDataRow.Item("RECTIFY") = "BLANK" Then
                    ' Tax is read the same way whatever RECTIFY holds.
                    _currentChallan.Tax = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                    SerialNoS = SerialNoS & _currentChallan.Tax & TextHelper.LineBreak()
                Else
                    _currentChallan.Tax = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                    SerialNoS = SerialNoS & _currentChallan.Tax & TextHelper.LineBreak()
                End If
                If currentDataRow.Item("RECTIFY") = "BLANK" Then
                    _currentChallan.Subtotal = ""
                    SerialNoS = SerialNoS & _currentChallan.Subtotal & TextHelper.LineBreak()
                Else
                    _currentChallan.Subtotal = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(53457))), 2, TriState.True, TriState.False, TriState.False)
                    SerialNoS = SerialNoS & _currentChallan.Subtotal & TextHelper.LineBreak()
                End If
                _currentChallan.Remarks = ""
                SerialNoS = SerialNoS & _currentChallan.Remarks & TextHelper.LineBreak()
                If currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.Rate = ""
                    SerialNoS = SerialNoS & _currentChallan.Rate & TextHelper.LineBreak()
                Else
                    _currentChallan.Rate = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(57849))), 2, TriState.True, TriState.False, TriState.False)
                    SerialNoS = SerialNoS & _currentChallan.Rate & TextHelper.LineBreak()
                End If
                If currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.DueDate = ""
                    SerialNoS = SerialNoS & _currentChallan.DueDate & TextHelper.LineBreak()
                Else
                    ' For every row that is not "YES", CDate must parse this cell. A blank or
                    ' non-date value throws and aborts the whole build.
                    _currentChallan.DueDate = FormatDateKey(CDate("" & currentDataRow.Item(StringDecoder.ReadString(57935))))
                    SerialNoS = SerialNoS & _currentChallan.DueDate & TextHelper.LineBreak()
                End If
                If currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.StartDate = ""
                    SerialNoS = SerialNoS & _currentChallan.StartDate & TextHelper.LineBreak()
                Else
                    ' Total holds text such as "1500.00". Val reads it back as 1500 because
                    ' grouping was turned off, whereas a comma would stop Val early. A total of
                    ' "0.00" leaves StartDate blank and skips the CDate call.
                    If Val(_currentChallan.Total) > 0 Then
                        _currentChallan.StartDate = FormatDateKey(CDate("" & currentDataRow.Item(StringDecoder.ReadString(58144))))
                    Else
                        _currentChallan.StartDate = ""
                    End If
                    SerialNoS = SerialNoS & _currentChallan.StartDate & TextHelper.LineBreak()
                End If
                _currentChallan.EndDate = ""
                SerialNoS = SerialNoS & _currentChallan.EndDate & TextHelper.LineBreak()
                If currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.Category = ""
                    SerialNoS = SerialNoS & _currentChallan.Category & TextHelper.LineBreak()
                Else
                    ' Category uses four decimals, so 0.1 becomes "0.1000".
                    _currentChallan.Category = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(58011))), 4, TriState.True, TriState.False, TriState.False)
                    SerialNoS = SerialNoS & _currentChallan.Category & TextHelper.LineBreak()
                End If
                _currentChallan.Channel = ""
                SerialNoS = SerialNoS & _currentChallan.Channel & TextHelper.LineBreak()
                ' For FinYear "2013" Region is always blank. For "2012" it holds the column-57978
                ' text unless RECTIFY is "YES".
                If CDbl(FinYear) > 2012 Then
                    _currentChallan.Region = ""
                    SerialNoS = SerialNoS & _currentChallan.Region & TextHelper.LineBreak()
                ElseIf currentDataRow.Item("RECTIFY") = "YES" Then
                    _currentChallan.Region = ""
                    SerialNoS = SerialNoS & _currentChallan.Region & TextHelper.LineBreak()
                Else
                    _currentChallan.Region = "" & currentDataRow.Item(StringDecoder.ReadString(57978))
                    SerialNoS = SerialNoS & _currentChallan.Region & TextHelper.LineBreak()
                End If
                _currentChallan.Prefix = ""
                SerialNoS = SerialNoS & _currentChallan.Prefix & TextHelper.LineBreak()
                ' The status text matches here only when RECTIFY was "YES". In that case the
                ' upper-cased cell is compared with three decoded constants, and a match blanks
                ' Unit, while any other value is written in its original case.
                If _currentChallan.StatusText = "PAN Details for the concerned years are nil or no records exist" Then
                    If UCase("" & currentDataRow.Item(StringDecoder.ReadString(58329))) = StringDecoder.ReadString(34644) Or UCase("" & currentDataRow.Item(StringDecoder.ReadString(58329))) = StringDecoder.ReadString(34641) Or UCase("" & currentDataRow.Item(StringDecoder.ReadString(58329))) = StringDecoder.ReadString(958) Then
                        _currentChallan.Unit = ""
                    Else
                        _currentChallan.Unit = "" & currentDataRow.Item(StringDecoder.ReadString(58329))
                    End If
                Else
                    _currentChallan.Unit = "" & currentDataRow.Item(StringDecoder.ReadString(58329))
                End If
                SerialNoS = SerialNoS & _currentChallan.Unit & TextHelper.LineBreak()
                _currentChallan.Suffix = ""
                SerialNoS = SerialNoS & _currentChallan.Suffix & TextHelper.LineBreak()
                _currentChallan.Comment = ""
                SerialNoS = SerialNoS & _currentChallan.Comment & TextHelper.LineBreak()
                ' Phone and Email are filled only when FinYear is after 2012 and RECTIFY is not
                ' "YES". Phone is the trimmed column-52677 text passed through ResolveReportLabel.
                If CDbl(FinYear) > 2012 Then
                    If currentDataRow.Item("RECTIFY") = "YES" Then
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    Else
                        _currentChallan.Phone = ResolveReportLabel(Trim(CStr(currentDataRow.Item(StringDecoder.ReadString(52677)))))
                        _currentChallan.Email = CStr(currentDataRow.Item(StringDecoder.ReadString(58709)))
                    End If
                Else
                    _currentChallan.Phone = ""
                    _currentChallan.Email = ""
                End If
                SerialNoS = SerialNoS & _currentChallan.Phone & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Email & TextHelper.LineBreak()
                _currentChallan.Street = ""
                _currentChallan.City = ""
                _currentChallan.Zip = ""
                _currentChallan.Country = ""
                SerialNoS = SerialNoS & _currentChallan.Street & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.City & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Zip & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Country & TextHelper.LineBreak()
                _currentChallan.Note = ""
                _currentChallan.Fax = ""
                _currentChallan.Website = ""
                _currentChallan.Mobile = ""
                ' Landline reads the same column as Phone. If that column equals a decoded
                ' constant, a positive column-58398 amount is written with two decimals and a
                ' non-positive one writes decoded constant 1013; any other value leaves Landline
                ' blank.
                If currentDataRow.Item(StringDecoder.ReadString(52677)) = StringDecoder.ReadString(34556) Then
                    If Val("" & currentDataRow.Item(StringDecoder.ReadString(58398))) > 0 Then
                        _currentChallan.Landline = FormatNumber(Val("" & currentDataRow.Item(StringDecoder.ReadString(58398))), 2, TriState.True, TriState.False, TriState.False)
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
                _currentChallan.Gender = ""
                _currentChallan.Nationality = ""
                _currentChallan.Occupation = ""
                _currentChallan.Employer = ""
                _currentChallan.Memo = ""
                ' The append order, not the assignment order above, fixes each field's line
                ' position, so reordering these lines moves fields within the record.
                SerialNoS = SerialNoS & _currentChallan.Note & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Fax & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Website & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Mobile & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Landline & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Department & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Title & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Salutation & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Nickname & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.[Alias] & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Gender & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Nationality & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Occupation & TextHelper.LineBreak()
                SerialNoS = SerialNoS & _currentChallan.Employer & TextHelper.LineBreak()
                ' The whole record text, including the Memo line, goes through xplaceHidetxt
                ' before Environment.NewLine ends the record.
                SerialNoS = xplaceHidetxt(SerialNoS & _currentChallan.Memo & TextHelper.LineBreak()) & Environment.NewLine
                sb.Append(SerialNoS)
                ' The check runs before the increment. The first write happens when the 10001st
                ' record has been appended and holds 10001 records; later writes hold 10000
                ' records each.
                If c = 10000 Then
                    c = 0
                    LicenseValidator.LogWriter.Write(sb)
                    sb.Clear()
                End If
                c = c + 1
            End If
        Next
        ' The remaining records are written here unless c ended at exactly 10000. With 7 records,
        ' c is 7, so they are written and the buffer is cleared.
        If c < 10000 Then
            c = 0
            LicenseValidator.LogWriter.Write(sb)
            sb.Clear()
        End If
        ' After the final write the buffer is empty, so the returned text is empty unless the last
        ' step left c at 10000 and skipped that write.
        Return sb.ToString
    End Function
End Class
