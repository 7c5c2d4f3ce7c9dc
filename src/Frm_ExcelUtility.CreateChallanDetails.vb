' Builds a block of text from the rows of one worksheet in the form's spreadsheet control and
' returns it. Each row becomes a fixed sequence of fields, each ended by TextHelper.LineEnd(),
' followed by a detail block from one of the report builder methods. AppStartup.DownloadUrl picks
' one of two loops. The first reads columns from 0 and stops at a marker row or a blank first
' cell. The second reads the same fields one column to the right and stops after TotalNochallan()
' rows. Along the way it writes the shared RowCounter.RecordNumber, AppStartup.LicenseKey,
' AppStartup.ReportSheet, _salaryRevisionText and boolCreated.
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

#Region "CreateChallanDetails"
    ''' <summary>
    ''' Returns the built text only when a loop runs to its end. Every Exit Function before the
    ''' final assignment returns Nothing, as does a caught exception. A result of Nothing is
    ''' therefore distinct from an empty string, which the second branch returns when totRows is
    ''' below 2 and the loop never runs.
    ''' </summary>
    Public Function CreateChallanDetails() As String
        Try
            ' Challan count from TotalNochallan(). Both branches compare the running serial
            ' against it to find the last challan, and the second branch also uses it as the row
            ' limit.
            Dim tnc As Integer = 0
            Dim totRows As Integer = 0
            Dim b As New StringBuilder
            Dim x As Double
            ' Becomes 1 at the first row whose flag column differs from
            ' StringDecoder.ReadString(958) and is never reset. Example: for flags match, other,
            ' match, LicenseKey is set True, False, False.
            Dim swft As Integer = 0
            Dim nilRecordTotal As Double = 0

            x = 2
            ' Passed to every builder call and checked after it; when it is True the loop stops
            ' with a message.
            Dim tblCreated As Boolean = False
            ' One-based serial of the challan being written. It is emitted as a field, copied to
            ' _salaryRevisionText and compared with tnc.
            Dim countpageN As Integer = 0

            ' Every cell read below goes through AppStartup.ReportSheet, so this assignment must
            ' come first.
            AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29510))
            ' Zero-based index of the last used row. Data rows start at index 3, matching the loop
            ' starts below.
            totRows = AppStartup.ReportSheet.GetDataRange().BottomRowIndex
            ' Incremented once per call. Each block's header writes whatever RecordNumber holds
            ' when that row is reached.
            RowCounter.RecordNumber = RowCounter.RecordNumber + 1
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                tnc = CInt(TotalNochallan())
                For x = 3 To totRows
                    ' Rows after the first marker row or blank first cell are never read, even
                    ' when totRows reaches further.
                    If Trim(AppStartup.ReportSheet.Cells(x, 1).DisplayText.ToString()) = StringDecoder.ReadString(84964) OrElse Trim(AppStartup.ReportSheet.Cells(x, 0).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    countpageN = countpageN + 1

                    ' Row header: record number, two fixed strings, then the serial.
                    b.Append(RowCounter.RecordNumber & TextHelper.LineEnd())
                    b.Append(StringDecoder.ReadString(927) & TextHelper.LineEnd())
                    b.Append(StringDecoder.ReadString(45674) & TextHelper.LineEnd())
                    ' Overwritten on each row, so after the loop it holds the last serial followed
                    ' by a line end.
                    _salaryRevisionText = countpageN & TextHelper.LineEnd()
                    b.Append(countpageN & TextHelper.LineEnd())
                    ' The whole condition is evaluated on every row because And does not
                    ' short-circuit. A non-numeric VersionText throws here and ends in the Catch.
                    ' Example: with tnc = 3 and a version of 2013, rows 1 and 2 write column 16,
                    ' and row 3 writes GetTotalDeducteeWithNilRecord(3).
                    If CDbl(AppStartup.VersionText) > 2012 And countpageN = tnc Then
                        nilRecordTotal = GetTotalDeducteeWithNilRecord(countpageN)
                        b.Append(nilRecordTotal & TextHelper.LineEnd())
                        Val(Replace(nilRecordTotal, StringDecoder.ReadString(206), ""))
                    Else
                        b.Append((AppStartup.ReportSheet.Cells(x, 16).DisplayText) & TextHelper.LineEnd())
                    End If

                    b.Append(StringDecoder.ReadString(955) & TextHelper.LineEnd())

                    ' Five empty fields that keep later fields at fixed positions.
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")

                    ' Column 12 is padded by FormatAmountToWidth to width 5. A blank cell still
                    ' emits an empty field, so the field count does not change.
                    If Len(Trim(AppStartup.ReportSheet.Cells(x, 12).DisplayText)) > 0 Then
                        b.Append((AppStartup.FormatAmountToWidth(Trim(AppStartup.ReportSheet.Cells(x, 12).DisplayText), 5)) & TextHelper.LineEnd())
                    Else
                        b.Append(TextHelper.LineEnd() & "")
                    End If
                    b.Append(TextHelper.LineEnd() & "")
                    ' IIf evaluates both arguments, so FormatAmountToWidth runs even when the cell
                    ' is blank; only the empty string is kept in that case.
                    b.Append("" & IIf(Len(Trim(AppStartup.ReportSheet.Cells(x, 13).DisplayText)) > 0, AppStartup.FormatAmountToWidth(Trim(AppStartup.ReportSheet.Cells(x, 13).DisplayText), 5), "") & TextHelper.LineEnd())
                    b.Append(TextHelper.LineEnd() & "")

                    ' Column 9 is written at width 7. It becomes an empty field when it is blank,
                    ' or when column 11 equals StringDecoder.ReadString(958) and the version is
                    ' 2009 or lower.
                    If Len(AppStartup.ReportSheet.Cells(x, 9).DisplayText.ToString().Trim) > 0 Then
                        If AppStartup.ReportSheet.Cells(x, 11).DisplayText.ToString().Trim = StringDecoder.ReadString(958) Then
                            If CDbl(AppStartup.VersionText) > 2009 Then
                                b.Append((AppStartup.FormatAmountToWidth(AppStartup.ReportSheet.Cells(x, 9).DisplayText.ToString().Trim, 7)) & TextHelper.LineEnd())
                            Else
                                b.Append(TextHelper.LineEnd() & "")
                            End If
                        Else
                            b.Append((AppStartup.FormatAmountToWidth(AppStartup.ReportSheet.Cells(x, 9).DisplayText.ToString().Trim, 7)) & TextHelper.LineEnd())
                        End If
                    Else
                        b.Append(TextHelper.LineEnd() & "")
                    End If

                    ' LicenseKey is True only while every row so far has had the matching flag.
                    ' One non-matching row forces it False for all later rows through swft.
                    If AppStartup.ReportSheet.Cells(x, 11).DisplayText.ToString().Trim = StringDecoder.ReadString(958) Then
                        If swft = 1 Then
                            AppStartup.LicenseKey = False
                        Else
                            AppStartup.LicenseKey = True
                        End If
                    Else
                        swft = 1
                        AppStartup.LicenseKey = False
                    End If
                    b.Append(TextHelper.LineEnd() & "")
                    ' CDate parses the display text with the current culture. An unparsable date
                    ' throws and the method returns Nothing. The formatted date is also passed to
                    ' BuildExcelReport.
                    Dim dateasstring As String = CDate(AppStartup.ReportSheet.Cells(x, 10).DisplayText).ToString(StringDecoder.ReadString(83842))
                    ' Three substrings are removed in turn from the formatted date before it is
                    ' written.
                    b.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(dateasstring, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.LineEnd())
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    ' Above 2012 this field is empty. Otherwise it holds one of two fixed strings,
                    ' chosen by whether the deductor type code from DataSheet cell (15, 1) is one
                    ' of eight listed values. GetDeductorTypeCode may be called up to eight times
                    ' for this check.
                    If CDbl(AppStartup.VersionText) > 2012 Then
                        b.Append(TextHelper.LineEnd() & "")
                    ElseIf Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34644) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34677) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34671) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34686) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34823) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34826) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(59294) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(955) Then
                        b.Append(StringDecoder.ReadString(59297) & TextHelper.LineEnd())
                    Else
                        b.Append(StringDecoder.ReadString(59304) & TextHelper.LineEnd())
                    End If
                    ' Amounts are formatted to two decimals with a leading zero, no parentheses
                    ' and no grouping; for example "1234.5" becomes "1234.50". Non-numeric text
                    ' throws. Column 6 is skipped here and written near the end only for version
                    ' 2012 and above.
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 1).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 2).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 3).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 4).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())

                    b.Append(TextHelper.LineEnd() & "")
                    ' A blank cell becomes StringDecoder.ReadString(21330) for columns 23, 19, 22
                    ' and 20, and 0 for columns 17, 18 and 21, before formatting.
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 23).DisplayText) = "", StringDecoder.ReadString(21330), Trim(AppStartup.ReportSheet.Cells(x, 23).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 17).DisplayText) = "", 0, Trim(AppStartup.ReportSheet.Cells(x, 17).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 18).DisplayText) = "", 0, Trim(AppStartup.ReportSheet.Cells(x, 18).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 19).DisplayText) = "", StringDecoder.ReadString(21330), Trim(AppStartup.ReportSheet.Cells(x, 19).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 22).DisplayText) = "", StringDecoder.ReadString(21330), Trim(AppStartup.ReportSheet.Cells(x, 22).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 20).DisplayText) = "", StringDecoder.ReadString(21330), Trim(AppStartup.ReportSheet.Cells(x, 20).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 21).DisplayText) = "", 0, Trim(AppStartup.ReportSheet.Cells(x, 21).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    ' For rows flagged with StringDecoder.ReadString(955), a blank column 8 is
                    ' filled in the worksheet itself. The read of column 8 a few steps later
                    ' therefore sees the filled value.
                    If UCase(Trim(AppStartup.ReportSheet.Cells(x, 11).DisplayText)) = StringDecoder.ReadString(955) Then
                        If Trim(AppStartup.ReportSheet.Cells(x, 8).DisplayText) = "" Then AppStartup.ReportSheet.Cells(x, 8).SetValue(StringDecoder.ReadString(21330))
                    End If

                    ' For the listed deductor types this field is empty when the flag matches or
                    ' the version is above 2012, and otherwise holds column 8. Other types get
                    ' column 8 below 2013 and an empty field from 2013 on.
                    If Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34644) Or
                       Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34677) Or
                       Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34671) Or
                       Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34686) Or
                       Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34823) Or
                       Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34826) Or
                       Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(59294) Or
                       Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(955) Then
                        If AppStartup.ReportSheet.Cells(x, 11).DisplayText.ToUpper = StringDecoder.ReadString(958) Then
                            b.Append(TextHelper.LineEnd() & "")
                        ElseIf CDbl(AppStartup.VersionText) > 2012 Then
                            b.Append(TextHelper.LineEnd() & "")
                        Else
                            ' Column 8 is kept as text when column 13 has more than one character,
                            ' and otherwise passed through Val. For example "007" becomes "7" and
                            ' a blank becomes "0".
                            b.Append(IIf(Len(Trim(AppStartup.ReportSheet.Cells(x, 13).DisplayText)) > 1, Trim(AppStartup.ReportSheet.Cells(x, 8).DisplayText), CStr(Val(Trim(AppStartup.ReportSheet.Cells(x, 8).DisplayText)))) & TextHelper.LineEnd())
                        End If
                    ElseIf CDbl(AppStartup.VersionText) < 2013 Then
                        b.Append(IIf(Len(Trim(AppStartup.ReportSheet.Cells(x, 13).DisplayText)) > 1, Trim(AppStartup.ReportSheet.Cells(x, 8).DisplayText), CStr(Val(Trim(AppStartup.ReportSheet.Cells(x, 8).DisplayText)))) & TextHelper.LineEnd())
                    Else
                        b.Append(TextHelper.LineEnd() & "")
                    End If

                    ' Trimmed flag and column 14 values.
                    b.Append(AppStartup.ReportSheet.Cells(x, 11).DisplayText.Trim & TextHelper.LineEnd())
                    b.Append(AppStartup.ReportSheet.Cells(x, 14).DisplayText.Trim & TextHelper.LineEnd())
                    ' Tail by version. Below 2012 it writes two empty fields. At exactly 2012 it
                    ' writes the column 6 amount and an empty field. Above 2012 it writes the
                    ' column 6 amount, then either an empty field for flagged rows or column 15,
                    ' which defaults to 200 when blank. Each path ends with Environment.NewLine
                    ' after the last line end.
                    If CDbl(AppStartup.VersionText) < 2012 Then
                        b.Append(TextHelper.LineEnd() & "")
                        b.Append(TextHelper.LineEnd() & Environment.NewLine)
                    ElseIf CDbl(AppStartup.VersionText) = 2012 Then
                        b.Append(FormatNumber(IIf(AppStartup.ReportSheet.Cells(x, 6).DisplayText = "", 0, AppStartup.ReportSheet.Cells(x, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                        b.Append(TextHelper.LineEnd() & Environment.NewLine)
                    ElseIf CDbl(AppStartup.VersionText) > 2012 Then
                        b.Append(FormatNumber(IIf(AppStartup.ReportSheet.Cells(x, 6).DisplayText = "", 0, AppStartup.ReportSheet.Cells(x, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                        If UCase(Trim(AppStartup.ReportSheet.Cells(x, 11).DisplayText)) = StringDecoder.ReadString(958) Then
                            b.Append(TextHelper.LineEnd() & Environment.NewLine)
                        Else
                            b.Append(IIf(AppStartup.ReportSheet.Cells(x, 15).DisplayText = "", 200, AppStartup.ReportSheet.Cells(x, 15).DisplayText) & TextHelper.LineEnd() & Environment.NewLine)
                        End If
                    End If

                    ' Once any row has a non-blank column 29, boolCreated stays True for the rest
                    ' of this call and any later one.
                    If boolCreated = False Then
                        If Not AppStartup.ReportSheet.Cells(x, 29).DisplayText = "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If
                    ' CInt on column 0 throws for non-numeric text, which sends control to the
                    ' Catch.
                    b.Append(BuildExcelReport(CInt(AppStartup.ReportSheet.Cells(x, 0).DisplayText), StringDecoder.ReadString(45674), CInt(RowCounter.RecordNumber), countpageN & TextHelper.LineEnd(), tblCreated, _isConsolidated, dateasstring))
                    RowCounter.RecordNumber = RowCounter.RecordNumber
                    ' Returns Nothing and drops all text built so far, including earlier rows.
                    If tblCreated = True Then
                        MsgBox(StringDecoder.ReadString(84987))
                        Exit Function
                    End If
                Next
            Else
                ' A last row index of 2 means no data row exists at index 3, and the method
                ' returns Nothing.
                If totRows = 2 Then
                    Exit Function
                End If
                tnc = CInt(TotalNochallan())

                For x = 3 To totRows

                    ' The serial is incremented before the check, so exactly tnc rows are written
                    ' when enough rows exist. Example: tnc = 2 and totRows = 10 writes rows 3 and
                    ' 4 and exits at row 5.
                    countpageN = countpageN + 1
                    If countpageN > tnc Then
                        Exit For
                    End If

                    b.Append(RowCounter.RecordNumber & TextHelper.LineEnd())
                    b.Append(StringDecoder.ReadString(927) & TextHelper.LineEnd())
                    b.Append(StringDecoder.ReadString(45674) & TextHelper.LineEnd())
                    _salaryRevisionText = countpageN & TextHelper.LineEnd()
                    b.Append(countpageN & TextHelper.LineEnd())
                    ' Same last-challan rule as the first branch, but the normal value comes from
                    ' column 17 because the fields sit one column to the right.
                    If CDbl(AppStartup.VersionText) > 2012 And countpageN = tnc Then
                        nilRecordTotal = GetTotalDeducteeWithNilRecord(countpageN)
                        b.Append(nilRecordTotal & TextHelper.LineEnd())
                        Val(Replace(nilRecordTotal, StringDecoder.ReadString(206), ""))
                    Else
                        b.Append((AppStartup.ReportSheet.Cells(x, 17).DisplayText) & TextHelper.LineEnd())
                    End If
                    b.Append(StringDecoder.ReadString(955) & TextHelper.LineEnd())
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    ' Column 13 is padded with PreAddZero here, while column 14 below still uses
                    ' FormatAmountToWidth.
                    If Len(Trim(AppStartup.ReportSheet.Cells(x, 13).DisplayText)) > 0 Then
                        b.Append((PreAddZero(Trim(AppStartup.ReportSheet.Cells(x, 13).DisplayText), 5)) & TextHelper.LineEnd())
                    Else
                        b.Append(TextHelper.LineEnd() & "")
                    End If
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append("" & IIf(Len(Trim(AppStartup.ReportSheet.Cells(x, 14).DisplayText)) > 0, AppStartup.FormatAmountToWidth(Trim(AppStartup.ReportSheet.Cells(x, 14).DisplayText), 5), "") & TextHelper.LineEnd())
                    b.Append(TextHelper.LineEnd() & "")

                    ' Amount in column 10, flag in column 12 and date in column 11, each one
                    ' column right of the first branch.
                    If Len(AppStartup.ReportSheet.Cells(x, 10).DisplayText.ToString().Trim) > 0 Then
                        If AppStartup.ReportSheet.Cells(x, 12).DisplayText.ToString().Trim = StringDecoder.ReadString(958) Then
                            If CDbl(AppStartup.VersionText) > 2009 Then
                                b.Append((PreAddZero(AppStartup.ReportSheet.Cells(x, 10).DisplayText.ToString().Trim, 7)) & TextHelper.LineEnd())
                            Else
                                b.Append(TextHelper.LineEnd() & "")
                            End If
                        Else
                            b.Append((PreAddZero(AppStartup.ReportSheet.Cells(x, 10).DisplayText.ToString().Trim, 7)) & TextHelper.LineEnd())
                        End If
                    Else
                        b.Append(TextHelper.LineEnd() & "")
                    End If

                    ' The same LicenseKey rule as the first branch, using the shifted flag column.
                    If AppStartup.ReportSheet.Cells(x, 12).DisplayText.ToString().Trim = StringDecoder.ReadString(958) Then
                        If swft = 1 Then
                            AppStartup.LicenseKey = False
                        Else
                            AppStartup.LicenseKey = True
                        End If
                    Else
                        swft = 1
                        AppStartup.LicenseKey = False
                    End If
                    b.Append(TextHelper.LineEnd() & "")
                    Dim dateasstring As String = CDate(AppStartup.ReportSheet.Cells(x, 11).DisplayText).ToString(StringDecoder.ReadString(83842))
                    b.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(dateasstring, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.LineEnd())
                    b.Append(TextHelper.LineEnd() & "")
                    b.Append(TextHelper.LineEnd() & "")
                    ' Up to 2012 this field is the section code from getSectionCode on column 1,
                    ' not a deductor type string.
                    If CDbl(AppStartup.VersionText) > 2012 Then
                        b.Append(TextHelper.LineEnd() & "")
                    Else
                        b.Append(Trim(Me.getSectionCode(AppStartup.ReportSheet.Cells(x, 1).DisplayText)) & TextHelper.LineEnd())
                    End If
                    ' Amounts from columns 2 to 6 and 8, with the same formatting and failure on
                    ' non-numeric text as the first branch.
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 2).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 3).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 4).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(Trim(AppStartup.ReportSheet.Cells(x, 8).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())

                    b.Append(TextHelper.LineEnd() & "")
                    ' A blank cell becomes StringDecoder.ReadString(21330) for columns 24, 20, 23
                    ' and 21, and 0 for columns 18, 19 and 22.
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 24).DisplayText) = "", StringDecoder.ReadString(21330), Trim(AppStartup.ReportSheet.Cells(x, 24).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 18).DisplayText) = "", 0, Trim(AppStartup.ReportSheet.Cells(x, 18).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 19).DisplayText) = "", 0, Trim(AppStartup.ReportSheet.Cells(x, 19).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 20).DisplayText) = "", StringDecoder.ReadString(21330), Trim(AppStartup.ReportSheet.Cells(x, 20).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 23).DisplayText) = "", StringDecoder.ReadString(21330), Trim(AppStartup.ReportSheet.Cells(x, 23).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 21).DisplayText) = "", StringDecoder.ReadString(21330), Trim(AppStartup.ReportSheet.Cells(x, 21).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    b.Append(FormatNumber(IIf(Trim(AppStartup.ReportSheet.Cells(x, 22).DisplayText) = "", 0, Trim(AppStartup.ReportSheet.Cells(x, 22).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                    ' This field reads strDeductorSrNo from _panRecords at index x - 1, so
                    ' _panRecords must hold an entry for every processed row index minus one. From
                    ' 2013 on the field is empty.
                    If CDbl(AppStartup.VersionText) < 2013 Then
                        If Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34644) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34677) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34671) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34686) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34823) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34826) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(59294) Or
                           Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(955) Then
                            If AppStartup.ReportSheet.Cells(x, 12).DisplayText.ToUpper = StringDecoder.ReadString(958) Then
                                b.Append(TextHelper.LineEnd() & "")
                            Else
                                b.Append(IIf(Len(Trim(AppStartup.ReportSheet.Cells(x, 14).DisplayText)) > 1, _panRecords(x - 1).strDeductorSrNo, CStr(Val(_panRecords(x - 1).strDeductorSrNo))) & TextHelper.LineEnd())
                            End If
                        Else
                            b.Append(IIf(Len(Trim(AppStartup.ReportSheet.Cells(x, 14).DisplayText)) > 1, _panRecords(x - 1).strDeductorSrNo, CStr(Val(_panRecords(x - 1).strDeductorSrNo))) & TextHelper.LineEnd())
                        End If
                    Else
                        b.Append(TextHelper.LineEnd() & "")
                    End If

                    ' Trimmed flag and column 15 values.
                    b.Append(AppStartup.ReportSheet.Cells(x, 12).DisplayText.Trim & TextHelper.LineEnd())
                    b.Append(AppStartup.ReportSheet.Cells(x, 15).DisplayText.Trim & TextHelper.LineEnd())
                    ' Same version-dependent tail as the first branch, using column 7 for the
                    ' amount and column 16 for the value that defaults to 200.
                    If CDbl(AppStartup.VersionText) < 2012 Then
                        b.Append(TextHelper.LineEnd() & "")
                        b.Append(TextHelper.LineEnd() & Environment.NewLine)
                    ElseIf CDbl(AppStartup.VersionText) = 2012 Then
                        b.Append(FormatNumber(IIf(AppStartup.ReportSheet.Cells(x, 7).DisplayText = "", 0, AppStartup.ReportSheet.Cells(x, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                        b.Append(TextHelper.LineEnd() & Environment.NewLine)
                    ElseIf CDbl(AppStartup.VersionText) > 2012 Then
                        b.Append(FormatNumber(IIf(AppStartup.ReportSheet.Cells(x, 7).DisplayText = "", 0, AppStartup.ReportSheet.Cells(x, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.LineEnd())
                        If UCase(Trim(AppStartup.ReportSheet.Cells(x, 12).DisplayText)) = StringDecoder.ReadString(958) Then
                            b.Append(TextHelper.LineEnd() & Environment.NewLine)
                        Else
                            b.Append(IIf(AppStartup.ReportSheet.Cells(x, 16).DisplayText.ToString() = "", 200, AppStartup.ReportSheet.Cells(x, 16).DisplayText) & TextHelper.LineEnd() & Environment.NewLine)
                        End If
                    End If

                    ' The builder is chosen by DownloadUrl. If none of the three strings matches,
                    ' the row fields are kept but no detail block is appended.
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                        b.Append(BuildReportText2(CInt(AppStartup.ReportSheet.Cells(x, 0).DisplayText), StringDecoder.ReadString(45674), RowCounter.RecordNumber, countpageN & TextHelper.LineEnd(), tblCreated, _isConsolidated))
                    ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                        b.Append(BuildReport2(CInt(AppStartup.ReportSheet.Cells(x, 0).DisplayText), StringDecoder.ReadString(45674), RowCounter.RecordNumber, countpageN & TextHelper.LineEnd(), tblCreated, _isConsolidated))
                    ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                        b.Append(BuildReport(CInt(AppStartup.ReportSheet.Cells(x, 0).DisplayText), StringDecoder.ReadString(45674), CInt(RowCounter.RecordNumber), countpageN & TextHelper.LineEnd(), tblCreated, _isConsolidated))
                    End If
                    RowCounter.RecordNumber = RowCounter.RecordNumber
                    If tblCreated = True Then
                        MsgBox(StringDecoder.ReadString(84987))
                        Exit Function
                    End If
                Next
            End If
            ' Reached only when the active loop finishes without an early exit.
            CreateChallanDetails = b.ToString
        Catch ex As Exception
            ' After the message the function returns Nothing, since no result was assigned.
            MsgBox(ex.Message)
        End Try
    End Function

#End Region

End Class
