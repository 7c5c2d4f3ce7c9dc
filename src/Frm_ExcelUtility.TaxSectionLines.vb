' Turns the rows held in AppStartup.TaxSections into delimited export text, one line per
' qualifying row. For each row it works out every field, stores it in the matching member of
' _currentChallan, and appends it to the line followed by TextHelper.Separator(). The choice of
' value depends on the row's RowMode, compared against decoded constants, and on the year passed
' in Batch. Numbering comes from two counters: the shared RowCounter.RecordNumber and a local
' serial seeded from star. _totalAmount and AppStartup.TaxSections must already be filled before
' the call, because the loop reads them as they stand.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet
Imports System.Text
Imports System.Data.OleDb

Imports System.Drawing.Printing
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds one delimited line per qualifying row of AppStartup.TaxSections. price fills the
    ''' fourth field, star seeds the serial numbers and Batch is the return year. As a side effect
    ''' it increments RowCounter.RecordNumber and leaves _currentChallan holding the last row's
    ''' values.
    ''' </summary>
    Private Function BuildExportText(coint As Double, price As Double, expdt As String, Batch As String, star As Double) As String
        ' filDet gathers every finished line, and its contents become the return value once the
        ' loop has ended.
        Dim filDet As New System.Text.StringBuilder, objFSO
        objFSO = New Scripting.FileSystemObject
        Dim stline As String
        ' i is a Double, so each array access converts it back with CInt; Autosr holds the running
        ' serial number written into the fifth field.
        Dim i As Double, Autosr As Double
        Autosr = star
        ' The loop stops one short of UBound, so the element at the upper bound is never visited;
        ' with UBound 5, only indices 0 to 4 are read.
        For i = 0 To UBound(AppStartup.TaxSections) - 1
            ' A row is written only when its TaxAmount is zero or negative and its StatusValue is
            ' zero; Val turns blank or non-numeric text into 0, so a blank TaxAmount also
            ' qualifies.
            If Val(AppStartup.TaxSections(CInt(i)).TaxAmount) <= 0 And Val(AppStartup.TaxSections(CInt(i)).StatusValue) = 0 Then
                ' stline is cleared for each qualifying row, so no field carries over into the
                ' next line.
                stline = ""
                ' RowCounter.RecordNumber is never reset here. Record numbers carry on from earlier
                ' calls and from any other code that increments this counter.
                RowCounter.RecordNumber = RowCounter.RecordNumber + 1

                ' The counter is bumped before it is used: if RecordNumber was 5 on entry, the
                ' first line gets "6" and the second "7".
                _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                stline = stline + _currentChallan.RowNumber + TextHelper.Separator()

                ' Header is the same decoded constant on every line.
                _currentChallan.Header = StringDecoder.ReadString(961)
                stline = stline + _currentChallan.Header + TextHelper.Separator()
                ' Code takes the form-level _totalAmount, so every line produced by one call
                ' carries the same value here.
                _currentChallan.Code = CStr(_totalAmount)
                stline = stline + _currentChallan.Code + TextHelper.Separator()
                _currentChallan.Ordinal = CStr(price)
                stline = stline + _currentChallan.Ordinal + TextHelper.Separator()
                ' The serial is also incremented before it is written: with star = 10, the first
                ' qualifying row gets "11". Skipped rows do not advance it.
                Autosr = Autosr + 1
                _currentChallan.Quantity = CStr(Autosr)
                stline = stline + _currentChallan.Quantity + TextHelper.Separator()
                ' A StatusText field is appended only when RowMode matches one of the three
                ' constants; for any other mode no field and no separator are added, so the later
                ' fields move one position to the left.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28448) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(29815)
                    stline = stline + _currentChallan.StatusText + TextHelper.Separator()
                ElseIf AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34671)
                    stline = stline + _currentChallan.StatusText + TextHelper.Separator()
                ElseIf AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34644)
                    stline = stline + _currentChallan.StatusText + TextHelper.Separator()
                End If
                ' When the year is above 2009, ShortCode is PanReference formatted to width 9 if
                ' Pan matches one of three constants or PanReference is not blank. For earlier
                ' years the same rule applies only to the two modes in the ElseIf, and every other
                ' mode gets a blank. CDbl raises an exception if Batch is not numeric.
                If CDbl(Batch) > 2009 Then
                    If Trim(UCase(AppStartup.TaxSections(CInt(i)).Pan)) = StringDecoder.ReadString(34445) Or Trim(UCase(AppStartup.TaxSections(CInt(i)).Pan)) = StringDecoder.ReadString(34466) Or Trim(UCase(AppStartup.TaxSections(CInt(i)).Pan)) = StringDecoder.ReadString(34487) Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.TaxSections(CInt(i)).PanReference, 9)
                    ElseIf Len(Trim(AppStartup.TaxSections(CInt(i)).PanReference)) > 0 Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.TaxSections(CInt(i)).PanReference, 9)
                    Else
                        _currentChallan.ShortCode = ""
                    End If
                ElseIf AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Or AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28448) Then
                    If Trim(UCase(AppStartup.TaxSections(CInt(i)).Pan)) = StringDecoder.ReadString(34445) Or Trim(UCase(AppStartup.TaxSections(CInt(i)).Pan)) = StringDecoder.ReadString(34466) Or Trim(UCase(AppStartup.TaxSections(CInt(i)).Pan)) = StringDecoder.ReadString(34487) Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.TaxSections(CInt(i)).PanReference, 9)
                    ElseIf Len(Trim(AppStartup.TaxSections(CInt(i)).PanReference)) > 0 Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.TaxSections(CInt(i)).PanReference, 9)
                    Else
                        _currentChallan.ShortCode = ""
                    End If
                Else
                    _currentChallan.ShortCode = ""
                End If
                ' ShortCode is appended even when it is blank, so the field keeps its position in
                ' the line.
                stline = stline + _currentChallan.ShortCode + TextHelper.Separator()
                ' The mode tested here leaves Description empty; every other mode writes
                ' DeducteeCode.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Description = ""
                    stline = stline + _currentChallan.Description + TextHelper.Separator()
                Else
                    _currentChallan.Description = AppStartup.TaxSections(CInt(i)).DeducteeCode
                    stline = stline + _currentChallan.Description + TextHelper.Separator()
                End If
                ' Name2 is blank for this mode; otherwise it holds Pan when RowExists accepts it,
                ' and OldPan when it does not.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Name2 = ""
                    stline = stline + _currentChallan.Name2 + TextHelper.Separator()
                Else
                    If RowExists(AppStartup.TaxSections(CInt(i)).Pan) Then
                        _currentChallan.Name2 = AppStartup.TaxSections(CInt(i)).Pan
                    Else
                        _currentChallan.Name2 = AppStartup.TaxSections(CInt(i)).OldPan
                    End If
                    stline = stline + _currentChallan.Name2 + TextHelper.Separator()
                End If
                ' Both branches assign Pan, so Owner is Pan for every mode.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Owner = AppStartup.TaxSections(CInt(i)).Pan
                Else
                    _currentChallan.Owner = AppStartup.TaxSections(CInt(i)).Pan
                End If
                stline = stline + _currentChallan.Owner + TextHelper.Separator()
                ' Notes is written as an empty field whatever the mode.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Notes = ""
                Else
                    _currentChallan.Notes = ""
                End If
                stline = stline + _currentChallan.Notes + TextHelper.Separator()
                ' For years above 2009, the two modes in the first test always get PanReference at
                ' width 10. The third mode uses OldPanReference when it is non-empty. Any
                ' remaining mode gets a value only when its trimmed OldPanReference is non-blank.
                If CDbl(Batch) > 2009 Then
                    If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Or AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28448) Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.TaxSections(CInt(i)).PanReference, 10)
                    ElseIf AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                        ' Len is taken without Trim here, so an OldPanReference made only of
                        ' spaces still counts as present.
                        If Len(AppStartup.TaxSections(CInt(i)).OldPanReference) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.TaxSections(CInt(i)).OldPanReference, 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf Len(Trim(AppStartup.TaxSections(CInt(i)).OldPanReference)) > 0 Then
                        ' OldPanReference decides whether a value is written, but the value
                        ' formatted is PanReference.
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.TaxSections(CInt(i)).PanReference, 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                ElseIf AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    ' For years 2009 and earlier, only this mode can carry a Tag, taken from
                    ' OldPanReference; every other mode is blank.
                    If Len(AppStartup.TaxSections(CInt(i)).OldPanReference) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.TaxSections(CInt(i)).OldPanReference, 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                Else
                    _currentChallan.Tag = ""
                End If
                stline = stline + _currentChallan.Tag + TextHelper.Separator()
                ' For this mode Reference stays empty; for other modes it is DeducteeName after
                ' StripDisallowedChars.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Reference = ""
                    stline = stline + _currentChallan.Reference + TextHelper.Separator()
                Else
                    _currentChallan.Reference = StripDisallowedChars(AppStartup.TaxSections(CInt(i)).DeducteeName)
                    stline = stline + _currentChallan.Reference + TextHelper.Separator()
                End If
                ' Each amount field is formatted to two decimals with a leading zero, no
                ' parentheses and no digit grouping. Val reads only up to the first character it
                ' cannot parse, so "1234.5" becomes "1234.50", "12,345" becomes "12.00", and "abc"
                ' becomes "0.00".
                _currentChallan.Weight = FormatNumber(Val(AppStartup.TaxSections(CInt(i)).TaxAmount), 2, TriState.True, TriState.False, TriState.False)
                stline = stline + _currentChallan.Weight + TextHelper.Separator()
                _currentChallan.Width2 = FormatNumber(Val(AppStartup.TaxSections(CInt(i)).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                stline = stline + _currentChallan.Width2 + TextHelper.Separator()
                _currentChallan.Height = FormatNumber(Val(AppStartup.TaxSections(CInt(i)).EducationCess), 2, TriState.True, TriState.False, TriState.False)
                stline = stline + _currentChallan.Height + TextHelper.Separator()
                ' Total is stored before StartDate is worked out, because the StartDate step reads
                ' _currentChallan.Total back from this iteration.
                _currentChallan.Total = FormatNumber(Val(AppStartup.TaxSections(CInt(i)).TotalTax), 2, TriState.True, TriState.False, TriState.False)
                stline = stline + _currentChallan.Total + TextHelper.Separator()
                ' Discount is empty for this mode; every other mode writes LastTotalTax formatted
                ' to two decimals.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Discount = ""
                    stline = stline + _currentChallan.Discount + TextHelper.Separator()
                Else
                    _currentChallan.Discount = FormatNumber(Val(AppStartup.TaxSections(CInt(i)).LastTotalTax), 2, TriState.True, TriState.False, TriState.False)
                    stline = stline + _currentChallan.Discount + TextHelper.Separator()
                End If
                ' In this mode TaxDeposited goes through Val first, so non-numeric text becomes
                ' "0.00" rather than raising an exception.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Tax = FormatNumber(Val(AppStartup.TaxSections(CInt(i)).TaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                    stline = stline + _currentChallan.Tax + TextHelper.Separator()
                Else
                    ' Unlike the mode above, the text goes to FormatNumber without Val. A blank
                    ' TaxDeposited becomes 0.00, while non-numeric text raises an exception here.
                    _currentChallan.Tax = FormatNumber(If(Trim(AppStartup.TaxSections(CInt(i)).TaxDeposited) = "", "0", AppStartup.TaxSections(CInt(i)).TaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                    stline = stline + _currentChallan.Tax + TextHelper.Separator()
                End If
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28087) Then
                    _currentChallan.Subtotal = ""
                    stline = stline + _currentChallan.Subtotal + TextHelper.Separator()
                Else
                    ' LastTaxDeposited reaches FormatNumber without Val or a blank check, so its
                    ' text must convert to a number for this step to succeed.
                    _currentChallan.Subtotal = FormatNumber(AppStartup.TaxSections(CInt(i)).LastTaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                    stline = stline + _currentChallan.Subtotal + TextHelper.Separator()
                End If
                _currentChallan.Remarks = ""
                stline = stline + _currentChallan.Remarks + TextHelper.Separator()
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Rate = ""
                    stline = stline + _currentChallan.Rate + TextHelper.Separator()
                Else
                    ' PaymentAmount is also passed without Val, so the same rule holds: its text
                    ' must convert to a number.
                    _currentChallan.Rate = FormatNumber(AppStartup.TaxSections(CInt(i)).PaymentAmount, 2, TriState.True, TriState.False, TriState.False)
                    stline = stline + _currentChallan.Rate + TextHelper.Separator()
                End If
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.DueDate = ""
                    stline = stline + _currentChallan.DueDate + TextHelper.Separator()
                Else
                    ' CDate has to parse PaymentDate; text that is not a date raises an exception,
                    ' and the parsed date is then handed to FormatDateKey.
                    _currentChallan.DueDate = FormatDateKey(CDate(AppStartup.TaxSections(CInt(i)).PaymentDate))
                    stline = stline + _currentChallan.DueDate + TextHelper.Separator()
                End If
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.StartDate = ""
                    stline = stline + _currentChallan.StartDate + TextHelper.Separator()
                Else
                    ' Whether a deduction date is written depends on this row's own formatted
                    ' Total: "150.00" gives 150, so the date is written, while "0.00" leaves the
                    ' field blank.
                    If Val(_currentChallan.Total) > 0 Then
                        _currentChallan.StartDate = FormatDateKey(CDate(AppStartup.TaxSections(CInt(i)).DeductionDate))
                    Else
                        _currentChallan.StartDate = ""
                    End If
                    stline = stline + _currentChallan.StartDate + TextHelper.Separator()
                End If
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.EndDate = ""
                    stline = stline + _currentChallan.EndDate + TextHelper.Separator()
                Else
                    ' expdt is shared by every row, so all non-blank EndDate fields in one call
                    ' carry the same date; an empty expdt leaves them blank.
                    If Len(expdt) > 0 Then
                        _currentChallan.EndDate = FormatDateKey(CDate(expdt))
                    Else
                        _currentChallan.EndDate = ""
                    End If
                    stline = stline + _currentChallan.EndDate + TextHelper.Separator()
                End If
                ' Both branches write an empty Category, and Channel, which follows, is always
                ' empty too.
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Category = ""
                    stline = stline + _currentChallan.Category + TextHelper.Separator()
                Else
                    _currentChallan.Category = ""
                    stline = stline + _currentChallan.Category + TextHelper.Separator()
                End If
                _currentChallan.Channel = ""
                stline = stline + _currentChallan.Channel + TextHelper.Separator()
                If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                    _currentChallan.Region = ""
                    stline = stline + _currentChallan.Region + TextHelper.Separator()
                Else
                    ' With Batch "2012", Region carries ReasonCode; with "2013" or later it is
                    ' blank, and ReasonCode then only steers the Phone choice further down.
                    If CDbl(Batch) > 2012 Then
                        _currentChallan.Region = ""
                    Else
                        _currentChallan.Region = AppStartup.TaxSections(CInt(i)).ReasonCode
                    End If
                    stline = stline + _currentChallan.Region + TextHelper.Separator()
                End If
                _currentChallan.Prefix = ""
                stline = stline + _currentChallan.Prefix + TextHelper.Separator()
                ' For years above 2009, SectionCode is written as it stands; for earlier years it
                ' is blanked when its trimmed, upper-cased form matches one constant.
                If CDbl(Batch) > 2009 Then
                    _currentChallan.Unit = AppStartup.TaxSections(CInt(i)).SectionCode
                ElseIf Trim(UCase(AppStartup.TaxSections(CInt(i)).SectionCode)) = StringDecoder.ReadString(34647) Then
                    _currentChallan.Unit = ""
                Else
                    _currentChallan.Unit = AppStartup.TaxSections(CInt(i)).SectionCode
                End If
                stline = stline + _currentChallan.Unit + TextHelper.Separator()
                _currentChallan.Suffix = ""
                stline = stline + _currentChallan.Suffix + TextHelper.Separator()
                _currentChallan.Comment = ""
                stline = stline + _currentChallan.Comment + TextHelper.Separator()
                ' Phone and Email are filled only for years above 2012 and only for modes other
                ' than the one tested next; all other cases leave both blank.
                If CDbl(Batch) > 2012 Then
                    If AppStartup.TaxSections(CInt(i)).RowMode = StringDecoder.ReadString(28199) Then
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    Else
                        ' Phone is one of two trimmed constants, chosen by whether the trimmed
                        ' ReasonCode equals a third constant; Email carries CertificateNumber.
                        If Trim(AppStartup.TaxSections(CInt(i)).ReasonCode) = StringDecoder.ReadString(958) Then
                            _currentChallan.Phone = Trim(StringDecoder.ReadString(59297))
                        Else
                            _currentChallan.Phone = Trim(StringDecoder.ReadString(59304))
                        End If
                        _currentChallan.Email = AppStartup.TaxSections(CInt(i)).CertificateNumber
                    End If
                Else
                    _currentChallan.Phone = ""
                    _currentChallan.Email = ""
                End If
                stline = stline + _currentChallan.Phone + TextHelper.Separator()
                stline = stline + _currentChallan.Email + TextHelper.Separator()
                ' These trailing members are all set to empty before they are appended, so each
                ' line ends with a run of empty fields.
                _currentChallan.Street = ""
                _currentChallan.City = ""
                _currentChallan.Zip = ""
                _currentChallan.Country = ""
                stline = stline + _currentChallan.Street + TextHelper.Separator()
                stline = stline + _currentChallan.City + TextHelper.Separator()
                stline = stline + _currentChallan.Zip + TextHelper.Separator()
                _currentChallan.Note = ""
                _currentChallan.Fax = ""
                _currentChallan.Website = ""
                _currentChallan.Mobile = ""
                _currentChallan.Landline = ""
                _currentChallan.Department = ""
                _currentChallan.Title = ""
                _currentChallan.Salutation = ""
                _currentChallan.Nickname = ""
                ' The append order here, Country and then Note through Nickname, fixes the column
                ' order of the tail of the line; it is not the order in which the members were
                ' assigned.
                stline = stline + _currentChallan.Country + TextHelper.Separator()
                stline = stline + _currentChallan.Note + TextHelper.Separator()
                stline = stline + _currentChallan.Fax + TextHelper.Separator()
                stline = stline + _currentChallan.Website + TextHelper.Separator()
                stline = stline + _currentChallan.Mobile + TextHelper.Separator()
                stline = stline + _currentChallan.Landline + TextHelper.Separator()
                stline = stline + _currentChallan.Department + TextHelper.Separator()
                stline = stline + _currentChallan.Title + TextHelper.Separator()
                stline = stline + _currentChallan.Salutation + TextHelper.Separator()
                ' Each line has up to 47 fields, each followed by a separator, so it ends with a
                ' trailing separator. The whole line passes through xplaceHidetxt, and the line
                ' break is added afterwards, so that call never sees it.
                stline = xplaceHidetxt(stline + _currentChallan.Nickname + TextHelper.Separator()) + System.Environment.NewLine
                filDet.Append(stline)
            End If
        Next i
        ' If no row qualifies, the result is an empty string, and both _currentChallan and
        ' RowCounter.RecordNumber keep their values from before the call.
        BuildExportText = filDet.ToString()
    End Function

End Class
