' Turns rows of _sourceTable into text lines, one per qualifying row, and writes them out in
' batches through LicenseValidator.LogWriter. For each row it fills the fields of the shared
' _currentChallan object in a fixed order. It appends each value plus TextHelper.FieldSeparator()
' to the line as it goes, so a field's position in the output depends only on the order of these
' steps. Which column feeds a field, or whether the field stays empty, depends on the row's type
' column and on the numeric value of vyear, with cut-offs after 2009 and after 2012. The line
' counter continues from the vWhat argument, the record number continues from the shared
' RowCounter.RecordNumber, and every line repeats _totalAmount and vChallanSrNo.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.XtraEditors
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.CompilerServices
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' vyear goes through CDbl for each emitted row, so non-numeric text throws on the first such
    ''' row; when no row is emitted it is never parsed. vChallanDate is parsed only for rows whose
    ''' type is not the one read through ReadString(52274), and only when it is non-empty.
    ''' </summary>
    Private Function BuildRecordText(vFormNo As Double, vChallanSrNo As Double, vChallanDate As String, vyear As String, vWhat As Double) As String
        Dim str2 As String
        ' vstr gathers finished lines between batch writes, and vfnumber counts the lines added
        ' since the last write.
        Dim vstr As New System.Text.StringBuilder()
        Dim fso As New Scripting.FileSystemObject
        Dim vfnumber As Double
        vfnumber = 0
        Dim vctr As Double
        ' vctr starts at vWhat and is raised before each use, so with vWhat = 5 the emitted lines
        ' carry 6, 7, 8 and so on.
        vctr = vWhat
        ' Only rows whose column named by My.MySettings.Default.dbc367 holds non-empty text are
        ' visited; the "" & prefix makes a DBNull cell count as empty. The Select keeps each row
        ' as is, so rows arrive in table order.
        For Each row9 As DataRow In _sourceTable.AsEnumerable.Where(Function(rr9 As DataRow) ("" & rr9.Item(My.MySettings.Default.dbc367)) <> "").Select(Function(rr9 As DataRow) rr9)
            ' Val of blank text is 0, so rows with an empty cell pass along with zero and negative
            ' values. For example, "-3" and "" are kept, while "5" is skipped and uses up no
            ' record number or counter value.
            If Val("" & row9.Item(StringDecoder.ReadString(15639))) <= 0 Then
                ' Each row builds its own line from empty text, while the _currentChallan fields
                ' are overwritten row by row.
                str2 = ""

                ' RowCounter.RecordNumber is shared and never reset here, so line numbers carry on
                ' across calls.
                RowCounter.RecordNumber += 1
                _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                str2 = str2 & _currentChallan.RowNumber & TextHelper.FieldSeparator()
                ' The header is the same fixed string on every line, and the code field repeats
                ' _totalAmount, so these two and the serial number do not vary between rows of one
                ' call.
                _currentChallan.Header = StringDecoder.ReadString(961)
                str2 = str2 & _currentChallan.Header & TextHelper.FieldSeparator()
                _currentChallan.Code = CStr(_totalAmount)
                str2 = str2 & _currentChallan.Code & TextHelper.FieldSeparator()
                _currentChallan.Ordinal = CStr(vChallanSrNo)
                str2 = str2 & _currentChallan.Ordinal & TextHelper.FieldSeparator()
                vctr = vctr + 1
                _currentChallan.Quantity = CStr(vctr)
                str2 = str2 & _currentChallan.Quantity & TextHelper.FieldSeparator()

                ' Each branch appends a field only when the type matches. A row whose type matches
                ' none of the three adds no status field and no separator, so its line has one
                ' field fewer, and StatusText keeps the previous row's value.
                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52093) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(29815)
                    str2 = str2 & _currentChallan.StatusText & TextHelper.FieldSeparator()
                ElseIf row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34671)
                    str2 = str2 & _currentChallan.StatusText & TextHelper.FieldSeparator()
                ElseIf row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Then
                    _currentChallan.StatusText = StringDecoder.ReadString(34644)
                    str2 = str2 & _currentChallan.StatusText & TextHelper.FieldSeparator()
                End If

                ' vyear must parse as a number, or CDbl throws. From 2010 on, this field is set
                ' for every row type. For earlier years it is filled only for the two types tested
                ' below. Other types get an empty field.
                If CDbl(vyear) > 2009 Then
                    ' The late-bound call invokes a Strings member, chosen by name at run time, on
                    ' the text of the ReadString(57719) column; the trimmed result is compared
                    ' with three fixed strings. A match, or a non-blank ReadString(57764) cell,
                    ' gives that amount formatted to width 9. Both branches yield the same value,
                    ' so the field is empty only when neither holds.
                    If Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row9.Item(StringDecoder.ReadString(57719))}, Nothing, Nothing, Nothing))) = StringDecoder.ReadString(34445) Or Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row9.Item(StringDecoder.ReadString(57719))}, Nothing, Nothing, Nothing))) = StringDecoder.ReadString(34466) Or Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row9.Item(StringDecoder.ReadString(57719))}, Nothing, Nothing, Nothing))) = StringDecoder.ReadString(34487) Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(CStr("" & row9.Item(StringDecoder.ReadString(57764))), 9)
                    ElseIf Len(Trim(CStr("" & row9.Item(StringDecoder.ReadString(57764))))) > 0 Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(CStr("" & row9.Item(StringDecoder.ReadString(57764))), 9)
                    Else
                        _currentChallan.ShortCode = ""
                    End If
                ElseIf row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Or row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52093) Then
                    ' Before 2010 the same test runs, but only for the two row types checked just
                    ' above; every other type gets an empty field.
                    If Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row9.Item(StringDecoder.ReadString(57719))}, Nothing, Nothing, Nothing))) = StringDecoder.ReadString(34445) Or Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row9.Item(StringDecoder.ReadString(57719))}, Nothing, Nothing, Nothing))) = StringDecoder.ReadString(34466) Or Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row9.Item(StringDecoder.ReadString(57719))}, Nothing, Nothing, Nothing))) = StringDecoder.ReadString(34487) Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(CStr("" & row9.Item(StringDecoder.ReadString(57764))), 9)
                    ElseIf Len(Trim(CStr("" & row9.Item(StringDecoder.ReadString(57764))))) > 0 Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(CStr("" & row9.Item(StringDecoder.ReadString(57764))), 9)
                    Else
                        _currentChallan.ShortCode = ""
                    End If
                Else
                    _currentChallan.ShortCode = ""
                End If
                ' ShortCode is appended once here for every row, whichever branch set it.
                str2 = str2 & _currentChallan.ShortCode & TextHelper.FieldSeparator()

                ' Rows of the ReadString(52274) type send an empty description, and all other rows
                ' send the column text as is.
                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.Description = ""
                    str2 = str2 & _currentChallan.Description & TextHelper.FieldSeparator()
                Else
                    _currentChallan.Description = CStr("" & row9.Item(StringDecoder.ReadString(57694)))
                    str2 = str2 & _currentChallan.Description & TextHelper.FieldSeparator()
                End If

                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Then
                    _currentChallan.Name2 = ""
                    str2 = str2 & _currentChallan.Name2 & TextHelper.FieldSeparator()
                Else
                    ' RowExists chooses between the ReadString(57719) column and the
                    ' ReadString(58553) column. Both are read as text, with DBNull turned into
                    ' empty text.
                    If RowExists(CStr("" & row9.Item(StringDecoder.ReadString(57719)))) Then
                        _currentChallan.Name2 = CStr("" & row9.Item(StringDecoder.ReadString(57719)))
                    Else
                        _currentChallan.Name2 = CStr("" & row9.Item(StringDecoder.ReadString(58553)))
                    End If
                    str2 = str2 & _currentChallan.Name2 & TextHelper.FieldSeparator()
                End If

                ' Both branches read the same column, so the row type does not change the owner
                ' field.
                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Then
                    _currentChallan.Owner = CStr("" & row9.Item(StringDecoder.ReadString(57719)))
                Else
                    _currentChallan.Owner = CStr("" & row9.Item(StringDecoder.ReadString(57719)))
                End If
                str2 = str2 & _currentChallan.Owner & TextHelper.FieldSeparator()

                ' Notes is empty for every row type.
                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Then
                    _currentChallan.Notes = ""
                Else
                    _currentChallan.Notes = ""
                End If
                str2 = str2 & _currentChallan.Notes & TextHelper.FieldSeparator()

                ' From 2010 on, the tag is a width-10 amount. The ReadString(50190) and
                ' ReadString(52093) types always get it from the ReadString(57764) column, and the
                ' ReadString(52274) type gets it from ReadString(57781) when that cell is
                ' non-empty.
                If CDbl(vyear) > 2009 Then
                    If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Or row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52093) Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr("" & row9.Item(StringDecoder.ReadString(57764))), 10)
                    ElseIf row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                        ' This length test has no Trim, so a cell of spaces counts as present and
                        ' is passed to the formatter.
                        If Len("" & row9.Item(StringDecoder.ReadString(57781))) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr("" & row9.Item(StringDecoder.ReadString(57781))), 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    ElseIf Len(Trim(CStr("" & row9.Item(StringDecoder.ReadString(57781))))) > 0 Then
                        ' For the remaining types from 2010 on, a non-blank ReadString(57781) cell
                        ' only switches the field on; the value written is the ReadString(57764)
                        ' amount.
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr("" & row9.Item(StringDecoder.ReadString(57764))), 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                ElseIf row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    ' Before 2010 only the ReadString(52274) type gets a tag; all others get an
                    ' empty field.
                    If Len("" & row9.Item(StringDecoder.ReadString(57781))) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(CStr("" & row9.Item(StringDecoder.ReadString(57781))), 10)
                    Else
                        _currentChallan.Tag = ""
                    End If
                Else
                    _currentChallan.Tag = ""
                End If
                str2 = str2 & _currentChallan.Tag & TextHelper.FieldSeparator()

                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.Reference = ""
                    str2 = str2 & _currentChallan.Reference & TextHelper.FieldSeparator()
                Else
                    ' The leading "" & turns a DBNull cell into empty text before CStr.
                    _currentChallan.Reference = StripDisallowedChars(CStr("" & row9.Item(StringDecoder.ReadString(57820))))
                    str2 = str2 & _currentChallan.Reference & TextHelper.FieldSeparator()
                End If

                ' The weight reads the same column as the filter above, so it is always zero or
                ' negative. FormatNumber uses two decimals, a leading zero, a minus sign rather
                ' than parentheses and no digit grouping, so "" becomes 0.00 and -1234.5 becomes
                ' -1234.50.
                _currentChallan.Weight = FormatNumber(Val("" & row9.Item(StringDecoder.ReadString(15639))), 2, TriState.True, TriState.False, TriState.False)
                str2 = str2 & _currentChallan.Weight & TextHelper.FieldSeparator()
                ' Width and height use the same format and Val parsing, so a non-numeric cell
                ' gives 0.00 rather than an error.
                _currentChallan.Width2 = FormatNumber(Val("" & row9.Item(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                str2 = str2 & _currentChallan.Width2 & TextHelper.FieldSeparator()
                _currentChallan.Height = FormatNumber(Val("" & row9.Item(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                str2 = str2 & _currentChallan.Height & TextHelper.FieldSeparator()
                ' Total is formatted without digit grouping, so Val reads it back whole further
                ' down. With grouping, "1,500.00" would read as 1.
                _currentChallan.Total = FormatNumber(Val("" & row9.Item(StringDecoder.ReadString(58095))), 2, TriState.True, TriState.False, TriState.False)
                str2 = str2 & _currentChallan.Total & TextHelper.FieldSeparator()

                ' The ReadString(50190) type sends an empty discount, and every other type sends a
                ' formatted number.
                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Then
                    _currentChallan.Discount = ""
                    str2 = str2 & _currentChallan.Discount & TextHelper.FieldSeparator()
                Else
                    _currentChallan.Discount = FormatNumber(Val("" & row9.Item(StringDecoder.ReadString(58588))), 2, TriState.True, TriState.False, TriState.False)
                    str2 = str2 & _currentChallan.Discount & TextHelper.FieldSeparator()
                End If

                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Then
                    ' For the ReadString(50190) type the tax goes through Val, which never throws:
                    ' "12abc" gives 12.00 and "abc" gives 0.00.
                    _currentChallan.Tax = FormatNumber(Val("" & row9.Item(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                    str2 = str2 & _currentChallan.Tax & TextHelper.FieldSeparator()
                Else
                    ' This value goes to FormatNumber as text, not through Val. A blank cell gives
                    ' 0, but a non-numeric cell throws InvalidCastException.
                    _currentChallan.Tax = FormatNumber(If(Trim("" & row9.Item(StringDecoder.ReadString(23811))) = "", "0", "" & row9.Item(StringDecoder.ReadString(23811))), 2, TriState.True, TriState.False, TriState.False)
                    str2 = str2 & _currentChallan.Tax & TextHelper.FieldSeparator()
                End If

                ' The ReadString(50190) type sends an empty subtotal, and other types send a
                ' number that follows the tax rule.
                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(50190) Then
                    _currentChallan.Subtotal = ""
                    str2 = str2 & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                Else
                    ' Same rule as the tax field: a blank cell gives 0 and a non-numeric cell throws.
                    _currentChallan.Subtotal = FormatNumber(If(Trim("" & row9.Item(StringDecoder.ReadString(53457))) = "", "0", "" & row9.Item(StringDecoder.ReadString(53457))), 2, TriState.True, TriState.False, TriState.False)
                    str2 = str2 & _currentChallan.Subtotal & TextHelper.FieldSeparator()
                End If

                ' Remarks is empty for every row.
                _currentChallan.Remarks = ""
                str2 = str2 & _currentChallan.Remarks & TextHelper.FieldSeparator()

                ' The rate is empty for the ReadString(52274) type, and other types use the
                ' blank-as-zero text rule.
                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.Rate = ""
                    str2 = str2 & _currentChallan.Rate & TextHelper.FieldSeparator()
                Else
                    ' Same rule as the tax field: a blank cell gives 0 and a non-numeric cell throws.
                    _currentChallan.Rate = FormatNumber(If(Trim("" & row9.Item(StringDecoder.ReadString(57849))) = "", "0", "" & row9.Item(StringDecoder.ReadString(57849))), 2, TriState.True, TriState.False, TriState.False)
                    str2 = str2 & _currentChallan.Rate & TextHelper.FieldSeparator()
                End If

                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.DueDate = ""
                    str2 = str2 & _currentChallan.DueDate & TextHelper.FieldSeparator()
                Else
                    ' CDate on a blank or non-date cell throws, so every row not of the
                    ' ReadString(52274) type needs a valid date in this column.
                    _currentChallan.DueDate = FormatDateKey(CDate("" & row9.Item(StringDecoder.ReadString(57935))))
                    str2 = str2 & _currentChallan.DueDate & TextHelper.FieldSeparator()
                End If

                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.StartDate = ""
                    str2 = str2 & _currentChallan.StartDate & TextHelper.FieldSeparator()
                Else
                    ' Only rows whose total reads above zero get a start date. For all others the
                    ' date cell is never parsed, so a blank cell there does no harm.
                    If Val(_currentChallan.Total) > 0 Then
                        _currentChallan.StartDate = FormatDateKey(CDate("" & row9.Item(StringDecoder.ReadString(58144))))
                    Else
                        _currentChallan.StartDate = ""
                    End If
                    str2 = str2 & _currentChallan.StartDate & TextHelper.FieldSeparator()
                End If

                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.EndDate = ""
                    str2 = str2 & _currentChallan.EndDate & TextHelper.FieldSeparator()
                Else
                    ' An empty vChallanDate gives an empty field; otherwise it must parse with
                    ' CDate or the call throws.
                    If Len(vChallanDate) > 0 Then
                        _currentChallan.EndDate = FormatDateKey(CDate(vChallanDate))
                    Else
                        _currentChallan.EndDate = ""
                    End If
                    str2 = str2 & _currentChallan.EndDate & TextHelper.FieldSeparator()
                End If

                ' Both branches leave Category empty, so its field is blank on every line.
                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.Category = ""
                    str2 = str2 & _currentChallan.Category & TextHelper.FieldSeparator()
                Else
                    _currentChallan.Category = ""
                    str2 = str2 & _currentChallan.Category & TextHelper.FieldSeparator()
                End If

                ' Channel is always empty.
                _currentChallan.Channel = ""
                str2 = str2 & _currentChallan.Channel & TextHelper.FieldSeparator()

                If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                    _currentChallan.Region = ""
                    str2 = str2 & _currentChallan.Region & TextHelper.FieldSeparator()
                Else
                    ' After 2012 the region field is blank for every type; up to 2012 it is read
                    ' from the ReadString(57978) column.
                    If CDbl(vyear) > 2012 Then
                        _currentChallan.Region = ""
                    Else
                        _currentChallan.Region = CStr("" & row9.Item(StringDecoder.ReadString(57978)))
                    End If
                    str2 = str2 & _currentChallan.Region & TextHelper.FieldSeparator()
                End If

                ' Prefix is always empty.
                _currentChallan.Prefix = ""
                str2 = str2 & _currentChallan.Prefix & TextHelper.FieldSeparator()

                ' From 2010 on, the unit column is copied as is. Before that, a late-bound Strings
                ' call on the cell is compared with one fixed string, and a match blanks the
                ' field.
                If CDbl(vyear) > 2009 Then
                    _currentChallan.Unit = CStr("" & row9.Item(StringDecoder.ReadString(58329)))
                ElseIf Trim(CStr(NewLateBinding.LateGet(Nothing, GetType(Microsoft.VisualBasic.Strings), StringDecoder.ReadString(264), New Object() {"" & row9.Item(StringDecoder.ReadString(58329))}, Nothing, Nothing, Nothing))) = StringDecoder.ReadString(34647) Then
                    _currentChallan.Unit = ""
                Else
                    _currentChallan.Unit = CStr("" & row9.Item(StringDecoder.ReadString(58329)))
                End If
                str2 = str2 & _currentChallan.Unit & TextHelper.FieldSeparator()

                ' Suffix and Comment are always empty.
                _currentChallan.Suffix = ""
                str2 = str2 & _currentChallan.Suffix & TextHelper.FieldSeparator()
                _currentChallan.Comment = ""
                str2 = str2 & _currentChallan.Comment & TextHelper.FieldSeparator()

                ' Phone and email are filled only after 2012 and only for types other than
                ' ReadString(52274). The phone is one of two fixed trimmed strings, chosen by
                ' comparing the region column with a fixed value, even though the region field
                ' itself is sent blank in those years.
                If CDbl(vyear) > 2012 Then
                    If row9.Item(StringDecoder.ReadString(53621)).ToString.ToUpper = StringDecoder.ReadString(52274) Then
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    Else
                        If Trim(CStr("" & row9.Item(StringDecoder.ReadString(57978)))) = StringDecoder.ReadString(958) Then
                            _currentChallan.Phone = Trim(StringDecoder.ReadString(59297))
                        Else
                            _currentChallan.Phone = Trim(StringDecoder.ReadString(59304))
                        End If
                        ' Email is copied from its column with no check or trimming.
                        _currentChallan.Email = CStr("" & row9.Item(StringDecoder.ReadString(58709)))
                    End If
                Else
                    _currentChallan.Phone = ""
                    _currentChallan.Email = ""
                End If
                str2 = str2 & _currentChallan.Phone & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Email & TextHelper.FieldSeparator()

                ' Nineteen trailing fields are always empty. They are assigned in a different
                ' order than they are appended, but since all are blank only the append order
                ' matters: Street, City and Zip, then Country through Memo.
                _currentChallan.Street = ""
                _currentChallan.City = ""
                _currentChallan.Zip = ""
                _currentChallan.Country = ""
                str2 = str2 & _currentChallan.Street & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.City & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Zip & TextHelper.FieldSeparator()
                _currentChallan.Note = ""
                _currentChallan.Fax = ""
                _currentChallan.Website = ""
                _currentChallan.Mobile = ""
                _currentChallan.Landline = ""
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
                str2 = str2 & _currentChallan.Country & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Note & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Fax & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Website & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Mobile & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Landline & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Department & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Title & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Salutation & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Nickname & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.[Alias] & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Gender & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Nationality & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Occupation & TextHelper.FieldSeparator()
                str2 = str2 & _currentChallan.Employer & TextHelper.FieldSeparator()
                ' xplaceHidetxt receives the whole line, including the separator after the last
                ' field, before the newline is added, so every line ends with a separator followed
                ' by Environment.NewLine.
                str2 = xplaceHidetxt(str2 & _currentChallan.Memo & TextHelper.FieldSeparator()) & Environment.NewLine

                ' The finished line joins the pending batch.
                vstr.Append(str2)

                ' The count is checked before it is raised, so the first write carries 10001
                ' lines. After the reset to 0 and the increment to 1, each later write carries
                ' 10000 lines.
                If vfnumber = 10000 Then
                    vfnumber = 0

                    ' The batch is written and then cleared, so lines that were written are not
                    ' kept in vstr.
                    LicenseValidator.LogWriter.Write(vstr)
                    vstr.Clear()

                End If
                vfnumber += 1
            End If
        Next

        ' After the loop vfnumber is between 0 and 10000, so this write runs on every call and
        ' sends whatever lines remain, even when there are none.
        If vfnumber <= 10000 Then
            vfnumber = 0

            LicenseValidator.LogWriter.Write(vstr)
            vstr.Clear()

        End If
        Return vstr.ToString
    End Function

End Class
