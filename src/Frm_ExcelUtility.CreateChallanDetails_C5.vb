' Builds one delimited text line per challan row for each distinct section value and hands each
' line to LicenseValidator.LogWriter. Rows come from two DataViews: one over _sourceTable yields
' the distinct section values, and one over _dataTable is re-filtered for each of them. Each field
' is stored on _currentDeductee before it is appended, so fields read later in the same row see
' those values. RowCounter.RecordNumber, _recordCounter and AppStartup.LicenseKey persist between
' rows and between calls. Any exception ends the run and shows its message.
Imports System.Runtime.InteropServices
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' AccYear only decides whether the DeductionMode field is filled: 2010 writes the row's mode
    ''' column, while 2009 or earlier leaves it empty.
    ''' </summary>
    Public Function CreateChallanDetails_C5(ByVal AccYear As Integer) As String

        Try

            ' Publishes the named worksheet through AppStartup.ReportSheet so that code outside
            ' this method can reach it.
            AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29510))

            Dim gTmpMaxRowIndex As Integer = AppStartup.ReportSheet.GetDataRange.BottomRowIndex


            Dim FSO As Scripting.FileSystemObject = New Scripting.FileSystemObject

            Dim dv As DataView = New DataView(_sourceTable)
            Dim dv_Ch As DataView = New DataView(_dataTable)

            dv.RowFilter = StringDecoder.ReadString(83166)
            dv.Sort = StringDecoder.ReadString(59623)
            dv_Ch.RowFilter = StringDecoder.ReadString(84626)


            ' ToTable(True, column) keeps one row per distinct value of that column, in dv's sort
            ' order. Each section value is therefore processed once, however many source rows
            ' share it.
            Dim dtSect As DataTable = dv.ToTable(True, StringDecoder.ReadString(58298))

            Dim gstrline As String = ""


            Dim sbExcel As StringBuilder = New StringBuilder
            For Each dr1 As DataRow In dtSect.Rows
                ' The section value is appended to the filter text as it is, with no quoting added
                ' here, so its text becomes part of the filter expression.
                dv_Ch.RowFilter = StringDecoder.ReadString(36481) & dr1(StringDecoder.ReadString(58298))
                ' ToTable(True) drops rows that match in every column, so exact duplicate challan
                ' rows produce a single line.
                For Each dr As DataRow In dv_Ch.ToTable(True).Rows


                    ' Each field below is followed by the delimiter from TextHelper.DoubleQuote(),
                    ' so the field order in this block is the column order of the output line.
                    gstrline = ""

                    ' The serial number carries on from the last call rather than restarting. If
                    ' RecordNumber is 5 on entry, the first line written gets serial "6".
                    RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                    _currentDeductee.SerialNo = CStr(RowCounter.RecordNumber)
                    gstrline = gstrline & _currentDeductee.SerialNo & TextHelper.DoubleQuote()

                    _currentDeductee.LineType = StringDecoder.ReadString(927)
                    gstrline = gstrline & _currentDeductee.LineType & TextHelper.DoubleQuote()

                    ' _totalAmount is not changed inside the loop, so every line of one call
                    ' carries the same total.
                    _currentDeductee.ChallanTotal = CStr(_totalAmount)
                    gstrline = gstrline & _currentDeductee.ChallanTotal & TextHelper.DoubleQuote()

                    _currentDeductee.BsrCode = CStr(dr(StringDecoder.ReadString(24119)))
                    gstrline = gstrline & _currentDeductee.BsrCode & TextHelper.DoubleQuote()

                    ' Val reads the leading number from the column text. For example, "0510308"
                    ' becomes 510308, and an empty value gives 0.
                    _currentDeductee.MatchCount = CStr(CountMatchingRows(Val(dr(StringDecoder.ReadString(24119)))))
                    gstrline = gstrline & _currentDeductee.MatchCount & TextHelper.DoubleQuote()

                    ' Prefixing "" turns a DBNull column into an empty string, and Val of empty
                    ' text is 0, so a missing amount selects the second flag.
                    If Val("" & dr(StringDecoder.ReadString(52835))) > 0 Then
                        _currentDeductee.AmountFlag = StringDecoder.ReadString(955)
                    Else
                        _currentDeductee.AmountFlag = StringDecoder.ReadString(958)
                    End If
                    gstrline = gstrline & _currentDeductee.AmountFlag & TextHelper.DoubleQuote()

                    _currentDeductee.Blank01 = ""
                    gstrline = gstrline & _currentDeductee.Blank01 & TextHelper.DoubleQuote()
                    _currentDeductee.Blank02 = ""
                    gstrline = gstrline & _currentDeductee.Blank02 & TextHelper.DoubleQuote()
                    _currentDeductee.Blank03 = ""
                    gstrline = gstrline & _currentDeductee.Blank03 & TextHelper.DoubleQuote()
                    _currentDeductee.Blank04 = ""
                    gstrline = gstrline & _currentDeductee.Blank04 & TextHelper.DoubleQuote()

                    ' TaxValue is filled only when the amount is non-zero and both trimmed columns
                    ' 53034 and 53500 are non-blank. Every other combination writes an empty
                    ' field.
                    If Val("" & dr(StringDecoder.ReadString(52835))) = 0 Then
                        _currentDeductee.TaxValue = ""
                    ElseIf Len(Trim("" & dr(StringDecoder.ReadString(53034)))) > 0 And Trim("" & dr(StringDecoder.ReadString(53500))) = "" Then
                        _currentDeductee.TaxValue = ""
                    ElseIf Len(Trim("" & dr(StringDecoder.ReadString(53034)))) > 0 And Len(Trim("" & dr(StringDecoder.ReadString(53500)))) > 0 Then
                        _currentDeductee.TaxValue = Trim("" & dr(StringDecoder.ReadString(53034)))
                    Else
                        _currentDeductee.TaxValue = ""
                    End If
                    gstrline = gstrline & _currentDeductee.TaxValue & TextHelper.DoubleQuote()

                    ' When column 52973 holds the ReadString(958) value, LicenseKey becomes
                    ' "False" only if _recordCounter is 1, otherwise "True". Any other value
                    ' resets the counter to 1.
                    If ("" & dr(StringDecoder.ReadString(52973))) = StringDecoder.ReadString(958) Then

                        If _recordCounter = 1 Then
                            AppStartup.LicenseKey = CStr(False)
                        Else
                            AppStartup.LicenseKey = CStr(True)
                        End If

                    Else

                        _recordCounter = 1
                        AppStartup.LicenseKey = CStr(False)

                    End If

                    ' For the two listed work item codes, SubmitValue is not assigned here. The
                    ' field written then carries whatever _currentDeductee.SubmitValue already
                    ' held.
                    If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                        _currentDeductee.TaxValue = ""
                    Else
                        _currentDeductee.SubmitValue = ""
                    End If
                    gstrline = gstrline & _currentDeductee.SubmitValue & TextHelper.DoubleQuote()

                    ' A non-blank column 53034 always gives an empty ChallanValue. Otherwise, in
                    ' the first two branches, the trimmed column 53578 is used only when column
                    ' 53500 is non-blank.
                    If ("" & dr(StringDecoder.ReadString(52973))) = StringDecoder.ReadString(955) Then
                        If Len(Trim("" & dr(StringDecoder.ReadString(53034)))) > 0 Then
                            _currentDeductee.ChallanValue = ""
                        ElseIf Len(Trim("" & dr(StringDecoder.ReadString(53500)))) > 0 Then
                            _currentDeductee.ChallanValue = Trim("" & dr(StringDecoder.ReadString(53578)))
                        ElseIf Trim("" & dr(StringDecoder.ReadString(53578))) = "" And Trim("" & dr(StringDecoder.ReadString(53500))) = "" Then
                            _currentDeductee.ChallanValue = ""
                        Else
                            _currentDeductee.ChallanValue = ""
                        End If
                    ElseIf AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                        If Len(Trim("" & dr(StringDecoder.ReadString(53034)))) > 0 Then
                            _currentDeductee.ChallanValue = ""
                        ElseIf Len(Trim("" & dr(StringDecoder.ReadString(53500)))) > 0 Then
                            _currentDeductee.ChallanValue = Trim("" & dr(StringDecoder.ReadString(53578)))
                        ElseIf Trim("" & dr(StringDecoder.ReadString(53578))) = "" And Trim("" & dr(StringDecoder.ReadString(53500))) = "" Then
                            _currentDeductee.ChallanValue = ""
                        Else
                            _currentDeductee.ChallanValue = ""
                        End If
                    Else
                        ' This test uses the untrimmed length, so a value of only spaces counts as
                        ' present. IIf also evaluates both of its arguments before choosing one.
                        _currentDeductee.ChallanValue = IIf(Len("" & dr(StringDecoder.ReadString(53061))) > 0, "" & dr(StringDecoder.ReadString(53578)), "")
                    End If
                    gstrline = gstrline & _currentDeductee.ChallanValue & TextHelper.DoubleQuote()

                    If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                        _currentDeductee.Blank05 = ""
                    Else
                        _currentDeductee.Blank05 = ""
                    End If
                    gstrline = gstrline & _currentDeductee.Blank05 & TextHelper.DoubleQuote()

                    ' Both branches apply the same test: RefNo is column 53500 passed through
                    ' FormatAmountToWidth with width 7 only when both 53500 and 53034 are
                    ' non-blank.
                    If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then

                        If Len(Trim("" & dr(StringDecoder.ReadString(53500)))) > 0 And Len(Trim("" & dr(StringDecoder.ReadString(53034)))) > 0 Then
                            _currentDeductee.RefNo = AppStartup.FormatAmountToWidth("" & dr(StringDecoder.ReadString(53500)), 7)
                        Else
                            _currentDeductee.RefNo = ""
                        End If

                    ElseIf Len(Trim("" & dr(StringDecoder.ReadString(53500)))) > 0 And Len(Trim("" & dr(StringDecoder.ReadString(53034)))) > 0 Then
                        _currentDeductee.RefNo = AppStartup.FormatAmountToWidth("" & dr(StringDecoder.ReadString(53500)), 7)
                    Else
                        _currentDeductee.RefNo = ""
                    End If
                    gstrline = gstrline & _currentDeductee.RefNo & TextHelper.DoubleQuote()

                    _currentDeductee.Blank06 = ""
                    gstrline = gstrline & _currentDeductee.Blank06 & TextHelper.DoubleQuote()

                    ' CDate throws on blank or unparseable date text, which aborts the whole run
                    ' through the Catch block.
                    _currentDeductee.ChallanDateKey = FormatDateKey(CDate("" & dr(StringDecoder.ReadString(53523))))
                    gstrline = gstrline & _currentDeductee.ChallanDateKey & TextHelper.DoubleQuote()

                    _currentDeductee.Blank07 = ""
                    gstrline = gstrline & _currentDeductee.Blank07 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank08 = ""
                    gstrline = gstrline & _currentDeductee.Blank08 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank09 = ""
                    gstrline = gstrline & _currentDeductee.Blank09 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank10 = ""
                    gstrline = gstrline & _currentDeductee.Blank10 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank11 = ""
                    gstrline = gstrline & _currentDeductee.Blank11 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank12 = ""
                    gstrline = gstrline & _currentDeductee.Blank12 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank13 = ""
                    gstrline = gstrline & _currentDeductee.Blank13 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank14 = ""
                    gstrline = gstrline & _currentDeductee.Blank14 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank15 = ""
                    gstrline = gstrline & _currentDeductee.Blank15 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank16 = ""
                    gstrline = gstrline & _currentDeductee.Blank16 & TextHelper.DoubleQuote()


                    ' This formats to two decimals with a leading zero, a minus sign rather than
                    ' parentheses, and no digit grouping. For example, 1234.5 becomes "1234.50"
                    ' and 0.5 becomes "0.50".
                    _currentDeductee.TaxAmount = FormatNumber(Val("" & dr(StringDecoder.ReadString(53457))), 2, TriState.True, TriState.False, TriState.False)
                    gstrline = gstrline & _currentDeductee.TaxAmount & TextHelper.DoubleQuote()

                    _currentDeductee.Blank17 = ""
                    gstrline = gstrline & _currentDeductee.Blank17 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank18 = ""
                    gstrline = gstrline & _currentDeductee.Blank18 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank19 = ""
                    gstrline = gstrline & _currentDeductee.Blank19 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank20 = ""
                    gstrline = gstrline & _currentDeductee.Blank20 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank21 = ""
                    gstrline = gstrline & _currentDeductee.Blank21 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank22 = ""
                    gstrline = gstrline & _currentDeductee.Blank22 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank23 = ""
                    gstrline = gstrline & _currentDeductee.Blank23 & TextHelper.DoubleQuote()

                    _currentDeductee.Blank24 = ""
                    gstrline = gstrline & _currentDeductee.Blank24 & TextHelper.DoubleQuote()


                    If AccYear > 2009 Then
                        _currentDeductee.DeductionMode = "" & dr(StringDecoder.ReadString(52973))
                    Else
                        _currentDeductee.DeductionMode = ""
                    End If
                    gstrline = gstrline & _currentDeductee.DeductionMode & TextHelper.DoubleQuote()

                    _currentDeductee.Blank25 = ""
                    gstrline = gstrline & _currentDeductee.Blank25 & TextHelper.DoubleQuote()
                    ' xplaceHidetxt runs over the whole line twice, once after each trailing
                    ' separator, and the newline is added only after the second pass.
                    _currentDeductee.Separator1 = "" & TextHelper.DoubleQuote()
                    gstrline = xplaceHidetxt(gstrline & _currentDeductee.Separator1)
                    _currentDeductee.Separator2 = "" & TextHelper.DoubleQuote()
                    gstrline = xplaceHidetxt(gstrline & _currentDeductee.Separator2) & Environment.NewLine

                    sbExcel.Append(gstrline)
                    ' LogWriter receives the builder after this row's line is appended. The
                    ' builder is emptied before the next row, so each row's line is written by
                    ' itself.
                    LicenseValidator.LogWriter.Write(sbExcel)
                    ' CDbl throws if the BSR column or the BsrCode copied from it is not numeric,
                    ' and the Catch block then stops processing.
                    sbExcel.Append(BuildReport(CDbl(dr(StringDecoder.ReadString(24119))), CDbl(_currentDeductee.BsrCode)))

                    sbExcel.Clear()

                Next
            Next

            ' The result is whatever the builder holds once the loops end. If no section or row
            ' matched, that is an empty string.
            CreateChallanDetails_C5 = sbExcel.ToString

        Catch ex As Exception
            ' After an exception the message box is shown and the function returns without
            ' assigning a result, so the caller gets Nothing.
            MsgBox(ex.Message)
        End Try
    End Function

End Class
