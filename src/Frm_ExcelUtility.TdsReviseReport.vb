' Builds the text of the revision report lines for one serial number from the shared AppStartup
' data. A first pass over the "IT" worksheet sets _isTemplateLoaded. A second pass walks
' AppStartup.HistorySections and writes one line for each section whose SerialNo equals C1, with
' fields joined by TextHelper.FieldSeparator(). Which fields are filled depends on the section's
' Mode and on whether Rev is above 2009 or 2012. RowCounter.RecordNumber is shared and is never
' reset here, so line numbers keep counting across calls. When the flag, Rev and the last
' HistoryRows entry agree, the output of BuildRecordText is added at the end.
Option Explicit On

Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "     Procedure for TDS Revise "

    ''' <summary>
    ''' C1 picks the sections by SerialNo. Yr becomes the fourth field and is also checked against
    ''' the last HistoryRows RecordNo. Rev is converted with CDbl, so non-numeric text throws into
    ''' the outer Catch. StrBy is the fallback deposit date. On any error inside the second Try the
    ''' function shows a message and returns Nothing, because BuildReport is never assigned.
    ''' </summary>
    Private Function BuildReport(ByVal C1 As Double, ByVal Yr As Double, ByVal Rev As String, ByVal SNo As Double, ByVal StrBy As String) As String
        Dim SBField As New StringBuilder()
        Dim FSO As Scripting.FileSystemObject
        FSO = New Scripting.FileSystemObject
        ' Sets the shared AppStartup.SummarySheet to the "IT" worksheet before reading it. Other
        ' code that reads SummarySheet after this call sees that sheet.
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("IT")
        Dim i As Double
        Dim j As Double
        Dim myrange As DevExpress.Spreadsheet.Range

        Dim CDesg As String

        Dim StrVal As String
        Dim LastDepositDate As String


        ' The scan below uses the bottom row index of the sheet's data range as its upper limit,
        ' starting from row index 2.
        myrange = AppStartup.SummarySheet.GetDataRange()


        ' The flag is cleared on every call. It becomes True only when a row has column 7 at or
        ' below zero, column 11 equal to zero, and column 21 not equal to "IT71B". Val returns 0
        ' for text it cannot read, so a row with non-blank column 3 and blank columns 7 and 11
        ' sets the flag. For example, Val("") = 0, which is <= 0 and = 0.
        _isTemplateLoaded = False
        ' Exceptions in this scan are caught and ignored, so the flag keeps whatever value it had
        ' when the error happened.
        Try
            For j = 2 To myrange.BottomRowIndex

                CDesg = UCase(Trim(AppStartup.SummarySheet.Cells(j, 21).DisplayText))


                ' A row with "END" in column 1, or with a blank column 3, ends the scan before
                ' that row is tested.
                If (UCase(Trim(AppStartup.SummarySheet.Cells(j, 1).DisplayText)) = UCase("END") Or UCase(Trim(AppStartup.SummarySheet.Cells(j, 3).DisplayText)) = "") Then
                    Exit For
                End If


                If Val(AppStartup.SummarySheet.Cells(j, 7).DisplayText) <= 0 And Val(AppStartup.SummarySheet.Cells(j, 11).DisplayText) = 0 And CDesg <> "IT71B" Then
                    _isTemplateLoaded = True
                    Exit For
                End If


            Next
        Catch ex As Exception
        End Try

        Try
            ' Holds the Quantity of the last line written. It is passed to BuildRecordText after
            ' the loop.
            Dim RecNo As Integer = 0

            For i = 0 To UBound(AppStartup.HistorySections)

                ' CDbl throws on a non-numeric SerialNo, which sends control to the Catch and
                ' stops the whole report.
                If CDbl(AppStartup.HistorySections(i).SerialNo) = C1 Then

                    StrVal = ""

                    ' Incremented once for each matching section, before the line is built. The
                    ' first field is therefore a running count, not an index into HistorySections.
                    RowCounter.RecordNumber += 1

                    ReportLine.RowNumber = CStr(RowCounter.RecordNumber)

                    StrVal = StrVal & ReportLine.RowNumber & TextHelper.FieldSeparator()

                    ReportLine.Header = "Inserted Line No"

                    StrVal = StrVal & ReportLine.Header & TextHelper.FieldSeparator()

                    ' The third field is the form's _totalAmount, which is the same on every line
                    ' of the call.
                    ReportLine.Code = CStr(_totalAmount)

                    StrVal = StrVal & ReportLine.Code & TextHelper.FieldSeparator()

                    ReportLine.Ordinal = CStr(Yr)

                    StrVal = StrVal & ReportLine.Ordinal & TextHelper.FieldSeparator()

                    ' For Mode ReadString(28087) the quantity comes from IncrementRowCounter using
                    ' the serial number. For other modes it is Val(RecordNo), so text that is not
                    ' numeric gives 0.
                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        ReportLine.Quantity = CStr(IncrementRowCounter(CDbl(AppStartup.HistorySections(i).SerialNo)))
                    Else
                        ReportLine.Quantity = CStr(Val(AppStartup.HistorySections(i).RecordNo))
                    End If
                    ' CInt rounds the quantity text, so "3.5" is stored as 4 under VB's banker's
                    ' rounding.
                    RecNo = CInt(ReportLine.Quantity)
                    StrVal = StrVal & ReportLine.Quantity & TextHelper.FieldSeparator()

                    ' A status field is written only for the three listed modes. For any other
                    ' Mode no status text and no separator are added, so that line has one field
                    ' fewer than the others.
                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28448) Then

                        ReportLine.StatusText = StringDecoder.ReadString(29815)
                        StrVal = StrVal & ReportLine.StatusText & TextHelper.FieldSeparator()

                    ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then

                        ReportLine.StatusText = StringDecoder.ReadString(34671)
                        StrVal = StrVal & ReportLine.StatusText & TextHelper.FieldSeparator()
                    ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then

                        ReportLine.StatusText = StringDecoder.ReadString(34644)
                        StrVal = StrVal & ReportLine.StatusText & TextHelper.FieldSeparator()
                    End If

                    ' When Rev is above 2009, ShortCode is PanRefNo at width 9 only when PAN
                    ' matches one of the three decoded values. When Rev is 2009 or less, modes
                    ' 28087 and 28448 also accept a PanRefNo whose Val is above 0. For example,
                    ' Rev "2008" with PanRefNo "123" gives a formatted value, while PanRefNo "ABC"
                    ' gives Val 0 and so a blank field.
                    If CDbl(Rev) > 2009 Then
                        If Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34445) Or Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34466) Or Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34487) Then
                            ReportLine.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 9)
                        Else
                            ReportLine.ShortCode = ""
                        End If
                    ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28448) Then
                        If Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34445) Or Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34466) Or Trim(UCase(AppStartup.HistorySections(i).PAN)) = StringDecoder.ReadString(34487) Then
                            ReportLine.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 9)
                        ElseIf Len(Trim(AppStartup.HistorySections(i).PanRefNo)) > 0 Then
                            If Val(Trim(AppStartup.HistorySections(i).PanRefNo)) > 0 Then
                                ReportLine.ShortCode = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 9)
                            Else
                                ReportLine.ShortCode = ""
                            End If
                        Else
                            ReportLine.ShortCode = ""
                        End If
                    Else
                        ReportLine.ShortCode = ""
                    End If
                    StrVal = StrVal & ReportLine.ShortCode & TextHelper.FieldSeparator()

                    ' Mode 28199 leaves many fields blank: this one and also Reference, Rate, the
                    ' three date fields, Region, Phone and Email.
                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        ReportLine.Description = ""
                        StrVal = StrVal & ReportLine.Description & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Description = AppStartup.HistorySections(i).DeducteeCode
                        StrVal = StrVal & ReportLine.Description & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        ReportLine.Name2 = ""
                        StrVal = StrVal & ReportLine.Name2 & TextHelper.FieldSeparator()
                    Else
                        ' Writes PAN when RowExists finds it and falls back to LastPAN otherwise.
                        ' Mode 28087 leaves this field blank.
                        If RowExists(AppStartup.HistorySections(i).PAN) Then
                            ReportLine.Name2 = AppStartup.HistorySections(i).PAN
                        Else
                            ReportLine.Name2 = AppStartup.HistorySections(i).LastPAN
                        End If
                        StrVal = StrVal & ReportLine.Name2 & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        ReportLine.Owner = AppStartup.HistorySections(i).PAN
                    Else
                        ReportLine.Owner = AppStartup.HistorySections(i).PAN
                    End If
                    StrVal = StrVal & ReportLine.Owner & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        ReportLine.Notes = ""
                    Else
                        ReportLine.Notes = ""
                    End If
                    StrVal = StrVal & ReportLine.Notes & TextHelper.FieldSeparator()

                    ' Tag uses width 10. When Rev is above 2009, modes 28087 and 28448 take
                    ' PanRefNo and mode 28199 takes LastPanRefNo if it is not empty. Other modes
                    ' take PanRefNo only when the trimmed LastPanRefNo is not empty. When Rev is
                    ' 2009 or less, only mode 28199 fills Tag.
                    If CDbl(Rev) > 2009 Then
                        If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Or AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28448) Then
                            ReportLine.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 10)
                        ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                            If Len(AppStartup.HistorySections(i).LastPanRefNo) > 0 Then
                                ReportLine.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).LastPanRefNo, 10)
                            Else
                                ReportLine.Tag = ""
                            End If
                        ElseIf Len(Trim(AppStartup.HistorySections(i).LastPanRefNo)) > 0 Then
                            ReportLine.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).PanRefNo, 10)
                        Else
                            ReportLine.Tag = ""
                        End If
                    ElseIf AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        If Len(AppStartup.HistorySections(i).LastPanRefNo) > 0 Then
                            ReportLine.Tag = AppStartup.FormatAmountToWidth(AppStartup.HistorySections(i).LastPanRefNo, 10)
                        Else
                            ReportLine.Tag = ""
                        End If
                    Else
                        ReportLine.Tag = ""
                    End If
                    StrVal = StrVal & ReportLine.Tag & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        ReportLine.Reference = ""
                        StrVal = StrVal & ReportLine.Reference & TextHelper.FieldSeparator()
                    Else
                        ' The deductee name goes through StripDisallowedChars before it is
                        ' written.
                        ReportLine.Reference = StripDisallowedChars(AppStartup.HistorySections(i).DeducteeName)
                        StrVal = StrVal & ReportLine.Reference & TextHelper.FieldSeparator()
                    End If

                    ' FormatNumber writes two decimals, a leading zero, no parentheses and no
                    ' digit grouping. For example, Val("1234.5") becomes "1234.50" and a blank
                    ' amount becomes "0.00". Because there is no grouping, the
                    ' Val(ReportLine.Total) check below can read the text back; grouped "1,234.50"
                    ' would read as 1.
                    ReportLine.Weight = FormatNumber(Val(AppStartup.HistorySections(i).TDSAmount), 2, TriState.True, TriState.False, TriState.False)
                    StrVal = StrVal & ReportLine.Weight & TextHelper.FieldSeparator()
                    ReportLine.Width2 = FormatNumber(Val(AppStartup.HistorySections(i).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    StrVal = StrVal & ReportLine.Width2 & TextHelper.FieldSeparator()
                    ReportLine.Height = FormatNumber(Val(AppStartup.HistorySections(i).EduCess), 2, TriState.True, TriState.False, TriState.False)
                    StrVal = StrVal & ReportLine.Height & TextHelper.FieldSeparator()
                    ReportLine.Total = FormatNumber(Val(AppStartup.HistorySections(i).TotalDeducted), 2, TriState.True, TriState.False, TriState.False)
                    StrVal = StrVal & ReportLine.Total & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        ReportLine.Discount = ""
                        StrVal = StrVal & ReportLine.Discount & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Discount = FormatNumber(Val(AppStartup.HistorySections(i).LastTotalDeducted), 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & ReportLine.Discount & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        ReportLine.Tax = FormatNumber(Val(AppStartup.HistorySections(i).TotalDeposited), 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & ReportLine.Tax & TextHelper.FieldSeparator()
                    Else
                        ' Here TotalDeposited goes straight to FormatNumber without Val. It must
                        ' therefore convert to a number; empty or other text throws into the
                        ' Catch. Mode 28087 uses Val and instead gets "0.00".
                        ReportLine.Tax = FormatNumber(AppStartup.HistorySections(i).TotalDeposited, 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & ReportLine.Tax & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28087) Then
                        ReportLine.Subtotal = ""
                        StrVal = StrVal & ReportLine.Subtotal & TextHelper.FieldSeparator()
                    Else
                        ' LastTotalDeposited is also converted directly, so it must be numeric for
                        ' every mode except 28087.
                        ReportLine.Subtotal = FormatNumber(AppStartup.HistorySections(i).LastTotalDeposited, 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & ReportLine.Subtotal & TextHelper.FieldSeparator()
                    End If

                    ReportLine.Remarks = ""
                    StrVal = StrVal & ReportLine.Remarks & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        ReportLine.Rate = ""
                        StrVal = StrVal & ReportLine.Rate & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Rate = FormatNumber(AppStartup.HistorySections(i).AmountPaid, 2, TriState.True, TriState.False, TriState.False)
                        StrVal = StrVal & ReportLine.Rate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        ReportLine.DueDate = ""
                        StrVal = StrVal & ReportLine.DueDate & TextHelper.FieldSeparator()
                    Else
                        ' PaymentDate must parse with CDate before FormatDateKey formats it. A
                        ' blank or invalid value throws into the Catch.
                        ReportLine.DueDate = FormatDateKey(CDate(AppStartup.HistorySections(i).PaymentDate))
                        StrVal = StrVal & ReportLine.DueDate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        ReportLine.StartDate = ""
                        StrVal = StrVal & ReportLine.StartDate & TextHelper.FieldSeparator()
                    Else
                        ' A deduction date is written only when the formatted Total is above zero.
                        ' For example, Total "0.00" gives Val 0, so the field stays blank even if
                        ' DeductionDate is set.
                        If Val(ReportLine.Total) > 0 Then
                            If AppStartup.HistorySections(i).DeductionDate <> "" Then
                                ReportLine.StartDate = FormatDateKey(CDate(AppStartup.HistorySections(i).DeductionDate))
                            Else
                                ReportLine.StartDate = ""
                            End If
                        Else
                            ReportLine.StartDate = ""
                        End If
                        StrVal = StrVal & ReportLine.StartDate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        ReportLine.EndDate = ""
                        StrVal = StrVal & ReportLine.EndDate & TextHelper.FieldSeparator()
                    Else
                        ' A non-blank DepositDate is written and is also kept in LastDepositDate
                        ' for BuildRecordText. When it is blank, StrBy is formatted instead and
                        ' must parse as a date, and LastDepositDate keeps the value from an
                        ' earlier section.
                        If AppStartup.HistorySections(i).DepositDate <> "" Then
                            ReportLine.EndDate = FormatDateKey(CDate(AppStartup.HistorySections(i).DepositDate))
                            LastDepositDate = AppStartup.HistorySections(i).DepositDate
                        Else
                            ReportLine.EndDate = FormatDateKey(CDate(StrBy))
                        End If
                        StrVal = StrVal & ReportLine.EndDate & TextHelper.FieldSeparator()
                    End If

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        ReportLine.Category = ""
                        StrVal = StrVal & ReportLine.Category & TextHelper.FieldSeparator()
                    Else
                        ReportLine.Category = ""
                        StrVal = StrVal & ReportLine.Category & TextHelper.FieldSeparator()
                    End If

                    ReportLine.Channel = ""
                    StrVal = StrVal & ReportLine.Channel & TextHelper.FieldSeparator()

                    If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                        ReportLine.Region = ""
                        StrVal = StrVal & ReportLine.Region & TextHelper.FieldSeparator()
                    Else
                        ' BookEntry is written as Region only when Rev is 2012 or less. Later
                        ' values of Rev leave Region blank.
                        If CDbl(Rev) > 2012 Then
                            ReportLine.Region = ""
                        Else
                            ReportLine.Region = AppStartup.HistorySections(i).BookEntry
                        End If
                        StrVal = StrVal & ReportLine.Region & TextHelper.FieldSeparator()
                    End If

                    ReportLine.Prefix = ""
                    StrVal = StrVal & ReportLine.Prefix & TextHelper.FieldSeparator()

                    ' When Rev is above 2009, RemarkCode is always copied. Otherwise it is blanked
                    ' when its trimmed upper-case form equals decoded 34647.
                    If CDbl(Rev) > 2009 Then
                        ReportLine.Unit = AppStartup.HistorySections(i).RemarkCode
                    ElseIf Trim(UCase(AppStartup.HistorySections(i).RemarkCode)) = StringDecoder.ReadString(34647) Then
                        ReportLine.Unit = ""
                    Else
                        ReportLine.Unit = AppStartup.HistorySections(i).RemarkCode
                    End If
                    StrVal = StrVal & ReportLine.Unit & TextHelper.FieldSeparator()

                    ReportLine.Suffix = ""
                    StrVal = StrVal & ReportLine.Suffix & TextHelper.FieldSeparator()
                    ReportLine.Comment = ""
                    StrVal = StrVal & ReportLine.Comment & TextHelper.FieldSeparator()

                    ' Phone and Email are filled only when Rev is above 2012 and the Mode is not
                    ' 28199. Phone is one of two decoded strings, chosen by whether the trimmed
                    ' BookEntry equals ReadString(958). Email takes SectionInfo.
                    If CDbl(Rev) > 2012 Then
                        If AppStartup.HistorySections(i).Mode = StringDecoder.ReadString(28199) Then
                            ReportLine.Phone = ""
                            ReportLine.Email = ""
                        Else
                            If Trim(AppStartup.HistorySections(i).BookEntry) = StringDecoder.ReadString(958) Then
                                ReportLine.Phone = Trim(StringDecoder.ReadString(59297))
                            Else
                                ReportLine.Phone = Trim(StringDecoder.ReadString(59304))
                            End If
                            ReportLine.Email = AppStartup.HistorySections(i).SectionInfo
                        End If
                    Else
                        ReportLine.Phone = ""
                        ReportLine.Email = ""
                    End If
                    StrVal = StrVal & ReportLine.Phone & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Email & TextHelper.FieldSeparator()

                    ReportLine.Street = ""
                    ReportLine.City = ""
                    ReportLine.Zip = ""
                    ReportLine.Country = ""
                    StrVal = StrVal & ReportLine.Street & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.City & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Zip & TextHelper.FieldSeparator()
                    ReportLine.Note = ""
                    ReportLine.Fax = ""
                    ReportLine.Website = ""
                    ReportLine.Mobile = ""
                    ReportLine.Landline = ""
                    ReportLine.Department = ""
                    ReportLine.Title = ""
                    ReportLine.Salutation = ""
                    ReportLine.Nickname = ""
                    StrVal = StrVal & ReportLine.Country & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Note & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Fax & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Website & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Mobile & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Landline & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Department & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Title & TextHelper.FieldSeparator()
                    StrVal = StrVal & ReportLine.Salutation & TextHelper.FieldSeparator()
                    ' Every field, including the last, is followed by a separator. The whole line
                    ' is passed through xplaceHidetxt before the newline is added.
                    StrVal = xplaceHidetxt(StrVal & ReportLine.Nickname & TextHelper.FieldSeparator()) & System.Environment.NewLine

                    SBField.Append(StrVal)

                End If
            Next

            ' And does not short-circuit, so all three operands are evaluated even when the flag
            ' is False. An empty HistoryRows array therefore throws on index -1 and lands in the
            ' Catch. The trailing record is added at most once per call, after all the lines.
            If _isTemplateLoaded And CDbl(Rev) > 2012 And CDbl(AppStartup.HistoryRows(AppStartup.HistoryRows.Length - 1).RecordNo) = Yr Then

                ' _excessAmount is set to 1 only when RowCounter.ErrorFlag is 0. Otherwise it
                ' keeps its earlier value.
                If RowCounter.ErrorFlag = 0 Then _excessAmount = 1

                SBField.Append(BuildRecordText(C1, Yr, LastDepositDate, Rev, RecNo))

            End If
            BuildReport = SBField.ToString

        Catch ex As Exception
            ' The wait message is closed before the message box is shown, so it does not stay on
            ' screen behind the error.
            AppStartup.CloseWaitMessage()
            ' After the loop has finished, i can be one past the last index. The check makes sure
            ' the section details are only read when i still points to a section.
            If i <= UBound(AppStartup.HistorySections) Then
                MsgBox("Sheet : " & CStr(RowCounter.RecordNumber) & " == " & AppStartup.HistorySections(i).DeducteeName & " CP OR CH  == " & AppStartup.HistorySections(i).PAN & vbCrLf & ex.Message)
            Else
                MsgBox("Sheet : " & CStr(RowCounter.RecordNumber) & vbCrLf & ex.Message)
            End If

        End Try

    End Function


#End Region


End Class
