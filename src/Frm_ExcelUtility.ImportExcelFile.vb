' Imports a delimited text file into the spreadsheet held by SpreadsheetControl1 and then hands
' the result to FillExcelSheet. ImportExcelFile gets the file path and a batch size, then reads
' the file line by line. Header ("CD") and detail ("DT") lines fill the _validationResult and
' _reportSettings fields. Each "B" line adds an entry to _errorRecords and writes one row of
' AppStartup.ReportSheet, and each "DD" line writes one row of AppStartup.SummarySheet using the
' most recent B entry. Every worksheet write happens inside one BeginUpdate/EndUpdate batch, and
' the batchOpen flag makes sure that batch is closed exactly once.
Imports System.IO
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads fields by position, so the order of lines matters. A DD line needs at least one B line
    ''' before it, because it reads _errorRecords(_recordIndex - 1). _recordIndex is never reset in
    ''' this method, so B entries keep growing from whatever index it holds on entry. Any exception
    ''' stops the import at that line, and the rows already written stay in the sheets.
    ''' </summary>
    Private Sub ImportExcelFile()
        ' Row index of the next SummarySheet row. Cells(row, col) is zero-based, so the first DD
        ' line goes to row index 2, and the value goes up by one after each DD line.
        Dim Rowid As Double = 2
        ' Declared outside the Try so that Finally can close the reader on every path, including
        ' the Exit Sub returns.
        Dim objReader001 As StreamReader = Nothing
        ' True only while the workbook is inside BeginUpdate. Finally checks it so that EndUpdate
        ' runs once, whether the method ends normally, leaves by Exit Sub or throws.
        Dim batchOpen As Boolean = False
        Try
            Dim openFileDialog1 As New OpenFileDialog
            ' Reset at the start of each import.
            _salaryAmount = 0
            ' The open dialog is shown only when no path is stored yet; otherwise the stored path
            ' is reused. If the user cancels, the path stays empty, the StreamReader at the reader
            ' line throws, and the Catch block shows the message.
            If AppStartup.ErrorText = "" Then
                openFileDialog1.Filter = StringDecoder.ReadString(1)

                If openFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    AppStartup.ErrorText = openFileDialog1.FileName
                End If
            End If

            ' Batch size for _batchSize. It is read from the first line of a file under the
            ' application startup folder, and 400000 is the fallback.
            Dim excelCounter As Double
            Try

                If File.Exists(Application.StartupPath & StringDecoder.ReadString(29462)) Then
                    Dim counterReader As New StreamReader(Application.StartupPath & StringDecoder.ReadString(29462))
                    Try
                        ' The line is converted to Double implicitly. Text that is not numeric
                        ' throws, and the outer Catch then sets 400000.
                        excelCounter = counterReader.ReadLine()
                    Finally
                        counterReader.Close()
                        counterReader.Dispose()
                    End Try
                Else
                    ' The file is missing, so it is created for later runs. This run uses 400000
                    ' whatever text is written to the file.
                    Dim counterWriter As New StreamWriter(Application.StartupPath & StringDecoder.ReadString(29462))
                    counterWriter.WriteLine(StringDecoder.ReadString(29497))
                    counterWriter.Close()
                    counterWriter.Dispose()
                    excelCounter = 400000
                End If
            Catch ex As Exception
                ' Any failure to read, convert or create the file falls back to the same 400000.
                excelCounter = 400000
            End Try
            _batchSize = excelCounter

            ' Row index of the last ReportSheet row written. It starts at 2 and goes up before
            ' each write, so the first B line lands on row index 3. DD lines also use it to find
            ' the current B row.
            Dim RR As Double = 2
            objReader001 = New StreamReader(AppStartup.ErrorText)

            ' Logs the start of the read, before any worksheet is touched.
            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
            ' Both sheets are looked up by name in the control's document. A missing name makes
            ' the lookup fail before any line is read.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))

            ' Groups every cell write until the EndUpdate call that follows the loop.
            AppStartup.SourceWorkbook.BeginUpdate()
            batchOpen = True

            While objReader001.EndOfStream = False
                ' Field 1 is the record type: CD, DT, B or DD. Lines of any other type are
                ' skipped, and so is a blank line.
                Dim ScreenArraylist() As String = Split(objReader001.ReadLine(), StringDecoder.ReadString(206), -1, CompareMethod.Text)
                ' A line with fewer than two fields, such as a blank line, has no record type and
                ' is skipped.
                If UBound(ScreenArraylist) < 1 Then Continue While
                ' CD header line. Only _validationResult is set here, and nothing is written to a
                ' sheet.
                If ScreenArraylist(1) = "CD" Then
                    _validationResult.CompanyCode = ScreenArraylist(2)
                    _validationResult.HeaderDate = ScreenArraylist(4)
                    _validationResult.BatchNumber = ScreenArraylist(6)
                    _validationResult.Currency = ScreenArraylist(9)
                    ' The status is one of two values, chosen by whether field 14 is exactly 20
                    ' characters long.
                    If Len(ScreenArraylist(14)) = 20 Then
                        _validationResult.HeaderStatus = StringDecoder.ReadString(214)
                    Else
                        _validationResult.HeaderStatus = StringDecoder.ReadString(223)
                    End If
                    ' A whitespace-only note is stored as an empty string rather than as the
                    ' spaces.
                    If Trim(ScreenArraylist(14)) <> "" Then
                        _validationResult.HeaderNote = ScreenArraylist(14)
                    Else
                        _validationResult.HeaderNote = ""
                    End If

                ElseIf ScreenArraylist(1) = "DT" Then
                    ' DT detail line. Field 4 must equal AppStartup.DownloadUrl, or the whole
                    ' import stops with a message, keeping any rows already written.
                    _reportSettings.RecordMode = ScreenArraylist(4)

                    If _reportSettings.RecordMode <> AppStartup.DownloadUrl Then
                        MsgBox("TAN is Not Matching", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    _reportSettings.AccountCode = ScreenArraylist(12)
                    _reportSettings.AccountName = ScreenArraylist(14)
                    _reportSettings.Department = ScreenArraylist(15)
                    _reportSettings.DetailFullPeriod = ScreenArraylist(16)
                    ' The year is taken from the first four characters of field 16. For example,
                    ' "2018..." gives 2018. It is copied to _deducteeCount, which later controls
                    ' the year-based columns (at least 2017) and the final backfill (above 2012).
                    ' Text that is not numeric makes CInt throw.
                    RowCounter.ReportYear = CInt(Strings.Left(_reportSettings.DetailFullPeriod, 4))
                    _deducteeCount = RowCounter.ReportYear
                    _reportSettings.pdateonchallan = ScreenArraylist(17)
                    _reportSettings.deductionmonth = ScreenArraylist(18)
                    _reportSettings.pcodevalue = ScreenArraylist(19)
                    _reportSettings.naturecode = ScreenArraylist(20)
                    _reportSettings.SerPur = ScreenArraylist(21)
                    _reportSettings.NonSerPur = ScreenArraylist(22)
                    _reportSettings.SerCon = ScreenArraylist(23)
                    _reportSettings.NonSerCon = ScreenArraylist(24)
                    ' Fields 25 and 39 are codes that GetStateName turns into state names.
                    _reportSettings.DetailStateName = GetStateName(ScreenArraylist(25))
                    _reportSettings.TotalTax = ScreenArraylist(26)
                    _reportSettings.InterestTax = ScreenArraylist(27)
                    _reportSettings.othertax = ScreenArraylist(28)
                    _reportSettings.totalTds = ScreenArraylist(29)
                    _reportSettings.TotalChallanBalance = ScreenArraylist(30)
                    _reportSettings.DetailCategory = Trim(UCase(ScreenArraylist(31)))
                    _reportSettings.dateofEarlier = ScreenArraylist(32)
                    _reportSettings.chllanNoEari = ScreenArraylist(33)
                    _reportSettings.ChallanOf = ScreenArraylist(34)
                    _reportSettings.assesscode = ScreenArraylist(35)
                    _reportSettings.PanAreacode = ScreenArraylist(36)
                    _reportSettings.srcofptax = ScreenArraylist(37)
                    _reportSettings.otherSoruce = ScreenArraylist(38)
                    _reportSettings.DetailStateNameAlt = GetStateName(ScreenArraylist(39))
                    _reportSettings.sname = ScreenArraylist(40)
                    _reportSettings.[error] = ScreenArraylist(41)
                    _reportSettings.checker = ScreenArraylist(42)
                    _reportSettings.fillername = ScreenArraylist(43)
                    _reportSettings.DetailReference = ScreenArraylist(47)
                    ' UBound above 59 means index 60 exists, so the seven optional notes in fields
                    ' 54 to 60 are read only from lines that long.
                    If UBound(ScreenArraylist) > 59 Then
                        _reportSettings.DetailExtraA = ScreenArraylist(54)
                        _reportSettings.Note2 = ScreenArraylist(55)
                        _reportSettings.Note3 = ScreenArraylist(56)
                        _reportSettings.Note4 = ScreenArraylist(57)
                        _reportSettings.Note5 = ScreenArraylist(58)
                        _reportSettings.Note6 = ScreenArraylist(59)
                        _reportSettings.Note7 = ScreenArraylist(60)
                    End If
                    ' At least one of fields 7 and 8 must be exactly 15 characters, or the import
                    ' stops with a message.
                    If Not (Len(ScreenArraylist(7)) = 15 Or Len(ScreenArraylist(8)) = 15) Then
                        MsgBox("challan value should be 15 character", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    _reportSettings.DetailStartText = ScreenArraylist(7)
                    _reportSettings.DetailEndText = ScreenArraylist(8)
                    ' Val reads the leading number and ignores the rest. For example, "1250.50abc"
                    ' gives 1250.5, and an empty field gives 0.
                    _reportSettings.AmountValue = Val(ScreenArraylist(13))
                    _reportSettings.TotalChallanBalance = ScreenArraylist(30)
                    _reportSettings.DetailNote = ScreenArraylist(45)

                ElseIf ScreenArraylist(1) = "B" Then
                    ' B line. Each one adds an _errorRecords entry and writes one ReportSheet row.
                    ' Fields up to index 37 are read without a length check, so a shorter line
                    ' throws and ends the import.
                    AppStartup.ShowWaitMessage("")
                    ' Grows the array to _recordIndex + 1 entries and keeps the earlier ones, so
                    ' the new entry sits at _recordIndex.
                    ReDim Preserve _errorRecords(CInt(_recordIndex))
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(30768) & RR)

                    ' CInt throws on a serial that is not numeric. The DD branch and the final
                    ' backfill match on this value.
                    _errorRecords(_recordIndex).SNo = CInt(ScreenArraylist(3))
                    _errorRecords(_recordIndex).AmountDeductee = ScreenArraylist(11)
                    _errorRecords(_recordIndex).DeducteeCode = ScreenArraylist(13)
                    _errorRecords(_recordIndex).amountCredited = ScreenArraylist(15)
                    If Len(ScreenArraylist(17)) > 0 Then
                        ' Field 17 is taken as ddMMyyyy and rebuilt as dd/MM/yyyy before parsing.
                        ' That text is always read as day, month, year. For example,
                        ' "15032020" becomes "15/03/2020" and then "15-03-2020". Text shorter than
                        ' 8 characters makes Substring throw.
                        _errorRecords(_recordIndex).datepayment = Format(DateTime.ParseExact(ScreenArraylist(17).ToString.Substring(0, 2) & "/" & ScreenArraylist(17).ToString.Substring(2, 2) & "/" & ScreenArraylist(17).ToString.Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd-MM-yyyy")
                    End If

                    _errorRecords(_recordIndex).TotalTaxDeposited = ScreenArraylist(20)
                    _errorRecords(_recordIndex).Surcharge = ScreenArraylist(21)

                    ' Overwritten by every B line, so the value from the last B line in the file
                    ' is the one that remains.
                    _consolCode = ScreenArraylist(22)

                    Dim Ddf1 As Worksheet = AppStartup.ReportSheet
                    ' Moves to the row for this B line. Row indexes 0 to 2 are never written by B
                    ' lines.
                    RR = RR + 1

                    Ddf1.Cells(RR, 0).SetValue(ScreenArraylist(3).ToString())
                    ' The DownloadUrl test picks between two column layouts. Here the amount goes
                    ' to column 26, the code to 27, the date to 28 and the deductee code to 29. P,
                    ' F and M status goes to column 32, and C to column 31.
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                        Ddf1.Cells(RR, 1).SetValue(StringDecoder.ReadString(30862))

                    Else
                        If ScreenArraylist(20).ToString <> "" Then
                            Ddf1.Cells(RR, 1).SetValue(TranslateKey(ScreenArraylist(20).ToString()))
                        Else
                            Ddf1.Cells(RR, 1).SetValue(ScreenArraylist(20).ToString())
                        End If
                    End If


                    ' Field 36 selects where the amount in field 11 goes. The first code, or an
                    ' empty field, puts it in column 13. The second code clears column 13 and
                    ' fills column 14 from field 13, or from field 11 if 13 is empty. Any other
                    ' value writes neither column.
                    If UCase(ScreenArraylist(36).ToString()) = StringDecoder.ReadString(955) Or UCase(ScreenArraylist(36).ToString()) = "" Then
                        Ddf1.Cells(RR, 13).SetValue(ScreenArraylist(11).ToString())
                    ElseIf UCase(ScreenArraylist(36).ToString()) = StringDecoder.ReadString(958) Then
                        Ddf1.Cells(RR, 13).SetValue("")
                        If UCase(ScreenArraylist(13).ToString()) = "" Then
                            Ddf1.Cells(RR, 14).SetValue(ScreenArraylist(11).ToString())
                        Else
                            Ddf1.Cells(RR, 14).SetValue(ScreenArraylist(13).ToString())
                        End If


                    End If

                    ' Same ddMMyyyy conversion as above, written as text in dd-MM-yyyy form to
                    ' column 11.
                    If Len(ScreenArraylist(17)) > 0 Then
                        Ddf1.Cells(RR, 11).SetValue(Format(DateTime.ParseExact(ScreenArraylist(17).ToString.Substring(0, 2) & "/" & ScreenArraylist(17).ToString.Substring(2, 2) & "/" & ScreenArraylist(17).ToString.Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd-MM-yyyy"))
                    Else
                        Ddf1.Cells(RR, 11).SetValue("")
                    End If
                    Ddf1.Cells(RR, 9).SetValue(ScreenArraylist(35).ToString())

                    Ddf1.Cells(RR, 10).SetValue(ScreenArraylist(15).ToString())
                    ' Val stores these as numbers. Columns 8 and 18 both get field 26.
                    Ddf1.Cells(RR, 5).SetValue(Val(ScreenArraylist(24).ToString()))
                    Ddf1.Cells(RR, 18).SetValue(Val(ScreenArraylist(26).ToString()))
                    Ddf1.Cells(RR, 8).SetValue(Val(ScreenArraylist(26).ToString()))
                    Ddf1.Cells(RR, 2).SetValue(Val(ScreenArraylist(21).ToString()))
                    Ddf1.Cells(RR, 3).SetValue(Val(ScreenArraylist(22).ToString()))
                    Ddf1.Cells(RR, 4).SetValue(Val(ScreenArraylist(23).ToString()))
                    Ddf1.Cells(RR, 6).SetValue(Val(ScreenArraylist(25).ToString()))

                    ' Count above 39 means index 39 exists. A line that ends earlier leaves
                    ' columns 7 and 16 untouched.
                    If ScreenArraylist.Count() > 39 Then
                        If Trim(ScreenArraylist(39).ToString()) <> "" Then
                            ' Val keeps only the leading digits, so "2018-19" is stored as 2018.
                            ' An empty field puts the literal text "2019-20" in its place.
                            Ddf1.Cells(RR, 7).SetValue(Val(ScreenArraylist(39).ToString()))
                        Else
                            Ddf1.Cells(RR, 7).SetValue("2019-20")
                        End If

                        If ScreenArraylist.Count() > 40 AndAlso Trim(ScreenArraylist(40).ToString()) <> "" Then
                            Ddf1.Cells(RR, 16).SetValue((ScreenArraylist(40).ToString()))
                        End If
                    End If

                    Ddf1.Cells(RR, 12).SetValue((ScreenArraylist(36).ToString()))
                    Ddf1.Cells(RR, 15).SetValue((ScreenArraylist(37).ToString()))
                    Ddf1.Cells(RR, 21).SetValue(Val(ScreenArraylist(33).ToString()))
                    Ddf1.Cells(RR, 22).SetValue(Val(ScreenArraylist(34).ToString()))
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                        Ddf1.Cells(RR, 25).SetValue(ScreenArraylist(20).ToString())
                        ' IIf evaluates both branches, so field 28 is read even when field 26 is
                        ' used. Field 26 is used when it is positive, otherwise field 28. For
                        ' example, "0" and "500" give 500.
                        Ddf1.Cells(RR, 26).SetValue(IIf(Val(ScreenArraylist(26).ToString()) <= 0, Val(ScreenArraylist(28).ToString()), Val(ScreenArraylist(26).ToString())))
                        Ddf1.Cells(RR, 27).SetValue(ScreenArraylist(15).ToString())
                        If Len(ScreenArraylist(17)) > 0 Then
                            Ddf1.Cells(RR, 28).SetValue(Format(DateTime.ParseExact(ScreenArraylist(17).ToString.Substring(0, 2) & "/" & ScreenArraylist(17).ToString.Substring(2, 2) & "/" & ScreenArraylist(17).ToString.Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd-MM-yyyy"))
                        Else
                            Ddf1.Cells(RR, 28).SetValue("")
                        End If
                        ' Column 29 gets field 11, or field 13 when field 11 is empty.
                        Ddf1.Cells(RR, 29).SetValue(IIf(Len(ScreenArraylist(11).ToString()) > 0, ScreenArraylist(11).ToString(), ScreenArraylist(13).ToString()))
                        Ddf1.Cells(RR, 49).SetValue(ScreenArraylist(4).ToString())
                        ' Field 8 is a status letter, upper-cased, so "p" and "P" match the same
                        ' way.
                        If ScreenArraylist(8).ToString().ToUpper() = "P" Then
                            Ddf1.Cells(RR, 32).SetValue("Provisional")
                            Ddf1.Cells(RR, 32).FillColor = Color.Silver
                        ElseIf ScreenArraylist(8).ToString().ToUpper() = "F" Then
                            Ddf1.Cells(RR, 32).SetValue("Failed")
                            Ddf1.Cells(RR, 32).FillColor = Color.White
                            Ddf1.Cells(RR, 32).Font.Color = Color.Red

                            ' The loop counter is the shared member
                            ' LicenseValidator.TimeoutSeconds, which is left holding 23 after the
                            ' loop. It turns columns 0 to 22 of the row red.
                            For LicenseValidator.TimeoutSeconds = 0 To 22
                                Ddf1.Cells(RR, LicenseValidator.TimeoutSeconds).Font.Color = Color.Red
                            Next
                        ElseIf ScreenArraylist(8).ToString().ToUpper() = "M" Then
                            Ddf1.Cells(RR, 32).SetValue("Modified")
                            Ddf1.Cells(RR, 32).FillColor = Color.Green
                        ElseIf ScreenArraylist(8).ToString().ToUpper() = "C" Then
                            Ddf1.Cells(RR, 31).SetValue("Correction")
                            Ddf1.Cells(RR, 31).FillColor = Color.Silver
                        Else
                            Ddf1.Cells(RR, 31).SetValue("")
                            Ddf1.Cells(RR, 31).FillColor = Color.White
                        End If
                        ' Column 46 gets the numeric value of field 7 minus one. For example, "5"
                        ' gives 4, and an empty field gives -1.
                        Ddf1.Cells(RR, 46).SetValue(Val(ScreenArraylist(7)) - 1)
                        Ddf1.Cells(RR, 47).SetValue(ScreenArraylist(8).ToString().ToUpper())
                        Ddf1.Cells(RR, 33).SetValue(Val(ScreenArraylist(37).ToString()))
                    Else
                        ' In this layout every column is one to the left of the other layout.
                        ' Columns 29 and 31 get the amount source and status that the other layout
                        ' puts in 29 and 32.
                        Ddf1.Cells(RR, 25).SetValue(IIf(Val(ScreenArraylist(26).ToString()) <= 0, Val(ScreenArraylist(28).ToString()), Val(ScreenArraylist(26).ToString())))
                        Ddf1.Cells(RR, 26).SetValue(ScreenArraylist(15).ToString())
                        If Len(ScreenArraylist(17)) > 0 Then
                            Ddf1.Cells(RR, 27).SetValue(Format(DateTime.ParseExact(ScreenArraylist(17).ToString.Substring(0, 2) & "/" & ScreenArraylist(17).ToString.Substring(2, 2) & "/" & ScreenArraylist(17).ToString.Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd-MM-yyyy"))
                        Else
                            Ddf1.Cells(RR, 27).SetValue("")
                        End If
                        Ddf1.Cells(RR, 28).SetValue(IIf(Len(ScreenArraylist(11).ToString()) > 0, ScreenArraylist(11).ToString(), ScreenArraylist(13).ToString()))
                        Ddf1.Cells(RR, 29).SetValue("")
                        Ddf1.Cells(RR, 49).SetValue(ScreenArraylist(4).ToString())
                        If ScreenArraylist(8).ToString().ToUpper() = "P" Then
                            Ddf1.Cells(RR, 31).SetValue("Provisional")
                            Ddf1.Cells(RR, 31).FillColor = Color.Silver
                        ElseIf ScreenArraylist(8).ToString().ToUpper() = "F" Then
                            Ddf1.Cells(RR, 31).SetValue("Failed")
                            Ddf1.Cells(RR, 31).FillColor = Color.White
                            Ddf1.Cells(RR, 31).Font.Color = Color.Red

                            ' Same red-font loop as the other layout, with the same value left in
                            ' the shared counter.
                            For LicenseValidator.TimeoutSeconds = 0 To 22
                                Ddf1.Cells(RR, LicenseValidator.TimeoutSeconds).Font.Color = Color.Red
                            Next
                        ElseIf ScreenArraylist(8).ToString().ToUpper() = "M" Then
                            Ddf1.Cells(RR, 31).SetValue("Modified")
                            Ddf1.Cells(RR, 31).FillColor = Color.Green
                        ElseIf ScreenArraylist(8).ToString().ToUpper() = "C" Then
                            Ddf1.Cells(RR, 31).SetValue("Correction")
                            Ddf1.Cells(RR, 31).FillColor = Color.Silver
                        Else
                            Ddf1.Cells(RR, 31).SetValue("")
                            Ddf1.Cells(RR, 31).FillColor = Color.White
                        End If
                        Ddf1.Cells(RR, 46).SetValue(Val(ScreenArraylist(7)) - 1)
                        Ddf1.Cells(RR, 47).SetValue(ScreenArraylist(8).ToString().ToUpper())
                        Ddf1.Cells(RR, 33).SetValue(Val(ScreenArraylist(37).ToString()))
                    End If
                    ' Applies to both layouts. A failed row gets red text in columns 0 to 22, the
                    ' same range as the loop above.
                    If ScreenArraylist(8).ToString().ToUpper() = "F" Then

                        Ddf1.Cells(RR, 0).Font.Color = Color.Red
                        Ddf1.Cells(RR, 1).Font.Color = Color.Red
                        Ddf1.Cells(RR, 2).Font.Color = Color.Red
                        Ddf1.Cells(RR, 3).Font.Color = Color.Red
                        Ddf1.Cells(RR, 4).Font.Color = Color.Red
                        Ddf1.Cells(RR, 5).Font.Color = Color.Red
                        Ddf1.Cells(RR, 6).Font.Color = Color.Red
                        Ddf1.Cells(RR, 7).Font.Color = Color.Red
                        Ddf1.Cells(RR, 8).Font.Color = Color.Red
                        Ddf1.Cells(RR, 9).Font.Color = Color.Red
                        Ddf1.Cells(RR, 10).Font.Color = Color.Red
                        Ddf1.Cells(RR, 11).Font.Color = Color.Red
                        Ddf1.Cells(RR, 12).Font.Color = Color.Red
                        Ddf1.Cells(RR, 13).Font.Color = Color.Red
                        Ddf1.Cells(RR, 14).Font.Color = Color.Red
                        Ddf1.Cells(RR, 15).Font.Color = Color.Red
                        Ddf1.Cells(RR, 16).Font.Color = Color.Red
                        Ddf1.Cells(RR, 17).Font.Color = Color.Red
                        Ddf1.Cells(RR, 18).Font.Color = Color.Red
                        Ddf1.Cells(RR, 19).Font.Color = Color.Red
                        Ddf1.Cells(RR, 20).Font.Color = Color.Red
                        Ddf1.Cells(RR, 21).Font.Color = Color.Red
                        Ddf1.Cells(RR, 22).Font.Color = Color.Red

                    End If
                    ' Cell (1, 39) holds the index of the last B entry, written before the
                    ' increment. After three B lines it holds 2.
                    Ddf1.Cells(1, 39).SetValue(_recordIndex)
                    Ddf1 = Nothing
                    _recordIndex = _recordIndex + 1
                    ' Reset to 1 for each B line. The next DD line replaces it with field 4.
                    _balanceAmount = 1


                ElseIf ScreenArraylist(1) = "DD" Then
                    Dim challan As String = ""
                    Dim chlnyear As String = ""
                    Dim chlnCode As String = ""
                    Dim chlnAmount As String = ""
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(30871) & Rowid)

                    ' If that B entry's allocation field equals the first code, code and amount
                    ' come from the B entry. Otherwise the code is "0" and the amount stays empty,
                    ' which Val turns into 0 in column 22.
                    If UCase(_errorRecords(_recordIndex - 1).ollocationbsinumber) = StringDecoder.ReadString(955) Then
                        challan = _errorRecords(_recordIndex - 1).TotalTaxDeposited
                        chlnyear = _errorRecords(_recordIndex - 1).SNo
                        chlnCode = _errorRecords(_recordIndex - 1).AmountDeductee
                        chlnAmount = _errorRecords(_recordIndex - 1).allocateAmount

                    Else

                        challan = _errorRecords(_recordIndex - 1).TotalTaxDeposited
                        chlnyear = _errorRecords(_recordIndex - 1).SNo
                        chlnCode = "0"
                    End If
                    ' Whichever branch runs, _balanceAmount ends equal to field 4 as a number. For
                    ' example, "3" gives 3, and column 23 gets it. Text that is not numeric makes
                    ' CDbl throw.
                    If CDbl(ScreenArraylist(4)) <> _balanceAmount Then
                        _balanceAmount = CDbl(ScreenArraylist(4))
                    End If
                    ' Highest field index of this DD line.
                    _challanRowCount = UBound(ScreenArraylist)
                    Dim NewCount As String = ""
                    Dim Mydocument As Worksheet = AppStartup.SummarySheet
                    Dim DDOtan As String = ""
                    Dim chlnDate As String = ""

                    ' Count above 33 means index 33 exists. Column 0 gets field 33 trimmed and
                    ' upper-cased, or, when field 33 is blank or missing, TranslateKey of the B
                    ' entry's code.
                    If ScreenArraylist.Count() > 33 Then

                        If UCase(Trim(ScreenArraylist(33))) <> "" Then
                            Mydocument.Cells(Rowid, 0).SetValue(UCase(Trim(ScreenArraylist(33))))
                        Else
                            Mydocument.Cells(Rowid, 0).SetValue(TranslateKey(challan))
                        End If
                    Else
                        Mydocument.Cells(Rowid, 0).SetValue(TranslateKey(challan))
                    End If

                    ' RR still points at the row of the most recent B line. If that row's column 1
                    ' is empty, it is filled with the text just placed in column 0.
                    If AppStartup.ReportSheet.Cells(RR, 1).DisplayText = "" Then
                        AppStartup.ReportSheet.Cells(RR, 1).SetValue(Trim(Mydocument.Cells(Rowid, 0).DisplayText))
                    End If
                    Mydocument.Cells(Rowid, 4).SetValue(Trim(ScreenArraylist(12)))
                    ' NewCount is empty, so columns 28, 29 and 31 to 34 are cleared.
                    Mydocument.Cells(Rowid, 28).SetValue(NewCount)
                    Mydocument.Cells(Rowid, 28).SetValue(NewCount)
                    Mydocument.Cells(Rowid, 29).SetValue(NewCount)
                    Mydocument.Cells(Rowid, 31).SetValue(NewCount)
                    Mydocument.Cells(Rowid, 32).SetValue(NewCount)
                    Mydocument.Cells(Rowid, 33).SetValue(NewCount)
                    Mydocument.Cells(Rowid, 34).SetValue(NewCount)
                    Mydocument.Cells(Rowid, 53).SetValue(Trim(ScreenArraylist(11)))
                    Mydocument.Cells(Rowid, 3).SetValue(Trim(ScreenArraylist(11)))
                    Mydocument.Cells(Rowid, 2).SetValue(Trim(ScreenArraylist(9)).ToUpper())
                    Mydocument.Cells(Rowid, 1).SetValue(Trim(ScreenArraylist(7)))
                    ' Replaces the column 4 value written a few lines above with its upper-case
                    ' form.
                    Mydocument.Cells(Rowid, 4).SetValue(Trim(ScreenArraylist(12)).ToUpper())
                    Mydocument.Cells(Rowid, 6).SetValue(Val(ScreenArraylist(21).ToString()))
                    If Len(ScreenArraylist(22)) > 0 And Trim(ScreenArraylist(22)) <> "" Then
                        ' Field 22 ddMMyyyy becomes a Date, then dd-MMM-yyyy text in the current
                        ' culture, then a Date again, stored in a String. For example, "05012021"
                        ' becomes 5 January 2021. The text round trip depends on the current
                        ' culture parsing its own month names.
                        DDOtan = CDate(Format(DateTime.ParseExact(ScreenArraylist(22).ToString.Substring(0, 2) & "/" & ScreenArraylist(22).ToString.Substring(2, 2) & "/" & ScreenArraylist(22).ToString.Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd-MMM-yyyy"))
                    End If
                    ' Column 7 gets the date converted back from that text, or an empty string
                    ' when field 22 was blank.
                    If DDOtan <> "" Then Mydocument.Cells(Rowid, 7).SetValue(CDate(DDOtan)) Else Mydocument.Cells(Rowid, 7).SetValue("")
                    Mydocument.Cells(Rowid, 8).SetValue(Trim(ScreenArraylist(27)).ToUpper())
                    Mydocument.Cells(Rowid, 9).SetValue(Val(ScreenArraylist(25).ToString()))
                    Mydocument.Cells(Rowid, 10).SetValue(Val(ScreenArraylist(26).ToString()))
                    Mydocument.Cells(Rowid, 11).SetValue(Val(ScreenArraylist(13).ToString()))
                    Mydocument.Cells(Rowid, 12).SetValue(Val(ScreenArraylist(14).ToString()))
                    Mydocument.Cells(Rowid, 13).SetValue(Val(ScreenArraylist(15).ToString()))
                    ' Column 14 is the sum of fields 13, 14 and 15. For example, "100", "20" and
                    ' "5" give 125. Column 25 repeats the same sum.
                    Mydocument.Cells(Rowid, 14).SetValue(Val(ScreenArraylist(15).ToString()) + Val(ScreenArraylist(14).ToString()) + Val(ScreenArraylist(13).ToString()))
                    If Len(ScreenArraylist(23)) > 0 And Trim(ScreenArraylist(23)) <> "" Then
                        chlnDate = CDate(Format(DateTime.ParseExact(ScreenArraylist(23).ToString.Substring(0, 2) & "/" & ScreenArraylist(23).ToString.Substring(2, 2) & "/" & ScreenArraylist(23).ToString.Substring(4, 4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "dd-MMM-yyyy"))
                    End If
                    ' Column 15 uses the field 23 date and falls back to the field 22 date. If
                    ' both are blank, CDate of an empty string throws and the import stops.
                    Mydocument.Cells(Rowid, 15).SetValue(CDate(IIf(Len(chlnDate) <= 0, DDOtan, chlnDate)))
                    Mydocument.Cells(Rowid, 16).SetValue(Val(ScreenArraylist(18).ToString()))
                    Mydocument.Cells(Rowid, 17).SetValue("")
                    Mydocument.Cells(Rowid, 18).SetValue(chlnCode)
                    ' The B entry's serial, stored as a number.
                    Mydocument.Cells(Rowid, 19).SetValue(Val(chlnyear))
                    Mydocument.Cells(Rowid, 20).SetValue(ScreenArraylist(29))
                    ' Count above 34 means index 34 exists. Otherwise column 42 gets a fixed
                    ' default text.
                    If ScreenArraylist.Count() > 34 Then
                        Mydocument.Cells(Rowid, 42).SetValue(UCase(Trim(ScreenArraylist(34))))
                    Else
                        Mydocument.Cells(Rowid, 42).SetValue(StringDecoder.ReadString(29794))
                    End If
                    Mydocument.Cells(Rowid, 22).SetValue(Val(chlnAmount))
                    Mydocument.Cells(Rowid, 23).SetValue(_balanceAmount)
                    Mydocument.Cells(Rowid, 24).SetValue(ScreenArraylist(9))


                    Mydocument.Cells(Rowid, 25).SetValue(Val(ScreenArraylist(15).ToString()) + Val(ScreenArraylist(14).ToString()) + Val(ScreenArraylist(13).ToString()))

                    Mydocument.Cells(Rowid, 26).SetValue(Val(ScreenArraylist(18).ToString()))

                    Mydocument.Cells(Rowid, 38).SetValue(Val(ScreenArraylist(13).ToString()))
                    Mydocument.Cells(Rowid, 39).SetValue(Val(ScreenArraylist(14).ToString()))
                    Mydocument.Cells(Rowid, 40).SetValue(Val(ScreenArraylist(15).ToString()))

                    ' Columns 43 and 44 are written only when the year from the DT line is 2017 or
                    ' later. Fields 30 and 31 select one of two texts, and field 31 can also leave
                    ' the cell empty.
                    If _deducteeCount >= 2017 Then

                        If Trim(UCase(ScreenArraylist(30))) = StringDecoder.ReadString(958) Then

                            Mydocument.Cells(Rowid, 43).SetValue(StringDecoder.ReadString(20234))
                        Else

                            Mydocument.Cells(Rowid, 43).SetValue(StringDecoder.ReadString(20202))

                        End If

                        If UCase(Trim(ScreenArraylist(31))) = StringDecoder.ReadString(958) Then


                            Mydocument.Cells(Rowid, 44).SetValue(StringDecoder.ReadString(20234))
                        ElseIf UCase(Trim(ScreenArraylist(31))) = StringDecoder.ReadString(955) Then
                            Mydocument.Cells(Rowid, 44).SetValue(StringDecoder.ReadString(20202))
                        Else
                            Mydocument.Cells(Rowid, 44).SetValue("")
                        End If

                    End If
                    Mydocument.Cells(Rowid, 49).SetValue(ScreenArraylist(4))
                    Mydocument.Cells(Rowid, 50).SetValue(ScreenArraylist(31).ToString())
                    Mydocument.Cells(Rowid, 51).SetValue(UCase(ScreenArraylist(33)))

                    ' Column 28, already cleared above, is cleared once more.
                    Mydocument.Cells(Rowid, 28).SetValue((""))

                    ' Val reads the leading number of field 31, so "2019-20" gives 2019, which
                    ' counts as above 1 and sets the red marker in column 41.
                    If Val(ScreenArraylist(31).ToString()) > 1 Then
                        Mydocument.Cells(Rowid, 41).SetValue(StringDecoder.ReadString(21832))
                        Mydocument.Cells(Rowid, 41).Font.Color = Color.Red
                    Else
                        Mydocument.Cells(Rowid, 41).SetValue("")
                    End If
                    ' Column 2 turns red when Newconsolfile returns True and field 30 equals the
                    ' first code.
                    If Newconsolfile() = True Then

                        If Newconsolfile() = True And UCase(Trim(ScreenArraylist(30))) = StringDecoder.ReadString(955) Then

                            Mydocument.Cells(Rowid, 2).Font.Color = Color.Red
                        End If
                    End If

                    ' Column 2 also turns red when field 31 is exactly "2019-20".
                    If Trim(ScreenArraylist(31).ToString()) = "2019-20" Then

                        Mydocument.Cells(Rowid, 2).Font.Color = Color.Red
                    End If
                    Rowid = Rowid + 1
                    Mydocument = Nothing
                    ' The next DD line replaces this value with its own field 4, so only the
                    ' column 23 value written above shows on the sheet.
                    _balanceAmount = _balanceAmount + 1
                End If


                ScreenArraylist = Nothing
            End While

            ' Backfill for years above 2012. Each B entry with a blank code takes pchlnCode from
            ' the first of the _rowCount entries in _records whose pinNumber equals its serial
            ' numerically. Only the array changes; sheet cells already written keep their values.
            ' A pinNumber that is not numeric makes CDbl throw.
            If _deducteeCount > 2012 Then
                For objcount As Double = 0 To _recordIndex - 1
                    If Trim(UCase(_errorRecords(objcount).TotalTaxDeposited)) = "" Then
                        For objcoun1 As Double = 0 To _rowCount - 1
                            If CDbl(_records(objcoun1).pinNumber) = _errorRecords(objcount).SNo Then
                                _errorRecords(objcount).TotalTaxDeposited = _records(objcoun1).pchlnCode
                                Exit For
                            End If
                        Next
                    End If

                Next
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(30946), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
            ' Set before the wait message and the sheet fill that follows.
            _isBusy = True
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(30258))
            ' Cleared before EndUpdate so that Finally does not end the batch a second time.
            batchOpen = False
            AppStartup.SourceWorkbook.EndUpdate()
            ' Runs after the batch has ended, so this call's work is not part of the import's
            ' update batch.
            FillExcelSheet()
        Catch ex As Exception
            ' The error is shown and not re-thrown. The caller cannot tell a failed import from a
            ' finished one.
            MsgBox(ex.Message.ToString)
        Finally
            ' Closes the batch when the method leaves early, either by Exit Sub on a DT check or
            ' by an exception during the loop.
            If batchOpen Then AppStartup.SourceWorkbook.EndUpdate()
            If objReader001 IsNot Nothing Then objReader001.Close()
        End Try
    End Sub


End Class
