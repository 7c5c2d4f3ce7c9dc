' Builds fixed-order, delimiter-separated text lines from the loaded summary data, one line for
' each entry in AppStartup.SummarySections whose SectionNo equals c_posnext. For each matching
' entry, the method fills the form-level _currentChallan record field by field, appending each
' value plus TextHelper.Delimiter. LoadYear thresholds of 2009 and 2012 decide which fields carry
' data and which stay blank. The shared RowCounter.RecordNumber supplies a running line number
' across calls. AppStartup.SourceWorkbook and SummarySections must already be populated before the
' call.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports MySql.Data.MySqlClient
Imports DevExpress.Utils

Imports RegistrationCommn
Imports System.Text
Imports System.Data.OleDb
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the finished lines joined together. It returns an empty string when no entry matches
    ''' and Nothing when any step inside the Try throws. c_posnext selects the rows, and c_posnow is
    ''' written unchanged into the fourth field of every line.
    ''' </summary>
    Private Function BuildSummarySectionLines(ByVal c_posnext As Double, ByVal c_posnow As Double, ByVal LoadYear As String, ByVal CurrentClientCode As Double) As String
        Dim lines As String = Nothing
        Dim strtoform As New System.Text.StringBuilder

        Dim fso As New Scripting.FileSystemObject

        ' This lookup runs before the Try, so an exception here is not caught by the handler below
        ' and reaches the caller.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        Dim dataRange As DevExpress.Spreadsheet.Range = AppStartup.SummarySheet.GetDataRange
        ' The template-loaded flag is cleared on every call, whether or not any line is produced.
        _isTemplateLoaded = False
        Dim str_form As String
        Dim loop_counter As Double = 0.0
        Dim arr_counter1 As Double = 0.0
        Try
            ' If SummarySections is Nothing, UBound throws and the handler below runs. An empty
            ' array gives -1, so the loop body never runs and the result is "".
            Dim strUpperBound As Double = UBound(AppStartup.SummarySections)
            For loop_counter = 0.0 To strUpperBound
                ' CDbl throws on a non-numeric SectionNo, which ends the whole call through the
                ' Catch.
                If CDbl(AppStartup.SummarySections(loop_counter).SectionNo) = c_posnext Then
                    str_form = ""
                    ' arr_counter1 restarts at zero on each call, so Quantity numbers the matching
                    ' rows within this section from 1. RowCounter.RecordNumber is never reset here,
                    ' so line numbers keep rising across calls.
                    arr_counter1 += 1
                    RowCounter.RecordNumber += 1
                    ' _currentChallan is a single shared record that is overwritten for each
                    ' matching row, so after the loop it still holds the values of the last row
                    ' built.
                    _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                    ' The append order fixes the column positions: 47 fields, each followed by a
                    ' delimiter, so every line ends with a delimiter before the newline.
                    str_form = str_form & _currentChallan.RowNumber + TextHelper.Delimiter()
                    _currentChallan.Header = StringDecoder.ReadString(961)
                    str_form = str_form & _currentChallan.Header + TextHelper.Delimiter()
                    ' _totalAmount is read once per row but is not changed here, so every line of
                    ' one call carries the same value in this field.
                    _currentChallan.Code = CStr(_totalAmount)
                    str_form = str_form & _currentChallan.Code + TextHelper.Delimiter()
                    _currentChallan.Ordinal = CStr(c_posnow)
                    str_form = str_form & _currentChallan.Ordinal + TextHelper.Delimiter()
                    _currentChallan.Quantity = CStr(arr_counter1)
                    Dim qtyValue As Integer = CInt(_currentChallan.Quantity)
                    str_form = str_form & _currentChallan.Quantity + TextHelper.Delimiter()
                    _currentChallan.StatusText = StringDecoder.ReadString(29881)
                    str_form = str_form & _currentChallan.StatusText + TextHelper.Delimiter()
                    _currentChallan.ShortCode = ""
                    ' A matching DeducteeCode and a non-blank PAN lead to the same result. A
                    ' matching code takes the PAN even when the PAN is blank; otherwise the field
                    ' stays empty.
                    If Trim(UCase(AppStartup.SummarySections(loop_counter).DeducteeCode)) = StringDecoder.ReadString(34445) Or Trim(UCase(AppStartup.SummarySections(loop_counter).DeducteeCode)) = StringDecoder.ReadString(34466) Or Trim(UCase(AppStartup.SummarySections(loop_counter).DeducteeCode)) = StringDecoder.ReadString(34487) Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.SummarySections(loop_counter).PanNumber, 9)
                    ElseIf Len(Trim(AppStartup.SummarySections(loop_counter).PanNumber)) > 0 Then
                        _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.SummarySections(loop_counter).PanNumber, 9)
                    Else
                        _currentChallan.ShortCode = ""
                    End If
                    str_form = str_form & _currentChallan.ShortCode + TextHelper.Delimiter()
                    _currentChallan.Description = AppStartup.SummarySections(loop_counter).PartyName
                    str_form = str_form & _currentChallan.Description + TextHelper.Delimiter()
                    _currentChallan.Name2 = ""
                    str_form = str_form & _currentChallan.Name2 + TextHelper.Delimiter()
                    _currentChallan.Owner = UCase(AppStartup.SummarySections(loop_counter).DeducteeCode)
                    str_form = str_form & _currentChallan.Owner + TextHelper.Delimiter()
                    _currentChallan.Notes = ""
                    str_form = str_form & _currentChallan.Notes + TextHelper.Delimiter()
                    ' Val returns 0 for non-numeric text, so a LoadYear such as "abc" silently
                    ' yields an empty Tag. For example, "2010" fills the Tag at width 10, while
                    ' "2009" leaves it blank.
                    If Val(LoadYear) > 2009 Then
                        If Trim(UCase(AppStartup.SummarySections(loop_counter).DeducteeCode)) = StringDecoder.ReadString(34445) Or Trim(UCase(AppStartup.SummarySections(loop_counter).DeducteeCode)) = StringDecoder.ReadString(34466) Or Trim(UCase(AppStartup.SummarySections(loop_counter).DeducteeCode)) = StringDecoder.ReadString(34487) Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.SummarySections(loop_counter).PanNumber, 10)
                        ElseIf Len(Trim(AppStartup.SummarySections(loop_counter).PanNumber)) > 0 Then
                            _currentChallan.Tag = AppStartup.FormatAmountToWidth(AppStartup.SummarySections(loop_counter).PanNumber, 10)
                        Else
                            _currentChallan.Tag = ""
                        End If
                    Else
                        _currentChallan.Tag = ""
                    End If
                    str_form = str_form & _currentChallan.Tag + TextHelper.Delimiter()
                    _currentChallan.Reference = AppStartup.SummarySections(loop_counter).RefText
                    str_form = str_form & _currentChallan.Reference + TextHelper.Delimiter()
                    ' FormatNumber here uses two decimals, a leading zero, a plain minus sign and
                    ' no digit grouping, so "1234.5" becomes "1234.50". Val stops at the first
                    ' non-numeric character, so "1,234" is read as 1 and becomes "1.00".
                    _currentChallan.Weight = FormatNumber(Val(AppStartup.SummarySections(loop_counter).AmountPaid), 2, TriState.True, TriState.False, TriState.False)
                    str_form = str_form & _currentChallan.Weight + TextHelper.Delimiter()
                    _currentChallan.Width2 = FormatNumber(Val(AppStartup.SummarySections(loop_counter).TaxAmount), 2, TriState.True, TriState.False, TriState.False)
                    str_form = str_form & _currentChallan.Width2 + TextHelper.Delimiter()
                    _currentChallan.Height = FormatNumber(Val(AppStartup.SummarySections(loop_counter).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    str_form = str_form & _currentChallan.Height + TextHelper.Delimiter()
                    _currentChallan.Total = FormatNumber(Val(AppStartup.SummarySections(loop_counter).TotalTax), 2, TriState.True, TriState.False, TriState.False)
                    str_form = str_form & _currentChallan.Total + TextHelper.Delimiter()
                    _currentChallan.Discount = ""
                    str_form = str_form & _currentChallan.Discount + TextHelper.Delimiter()
                    _currentChallan.Tax = FormatNumber(Val(AppStartup.SummarySections(loop_counter).TaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                    str_form = str_form & _currentChallan.Tax + TextHelper.Delimiter()
                    _currentChallan.Subtotal = ""
                    str_form = str_form & _currentChallan.Subtotal + TextHelper.Delimiter()
                    _currentChallan.Remarks = ""
                    str_form = str_form & _currentChallan.Remarks + TextHelper.Delimiter()
                    ' RateValue is passed to FormatNumber without Val, so text that cannot convert
                    ' to a number throws and aborts the call.
                    _currentChallan.Rate = FormatNumber(AppStartup.SummarySections(loop_counter).RateValue, 2, TriState.True, TriState.False, TriState.False)
                    str_form = str_form & _currentChallan.Rate + TextHelper.Delimiter()
                    ' CDate throws on an empty or unparseable PaymentDate, and the Catch then
                    ' discards every line already built.
                    _currentChallan.DueDate = FormatDateKey(CDate(AppStartup.SummarySections(loop_counter).PaymentDate))
                    str_form = str_form & _currentChallan.DueDate + TextHelper.Delimiter()
                    ' Total was formatted without grouping, so Val reads it in full. "0.00" gives
                    ' 0, which leaves StartDate blank and means DeductionDate is never parsed for
                    ' that row.
                    If Val(_currentChallan.Total) > 0 Then
                        _currentChallan.StartDate = FormatDateKey(CDate(AppStartup.SummarySections(loop_counter).DeductionDate))
                    Else
                        _currentChallan.StartDate = ""
                    End If
                    str_form = str_form & _currentChallan.StartDate + TextHelper.Delimiter()
                    _currentChallan.EndDate = FormatDateKey(CDate(AppStartup.SummarySections(loop_counter).DepositDate))
                    str_form = str_form & _currentChallan.EndDate + TextHelper.Delimiter()
                    ' Category is blank when DownloadUrl equals the decoded value; otherwise
                    ' TaxRate is shown with four decimals, so 10 becomes "10.0000".
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                        _currentChallan.Category = ""
                    Else
                        _currentChallan.Category = FormatNumber(AppStartup.SummarySections(loop_counter).TaxRate, 4, TriState.True, TriState.False, TriState.False)
                    End If
                    str_form = str_form & _currentChallan.Category + TextHelper.Delimiter()
                    _currentChallan.Channel = ""
                    str_form = str_form & _currentChallan.Channel + TextHelper.Delimiter()
                    ' Unlike the Val checks, CDbl throws on a non-numeric LoadYear instead of
                    ' treating it as 0.
                    If CDbl(LoadYear) > 2012 Then
                        _currentChallan.Region = ""
                    Else
                        ' For years up to 2012, ReasonCode goes into Region. For later years it
                        ' instead selects the Phone value further down.
                        _currentChallan.Region = AppStartup.SummarySections(loop_counter).ReasonCode
                    End If
                    str_form = str_form & _currentChallan.Region + TextHelper.Delimiter()
                    _currentChallan.Prefix = ""
                    str_form = str_form & _currentChallan.Prefix + TextHelper.Delimiter()
                    ' From 2010 onward, SectionCode is always copied. For earlier years it is
                    ' blanked only when it equals the decoded value.
                    If CDbl(LoadYear) > 2009 Then
                        _currentChallan.Unit = AppStartup.SummarySections(loop_counter).SectionCode
                    ElseIf Trim(UCase(AppStartup.SummarySections(loop_counter).SectionCode)) = StringDecoder.ReadString(34647) Then
                        _currentChallan.Unit = ""
                    Else
                        _currentChallan.Unit = AppStartup.SummarySections(loop_counter).SectionCode
                    End If
                    str_form = str_form & _currentChallan.Unit + TextHelper.Delimiter()
                    _currentChallan.Suffix = ""
                    str_form = str_form & _currentChallan.Suffix + TextHelper.Delimiter()
                    _currentChallan.Comment = ""
                    str_form = str_form & _currentChallan.Comment + TextHelper.Delimiter()
                    ' After 2012, Phone takes one of two decoded constants depending on
                    ' ReasonCode, and Email carries CertificateNo. For earlier years, both stay
                    ' blank.
                    If Val(LoadYear) > 2012 Then
                        If Trim(AppStartup.SummarySections(loop_counter).ReasonCode) = StringDecoder.ReadString(958) Then
                            _currentChallan.Phone = Trim(StringDecoder.ReadString(59297))
                        Else
                            _currentChallan.Phone = Trim(StringDecoder.ReadString(59304))
                        End If
                        _currentChallan.Email = AppStartup.SummarySections(loop_counter).CertificateNo
                    Else
                        _currentChallan.Phone = ""
                        _currentChallan.Email = ""
                    End If
                    str_form = str_form & _currentChallan.Phone + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Email + TextHelper.Delimiter()
                    ' These trailing fields are always blank. Assignments and appends are
                    ' interleaved, but only the append order below sets their positions.
                    _currentChallan.Street = ""
                    _currentChallan.City = ""
                    _currentChallan.Zip = ""
                    _currentChallan.Country = ""
                    str_form = str_form & _currentChallan.Street + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.City + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Zip + TextHelper.Delimiter()
                    _currentChallan.Note = ""
                    _currentChallan.Fax = ""
                    _currentChallan.Website = ""
                    _currentChallan.Mobile = ""
                    _currentChallan.Landline = ""
                    _currentChallan.Department = ""
                    _currentChallan.Title = ""
                    _currentChallan.Salutation = ""
                    _currentChallan.Nickname = ""
                    str_form = str_form & _currentChallan.Country + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Note + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Fax + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Website + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Mobile + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Landline + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Department + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Title + TextHelper.Delimiter()
                    str_form = str_form & _currentChallan.Salutation + TextHelper.Delimiter()
                    ' Only the assembled field text passes through xplaceHidetxt; the newline is
                    ' added after it.
                    str_form = xplaceHidetxt(str_form & _currentChallan.Nickname + TextHelper.Delimiter()) + Environment.NewLine

                    ' Lines accumulate in the builder. They reach the result only if the loop
                    ' finishes, because lines is assigned after the loop.
                    strtoform.Append(str_form)
                End If
            Next
            lines = strtoform.ToString
        Catch ex As Exception
            ' The message shows the failing loop index, the running line number and the last
            ' quantity. RecordNumber stays advanced for the rows already processed, and the
            ' function returns Nothing.
            MsgBox(CStr(loop_counter) + StringDecoder.ReadString(85501) + CStr(RowCounter.RecordNumber) + StringDecoder.ReadString(85520) + _currentChallan.Quantity)
        End Try

        ' lines keeps its initial Nothing when the Catch ran, so callers must handle a Nothing
        ' result separately from an empty one.
        Return lines
    End Function
End Class
