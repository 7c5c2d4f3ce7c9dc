' Reads a delimited text file line by line and sends each line, by the record type in field 1,
' into form-level state and two worksheets of SpreadsheetControl1's document. Header lines fill
' _validationResult, and a detail line fills _reportSettings and must match
' AppStartup.DownloadUrl. One record type appends to _errorRecords and writes a ReportSheet row,
' and the next writes a SummarySheet row from the newest _errorRecords entry. Three more types
' create or extend _salaryRecordsBackup entries. All sheet writes sit inside one
' BeginUpdate/EndUpdate pair, the working set is trimmed every configured number of lines, and
' FillExcelSheet runs once the whole file has been read.
Imports System.IO
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Several record types depend on an earlier line: a detail line needs a header line before it,
    ''' a summary line needs an error record, and deduction or other-amount lines need a salary
    ''' record. If the order is wrong, an index or substring throws and the outer Catch stops the
    ''' import. Both early Exit Sub paths still run Finally, so the reader is disposed and EndUpdate
    ''' is called, but FillExcelSheet is skipped. Anything already stored or written stays where it
    ''' is.
    ''' </summary>
    Private Sub ImportDataFile()
        ' row is the zero-based SummarySheet row of the next summary record. Starting at 2 puts
        ' the first one on the sheet's third row. It is declared outside the Try so the Catch can
        ' log it.
        Dim row As Double = 2
        ' fileReader is declared outside the Try so Finally can dispose it on every exit path,
        ' including Exit Sub and exceptions.
        Dim fileReader As System.IO.StreamReader = Nothing
        ' batchOpen is set only after BeginUpdate succeeds, so Finally calls EndUpdate only when
        ' there is a matching BeginUpdate to close.
        Dim batchOpen As Boolean = False

        Try
            Dim fd As OpenFileDialog = New OpenFileDialog()
            ' _salaryAmount counts the salary records of this import only. _roundedAmount,
            ' _recordIndex and _rowCount are not reset in this method, so they carry on from
            ' whatever values they already hold.
            _salaryAmount = 0
            ' rowno counts processed lines since the last working-set trim. It is compared with
            ' the trim interval at the bottom of the loop.
            Dim rowno As Double = 0
            ' Each stage writes a log entry with the same two trailing arguments, so the log shows
            ' how far an import got before it stopped.
            AppStartup.WriteLog(StringDecoder.ReadString(31044), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
            ' The dialog appears only when AppStartup.ErrorText is empty; otherwise the path
            ' already held there is used as the input file. If the dialog is cancelled, the
            ' path stays empty, the StreamReader below throws, and the outer Catch logs and
            ' shows it.
            If AppStartup.ErrorText = "" Then
                ' The filter comes from StringDecoder. The chosen file name is stored back in
                ' AppStartup.ErrorText, which the rest of the method reads as the input path.
                fd.Filter = StringDecoder.ReadString(1)
                If fd.ShowDialog() = DialogResult.OK Then
                    AppStartup.ErrorText = fd.FileName
                End If
            End If
            AppStartup.WriteLog(StringDecoder.ReadString(31075), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))

            ' The trim interval is read from a one-line file in the application's startup folder
            ' and defaults to 400000.
            Dim totalrecreducebyn400000 As Double
            ' Any failure here falls back to 400000 without being logged. That covers a file that
            ' can't be read, a first line that isn't numeric, or a file that can't be created.
            Try

                If File.Exists(Application.StartupPath & StringDecoder.ReadString(29462)) Then

                    Using reader As New StreamReader(Application.StartupPath & StringDecoder.ReadString(29462))
                        ' CDbl throws on an empty or non-numeric first line, which lands in the
                        ' Catch below. A value of 0, a negative number or a fraction such as 2.5
                        ' never equals rowno, which counts 1, 2, 3 and so on, so the trim never
                        ' runs.
                        totalrecreducebyn400000 = CDbl(reader.ReadLine)
                        reader.Close()
                        reader.Dispose()
                    End Using
                    AppStartup.WriteLog(StringDecoder.ReadString(31106), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
                Else
                    ' If the settings file is missing, it is created with a default line. The
                    ' interval is set straight to 400000 rather than read back from what was
                    ' written.
                    Dim writer As New StreamWriter(Application.StartupPath & StringDecoder.ReadString(29462))
                    writer.WriteLine(StringDecoder.ReadString(29497))
                    writer.Close()
                    writer.Dispose()
                    totalrecreducebyn400000 = 400000
                    AppStartup.WriteLog(StringDecoder.ReadString(31139), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
                End If
            Catch ex As Exception
                ' This fallback keeps the loop's modulus check working with a positive whole
                ' number whenever the settings step fails.
                totalrecreducebyn400000 = 400000
            End Try
            AppStartup.WriteLog(StringDecoder.ReadString(31172), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
            ' The trim interval is also kept in _batchSize.
            _batchSize = totalrecreducebyn400000

            ' An empty or missing path throws here. That happens after a cancelled dialog or a
            ' stale AppStartup.ErrorText, and the outer Catch logs the error and shows it.
            fileReader = New System.IO.StreamReader(AppStartup.ErrorText)
            AppStartup.WriteLog(StringDecoder.ReadString(31203), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
            Dim fileText As String()
            fileText = System.IO.File.ReadAllLines(AppStartup.ErrorText)
            ' recdrow is incremented before each ReportSheet write, so the first error record
            ' lands on zero-based row 3. After each write it still points at that record's row,
            ' which the summary branch uses to backfill column 1.
            Dim recdrow As Double = 2
            ' Both sheets come from the document shown in SpreadsheetControl1, so the import
            ' writes straight into the visible workbook.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
            ' AppStartup.DownloadUrl selects the summary sheet. The same comparison against the
            ' same decoded value later picks the ReportSheet column layout and the first-column
            ' text.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
            Else
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
            End If

            ' BeginUpdate holds back recalculation and redraw while thousands of cells are
            ' written. It stays open through FillExcelSheet and is closed only in Finally.
            AppStartup.SourceWorkbook.BeginUpdate()
            batchOpen = True

            AppStartup.WriteLog(StringDecoder.ReadString(31232), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
            Dim intrec As Integer = -1

            ' The loop reads one line at a time from the stream, so memory use grows with what is
            ' stored rather than with the file size.
            While fileReader.EndOfStream = False

                intrec = intrec + 1
                Dim strSearchRecord As String = ""
                strSearchRecord = fileReader.ReadLine
                Dim columns1() As String
                ' The record type is always field 1. A blank line splits into one empty field
                ' and is skipped.
                columns1 = Split(strSearchRecord, StringDecoder.ReadString(206), -1, CompareMethod.Text)
                If UBound(columns1) < 1 Then Continue While
                ' Lines whose type matches none of the cases are ignored, apart from the line
                ' counter below.
                Select Case columns1(1)
                    Case StringDecoder.ReadString(209)
                        ' A header line must have at least 15 fields, because field 14 is the
                        ' highest one read. A shorter line throws IndexOutOfRangeException and
                        ' ends the import.
                        _validationResult.CompanyCode = columns1(2)
                        _validationResult.HeaderDate = columns1(4)
                        _validationResult.BatchNumber = columns1(6)
                        _validationResult.Currency = columns1(9)
                        ' HeaderStatus gets one decoded value when field 14 is exactly 20
                        ' characters long and the other value for any other length, including an
                        ' empty field.
                        If Len(columns1(14)) = 20 Then
                            _validationResult.HeaderStatus = StringDecoder.ReadString(214)
                        Else
                            _validationResult.HeaderStatus = StringDecoder.ReadString(223)
                        End If
                        ' A field 14 made only of spaces leaves HeaderNote empty. Otherwise the
                        ' raw field is kept, spaces included.
                        If Trim(columns1(14)) = "" Then
                            _validationResult.HeaderNote = ""
                        Else
                            _validationResult.HeaderNote = columns1(14)

                        End If


                    Case StringDecoder.ReadString(234)
                        ' The mode in field 4 must equal AppStartup.DownloadUrl exactly. If it
                        ' doesn't, a message is shown and the method returns, so nothing later in
                        ' the file is read and FillExcelSheet is not called.
                        _reportSettings.RecordMode = columns1(4)
                        If _reportSettings.RecordMode <> AppStartup.DownloadUrl Then
                            MsgBox(StringDecoder.ReadString(239))
                            Exit Sub
                        End If
                        ' A detail line needs at least 48 fields, because field 47 is read
                        ' unconditionally. Fields 54 to 60 are read only when the line has more
                        ' than 60 fields.
                        _reportSettings.AccountCode = columns1(12)
                        _reportSettings.AccountName = columns1(14)
                        _reportSettings.Department = columns1(15)
                        _reportSettings.DetailFullPeriod = columns1(16)
                        ' ReportYear is the first four characters of field 16 as an integer, so
                        ' "2023..." gives 2023, and a non-numeric start throws. ReportYear later
                        ' decides which salary fields are copied (above 2012, 2015 and 2017), and
                        ' it is also copied into _deducteeCount.
                        RowCounter.ReportYear = CInt(Strings.Left(_reportSettings.DetailFullPeriod, 4))
                        _deducteeCount = RowCounter.ReportYear
                        _reportSettings.Bene_code = columns1(17)
                        _reportSettings.Bene_Name = columns1(18)
                        _reportSettings.Address1 = columns1(19)
                        _reportSettings.CityName = columns1(20)
                        _reportSettings.Pin = columns1(21)
                        _reportSettings.State = columns1(22)
                        _reportSettings.IFSCCODE = columns1(23)
                        _reportSettings.Bankname = columns1(24)
                        ' Fields 25 and 39 hold codes that GetStateName turns into the stored
                        ' state names.
                        _reportSettings.DetailStateName = Me.GetStateName(columns1(25))
                        _reportSettings.Accounttype = columns1(26)
                        _reportSettings.Bank_Acccode = columns1(27)
                        _reportSettings.BankholderName = columns1(28)
                        _reportSettings.AckNo = columns1(29)
                        _reportSettings.PortalAckNo = columns1(30)
                        _reportSettings.DetailCategory = Trim(UCase(columns1(31)))
                        _reportSettings.Categoty = columns1(32)
                        _reportSettings.Subcategory1 = columns1(33)
                        _reportSettings.SubCategory2 = columns1(34)
                        _reportSettings.SubCategory4 = columns1(35)
                        _reportSettings.SubCategory3 = columns1(36)
                        _reportSettings.Subcategory5 = columns1(37)
                        _reportSettings.SubCategory6 = columns1(38)
                        _reportSettings.DetailStateNameAlt = Me.GetStateName(columns1(39))
                        _reportSettings.AnnualIncome = columns1(40)
                        _reportSettings.PanNo = columns1(41)
                        _reportSettings.Militaryno = columns1(42)
                        _reportSettings.Passportno = columns1(43)
                        _reportSettings.DetailReference = columns1(47)
                        ' Count > 60 means at least 61 fields, so index 60 exists. Shorter lines
                        ' leave DetailExtraA and Note2 to Note7 holding whatever they had before.
                        If columns1.Count > 60 Then
                            _reportSettings.DetailExtraA = columns1(54)
                            _reportSettings.Note2 = columns1(55)
                            _reportSettings.Note3 = columns1(56)
                            _reportSettings.Note4 = columns1(57)
                            _reportSettings.Note5 = columns1(58)
                            _reportSettings.Note6 = columns1(59)
                            _reportSettings.Note7 = columns1(60)
                        End If

                        ' At least one of fields 7 and 8 must be exactly 15 characters long. For
                        ' example, lengths 14 and 16 fail, a message is shown and the import
                        ' returns early.
                        If Not (Len(columns1(7)) = 15 Or Len(columns1(8)) = 15) Then

                            MsgBox(StringDecoder.ReadString(275))

                            Exit Sub
                        End If


                        Dim paymentdate1 As String

                        ' HeaderDate is cut into characters 0-1, 2-3 and 4-7 and joined with a
                        ' separator before it is parsed. It needs at least eight characters;
                        ' for example "31032024" becomes three parts "31", "03" and "2024",
                        ' always read day first whatever the current culture. A header line
                        ' must come before this line, or HeaderDate is not set.
                        paymentdate1 = Format(DateTime.ParseExact(_validationResult.HeaderDate.Substring(0, 2) & StringDecoder.ReadString(356) & _validationResult.HeaderDate.Substring(2, 2) & StringDecoder.ReadString(356) & _validationResult.HeaderDate.Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(992))

                        ' Fields 7 and 8 are stored only after the length check has passed.
                        _reportSettings.DetailStartText = columns1(7)
                        _reportSettings.DetailEndText = columns1(8)
                        ' Val reads only the leading numeric part and never throws. "12.50abc"
                        ' gives 12.5, and an empty or non-numeric field gives 0.
                        _reportSettings.AmountValue = Val(columns1(13))
                        _reportSettings.PortalAckNo = columns1(30)
                        _reportSettings.DetailNote = columns1(45)
                        ' The round trip through Val normalises field 42. "007" is stored as "7",
                        ' and an empty field as "0".
                        _reportSettings.DetailCodeText = CStr(Val(columns1(42)))
                    Case StringDecoder.ReadString(927)

                        ' ReDim Preserve grows _errorRecords so that _recordIndex is its upper
                        ' bound, keeping earlier entries. The array therefore grows by one element
                        ' for each record of this type.
                        ReDim Preserve _errorRecords(CInt(_recordIndex))
                        ' The wait message shows recdrow before it is incremented, which is the
                        ' row index of the previous error record.
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(30768) & recdrow)
                        ' CInt throws on an empty or non-numeric field 3, and that stops the whole
                        ' import.
                        _errorRecords(CInt(_recordIndex)).Deno_Cnt = CInt(columns1(3))

                        _errorRecords(CInt(_recordIndex)).Deno_Denocode = columns1(11)
                        _errorRecords(CInt(_recordIndex)).Deno_pmode = columns1(26)
                        _errorRecords(CInt(_recordIndex)).deno_noteno = columns1(20)
                        _errorRecords(CInt(_recordIndex)).Deno_transid = columns1(5)

                        ' _consolCode keeps field 22 of the most recent error record only.
                        _consolCode = columns1(22)

                        With AppStartup.ReportSheet
                            ' Incrementing first means each record gets its own row, and recdrow
                            ' keeps pointing at it for the summary lines that follow.
                            recdrow = recdrow + 1
                            .Cells(CInt(recdrow), 0).SetValue(columns1(3).ToString())
                            ' In one mode column 1 gets a fixed decoded text. Otherwise it gets
                            ' field 20 passed through TranslateKey, and TranslateKey is skipped
                            ' when the field is empty, leaving the cell empty. An empty cell may
                            ' be filled later from the summary row.
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                                .Cells(CInt(recdrow), 1).SetValue(StringDecoder.ReadString(30862))
                            Else

                                If columns1(20).ToString() <> "" Then


                                    .Cells(CInt(recdrow), 1).SetValue(TranslateKey(columns1(20).ToString()))
                                Else

                                    .Cells(CInt(recdrow), 1).SetValue(columns1(20).ToString())

                                End If
                            End If

                            ' Field 36, upper-cased, decides between columns 13 and 14. The first
                            ' decoded value or a blank writes field 11 to column 13. The second
                            ' value clears column 13 and writes field 13 to column 14, or field 11
                            ' if field 13 is empty. Any other value writes neither column.
                            If UCase(columns1(36).ToString()) = StringDecoder.ReadString(955) Or UCase(columns1(36).ToString()) = "" Then
                                .Cells(CInt(recdrow), 13).SetValue(columns1(11).ToString())
                            ElseIf UCase(columns1(36).ToString()) = StringDecoder.ReadString(958) Then
                                .Cells(CInt(recdrow), 13).SetValue("")


                                If UCase(columns1(13).ToString()) = "" Then


                                    .Cells(CInt(recdrow), 14).SetValue(columns1(11).ToString())


                                Else


                                    .Cells(CInt(recdrow), 14).SetValue(columns1(13).ToString())

                                End If

                            End If
                            ' The date in column 11 is written only when field 17 is not empty.
                            ' Otherwise the cell is set to an empty string.
                            If Len(columns1(17)) > 0 Then

                                ' Field 17 is split into 2+2+4 characters and parsed day first,
                                ' whatever the current culture. A non-empty field shorter than
                                ' eight characters makes Substring throw.
                                .Cells(CInt(recdrow), 11).SetValue(Format(DateTime.ParseExact(columns1(17).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(17).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(17).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(30839)))
                            Else

                                .Cells(CInt(recdrow), 11).SetValue("")
                            End If

                            ' Columns 9 and 10 keep fields 35 and 15 as text.
                            .Cells(CInt(recdrow), 9).SetValue(columns1(35).ToString())
                            .Cells(CInt(recdrow), 10).SetValue(columns1(15).ToString())

                            ' These columns get numbers through Val, so blanks become 0. Field 26
                            ' is written to both column 18 and column 8.
                            .Cells(CInt(recdrow), 5).SetValue(Val(columns1(24).ToString()))
                            .Cells(CInt(recdrow), 18).SetValue(Val(columns1(26).ToString()))
                            .Cells(CInt(recdrow), 8).SetValue(Val(columns1(26).ToString()))
                            .Cells(CInt(recdrow), 2).SetValue(Val(columns1(21).ToString()))

                            .Cells(CInt(recdrow), 3).SetValue(Val(columns1(22).ToString()))

                            .Cells(CInt(recdrow), 4).SetValue(Val(columns1(23).ToString()))

                            .Cells(CInt(recdrow), 6).SetValue(Val(columns1(25).ToString()))

                            ' Column 7 is written only when field 39 exists. It gets field 39's
                            ' number, or a decoded default when the field is blank. Column 16 also
                            ' needs field 40 to exist and be non-blank; with exactly 40 fields,
                            ' column 16 is left as it was.
                            If columns1.Count() > 39 Then
                                If Trim(columns1(39).ToString()) <> "" Then
                                    .Cells(CInt(recdrow), 7).SetValue(Val(columns1(39).ToString()))

                                Else
                                    .Cells(CInt(recdrow), 7).SetValue(StringDecoder.ReadString(21330))

                                End If

                                If columns1.Count() > 40 AndAlso Trim(columns1(40).ToString()) <> "" Then

                                    .Cells(CInt(recdrow), 16).SetValue(columns1(40).ToString())
                                End If
                            End If



                            ' Fields 36 and 37 are read unconditionally, so an error record needs
                            ' at least 38 fields.
                            .Cells(CInt(recdrow), 12).SetValue(columns1(36).ToString())
                            .Cells(CInt(recdrow), 15).SetValue(columns1(37).ToString())

                            ' Columns 21 and 22 hold fields 33 and 34 as numbers.
                            .Cells(CInt(recdrow), 21).SetValue(Val(columns1(33).ToString()))
                            .Cells(CInt(recdrow), 22).SetValue(Val(columns1(34).ToString()))

                            ' The two modes use nearly the same layout shifted by one column. In
                            ' this mode, columns 25 to 29 hold field 20, the amount, field 15, the
                            ' date and the field 11/13 text. In the other mode the amount starts
                            ' at column 25 and column 29 is cleared.
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then

                                .Cells(CInt(recdrow), 25).SetValue(columns1(20).ToString())
                                ' IIf evaluates both of its arguments, so field 28 must exist even
                                ' when it isn't picked. Field 26 "0" or "-5" with field 28 "150"
                                ' gives 150, and field 26 "75" gives 75.
                                .Cells(CInt(recdrow), 26).SetValue(IIf(Val(columns1(26).ToString()) <= 0, Val(columns1(28).ToString()), Val(columns1(26).ToString())))
                                .Cells(CInt(recdrow), 27).SetValue(columns1(15).ToString())

                                If Len(columns1(17)) > 0 Then
                                    .Cells(CInt(recdrow), 28).SetValue(Format(DateTime.ParseExact(columns1(17).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(17).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(17).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(30839)))
                                Else
                                    .Cells(CInt(recdrow), 28).SetValue("")
                                End If
                                ' Column 29 gets field 11 when it is not empty and falls back to
                                ' field 13 otherwise.
                                .Cells(CInt(recdrow), 29).SetValue(IIf(Len(columns1(11).ToString()) > 0, columns1(11).ToString(), columns1(13).ToString()))
                                ' Column 49 keeps field 4 as text.
                                .Cells(CInt(recdrow), 49).SetValue(columns1(4).ToString())
                                ' The upper-cased field 8 is compared with four decoded values. In
                                ' this mode, the first three write their text and fill colour to
                                ' column 32, and the fourth value or any other value writes to
                                ' column 31. The other mode writes all of them to column 31.
                                If columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29797) Then
                                    .Cells(CInt(recdrow), 32).SetValue(StringDecoder.ReadString(29800))
                                    .Cells(CInt(recdrow), 32).FillColor = Color.Silver
                                ElseIf columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29815) Then
                                    .Cells(CInt(recdrow), 32).SetValue(StringDecoder.ReadString(29818))
                                    .Cells(CInt(recdrow), 32).FillColor = Color.White

                                    .Cells(CInt(recdrow), 32).Font.Color = Color.Red
                                    ' LicenseValidator.TimeoutSeconds is the loop counter here, so
                                    ' once the loop finishes it holds 23.
                                    For LicenseValidator.TimeoutSeconds = 0 To 22
                                        .Cells(CInt(recdrow), LicenseValidator.TimeoutSeconds).Font.Color = Color.Red
                                    Next
                                ElseIf columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29837) Then
                                    .Cells(CInt(recdrow), 32).SetValue(StringDecoder.ReadString(29840))
                                    .Cells(CInt(recdrow), 32).FillColor = Color.Green

                                ElseIf columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29881) Then
                                    .Cells(CInt(recdrow), 31).SetValue(StringDecoder.ReadString(29884))
                                    .Cells(CInt(recdrow), 31).FillColor = Color.Silver
                                Else
                                    .Cells(CInt(recdrow), 31).SetValue("")
                                    .Cells(CInt(recdrow), 31).FillColor = Color.White
                                End If
                                ' Column 46 gets field 7's number minus one. "5" gives 4, and an
                                ' empty or non-numeric field gives -1.
                                .Cells(CInt(recdrow), 46).SetValue(Val(columns1(7)) - 1)
                                ' Column 47 keeps the upper-cased status, so the colouring
                                ' decision can be traced back to its source value.
                                .Cells(CInt(recdrow), 47).SetValue(columns1(8).ToString().ToUpper())
                                ' Field 37 goes to column 33 as a number, while column 15 already
                                ' holds it as text.
                                .Cells(CInt(recdrow), 33).SetValue(Val(columns1(37).ToString()))

                            Else
                                .Cells(CInt(recdrow), 25).SetValue(IIf(Val(columns1(26).ToString()) <= 0, Val(columns1(28).ToString()), Val(columns1(26).ToString())))

                                .Cells(CInt(recdrow), 26).SetValue(columns1(15).ToString())
                                If Len(columns1(17)) > 0 Then

                                    .Cells(CInt(recdrow), 27).SetValue(Format(DateTime.ParseExact(columns1(17).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(17).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(17).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(30839)))
                                Else
                                    .Cells(CInt(recdrow), 27).SetValue("")
                                End If
                                .Cells(CInt(recdrow), 28).SetValue(IIf(Len(columns1(11).ToString()) > 0, columns1(11).ToString(), columns1(13).ToString()))
                                .Cells(CInt(recdrow), 29).SetValue("")

                                .Cells(CInt(recdrow), 49).SetValue(columns1(4).ToString())
                                ' This is the same status mapping as the other mode, but all four
                                ' known values and the default write to column 31.
                                If columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29797) Then
                                    .Cells(CInt(recdrow), 31).SetValue(StringDecoder.ReadString(29800))
                                    .Cells(CInt(recdrow), 31).FillColor = Color.Silver
                                ElseIf columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29815) Then
                                    .Cells(CInt(recdrow), 31).SetValue(StringDecoder.ReadString(29818))
                                    .Cells(CInt(recdrow), 31).FillColor = Color.White
                                    .Cells(CInt(recdrow), 31).Font.Color = Color.Red
                                    ' Here too LicenseValidator.TimeoutSeconds serves as the
                                    ' counter for reddening columns 0 to 22 and ends at 23.
                                    For LicenseValidator.TimeoutSeconds = 0 To 22
                                        .Cells(CInt(recdrow), LicenseValidator.TimeoutSeconds).Font.Color = Color.Red

                                    Next
                                ElseIf columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29837) Then
                                    .Cells(CInt(recdrow), 31).SetValue(StringDecoder.ReadString(29840))
                                    .Cells(CInt(recdrow), 31).FillColor = Color.Green

                                ElseIf columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29881) Then
                                    .Cells(CInt(recdrow), 31).SetValue(StringDecoder.ReadString(29884))
                                    .Cells(CInt(recdrow), 31).FillColor = Color.Silver
                                Else
                                    .Cells(CInt(recdrow), 31).SetValue("")
                                    .Cells(CInt(recdrow), 31).FillColor = Color.White
                                End If
                                .Cells(CInt(recdrow), 46).SetValue(Val(columns1(7)) - 1)
                                .Cells(CInt(recdrow), 47).SetValue(columns1(8).ToString().ToUpper())
                                .Cells(CInt(recdrow), 33).SetValue(Val(columns1(37).ToString()))

                            End If

                            ' Whatever the mode, this status turns the font of columns 0 to 22
                            ' red, so the whole visible row stands out.
                            If columns1(8).ToString().ToUpper() = StringDecoder.ReadString(29815) Then

                                .Cells(CInt(recdrow), 0).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 1).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 2).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 3).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 4).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 5).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 6).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 7).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 8).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 9).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 10).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 11).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 12).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 13).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 14).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 15).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 16).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 17).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 18).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 19).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 20).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 21).Font.Color = Color.Red
                                .Cells(CInt(recdrow), 22).Font.Color = Color.Red
                            End If

                            ' Cell (1, 39) is overwritten by every error record, so it ends up
                            ' holding the index of the last one. With _recordIndex starting at 0
                            ' and three records, it holds 2.
                            .Cells(1, 39).SetValue(_recordIndex)
                        End With

                        ' After the increment, _recordIndex - 1 is the newest entry, and the
                        ' summary branch reads that entry.
                        _recordIndex = _recordIndex + 1
                        ' Every new error record starts its summary group with _balanceAmount
                        ' reset to 1.
                        _balanceAmount = 1
                    Case StringDecoder.ReadString(961)
                        ' The wait message shows the SummarySheet row about to be written.
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(29907) & row)
                        Dim payceddtid As String = ""
                        Dim payreferencenumber As String = ""
                        Dim paymentmode As String = ""
                        Dim payrowno As String = ""

                        payrowno = ""
                        ' At least one error record must have been read. If _recordIndex is still
                        ' 0, the index -1 throws. When the transaction id equals the first decoded
                        ' value or the count is positive, the mode and row number are taken from
                        ' the record; otherwise the mode is a decoded default and payrowno stays
                        ' empty.
                        If _errorRecords(CInt(_recordIndex - 1)).Deno_transid = StringDecoder.ReadString(955) Or Val(_errorRecords(CInt(_recordIndex - 1)).Deno_Cnt) > 0 Then
                            payceddtid = _errorRecords(CInt(_recordIndex - 1)).deno_noteno
                            payreferencenumber = CStr(_errorRecords(CInt(_recordIndex - 1)).Deno_Cnt)
                            paymentmode = _errorRecords(CInt(_recordIndex - 1)).Deno_Denocode
                            payrowno = _errorRecords(CInt(_recordIndex - 1)).Deno_pmode
                        Else
                            payceddtid = _errorRecords(CInt(_recordIndex - 1)).deno_noteno
                            payreferencenumber = CStr(_errorRecords(CInt(_recordIndex - 1)).Deno_Cnt)
                            paymentmode = StringDecoder.ReadString(21330)
                        End If
                        ' In effect _balanceAmount becomes field 4 as a number, and CDbl throws on
                        ' an empty or non-numeric field. The increment at the end of this branch
                        ' only matters if the next summary line brings the same field 4.
                        If CDbl(columns1(4)) <> _balanceAmount Then
                            _balanceAmount = CDbl(columns1(4))
                        End If
                        ' _challanRowCount keeps the highest field index of the latest summary
                        ' line. For a 44-field line that is 43.
                        _challanRowCount = UBound(columns1)
                        Dim startDate, endDate As String
                        Dim blankValue As String = ""

                        With AppStartup.SummarySheet
                            startDate = ""
                            endDate = ""
                            ' Column 0 gets the translated field 33 when that field exists and is
                            ' non-blank. Otherwise it gets the translated note number of the
                            ' newest error record.
                            If columns1.Count() > 33 Then
                                If UCase(Trim(columns1(33))) <> "" Then
                                    .Cells(CInt(row), 0).SetValue(TranslateKey(UCase(Trim(columns1(33)))))
                                Else
                                    .Cells(CInt(row), 0).SetValue(TranslateKey(payceddtid))
                                End If
                            Else
                                .Cells(CInt(row), 0).SetValue(TranslateKey(payceddtid))
                            End If
                            ' If the matching ReportSheet row was left with an empty column 1, it
                            ' takes the summary row's translated column 0, so the two sheets show
                            ' the same label.
                            If AppStartup.ReportSheet.Cells(CInt(recdrow), 1).DisplayText = "" Then
                                AppStartup.ReportSheet.Cells(CInt(recdrow), 1).SetValue(Trim(.Cells(CInt(row), 0).DisplayText))
                            End If
                            ' Column 4 is written again further down in upper case, and that later
                            ' value is the one that remains.
                            .Cells(CInt(row), 4).SetValue(Trim(columns1(12)))
                            ' These columns are cleared before the optional fields are considered.
                            ' Column 34 may be refilled below when the line has more than 42
                            ' fields.
                            .Cells(CInt(row), 28).SetValue(blankValue)
                            .Cells(CInt(row), 28).SetValue(blankValue)
                            .Cells(CInt(row), 29).SetValue(blankValue)
                            .Cells(CInt(row), 31).SetValue(blankValue)
                            .Cells(CInt(row), 32).SetValue(blankValue)
                            .Cells(CInt(row), 33).SetValue(blankValue)
                            .Cells(CInt(row), 34).SetValue(blankValue)
                            ' Field 11 is written, trimmed, to both column 53 and column 3.
                            .Cells(CInt(row), 53).SetValue(Trim(columns1(11)))
                            .Cells(CInt(row), 3).SetValue(Trim(columns1(11)))
                            .Cells(CInt(row), 2).SetValue(Trim(columns1(9)).ToUpper())
                            .Cells(CInt(row), 1).SetValue(Trim(columns1(7)))
                            .Cells(CInt(row), 4).SetValue(Trim(columns1(12)).ToUpper())
                            .Cells(CInt(row), 5).SetValue(Val(columns1(21).ToString()))
                            ' A non-blank field 22 is parsed day first from its 2+2+4 characters,
                            ' formatted, and then turned back into a date with CDate, which reads
                            ' it in the current culture. "15042023" is split into "15", "04" and
                            ' "2023".
                            If Len(columns1(22)) > 0 And Trim(columns1(22)) <> "" Then
                                startDate = CStr(CDate(Format(DateTime.ParseExact(columns1(22).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(22).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(22).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(992))))
                            End If
                            ' When field 22 is blank, startDate stays empty and the column is
                            ' cleared.
                            If startDate <> "" Then .Cells(CInt(row), 6).SetValue(CDate(startDate)) Else .Cells(CInt(row), 6).SetValue("")
                            .Cells(CInt(row), 7).SetValue(Trim(columns1(27)).ToUpper())
                            .Cells(CInt(row), 8).SetValue(Val(columns1(25).ToString()))
                            ' Field 23 is parsed the same way as field 22.
                            If Len(columns1(23)) > 0 And Trim(columns1(23)) <> "" Then
                                endDate = CStr(CDate(Format(DateTime.ParseExact(columns1(23).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(23).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(23).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(992))))
                            End If
                            ' Column 14 gets the end date, or the start date when field 23 is
                            ' blank. If both are blank, CDate of an empty string throws and the
                            ' import stops in the outer Catch.
                            .Cells(CInt(row), 14).SetValue(CDate(IIf(Len(endDate) <= 0, startDate, endDate)))
                            .Cells(CInt(row), 15).SetValue(Val(columns1(18).ToString()))
                            ' This check compares against a different decoded value than the sheet
                            ' choice above. In that mode a blank field 26 is replaced by a decoded
                            ' default in column 9.
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                .Cells(CInt(row), 9).SetValue(IIf(Len(Trim(columns1(26))) <= 0, StringDecoder.ReadString(955), columns1(26)))
                            Else
                                .Cells(CInt(row), 9).SetValue(Trim(columns1(26)))
                            End If
                            .Cells(CInt(row), 16).SetValue("")
                            .Cells(CInt(row), 17).SetValue(paymentmode)
                            .Cells(CInt(row), 18).SetValue(Val(payreferencenumber))
                            .Cells(CInt(row), 19).SetValue(columns1(29))
                            ' Columns 10 to 12 hold fields 13 to 15 as numbers, and columns 13 and
                            ' 24 hold their sum. "100", "20" and "5" give 125, and blanks count as
                            ' 0.
                            .Cells(CInt(row), 12).SetValue(Val(columns1(15).ToString()))
                            .Cells(CInt(row), 11).SetValue(Val(columns1(14).ToString()))
                            .Cells(CInt(row), 10).SetValue(Val(columns1(13).ToString()))
                            .Cells(CInt(row), 13).SetValue(Val(columns1(15).ToString()) + Val(columns1(14).ToString()) + Val(columns1(13).ToString()))
                            ' Column 20 gets field 34 in upper case when it exists and a decoded
                            ' default otherwise.
                            If columns1.Count() > 34 Then
                                .Cells(CInt(row), 20).SetValue(UCase(Trim(columns1(34))))
                            Else
                                .Cells(CInt(row), 20).SetValue(StringDecoder.ReadString(29794))
                            End If
                            ' An empty payrowno gives 0 here.
                            .Cells(CInt(row), 21).SetValue(Val(payrowno))
                            ' The current _balanceAmount is written to both column 22 and column
                            ' 49.
                            .Cells(CInt(row), 22).SetValue(_balanceAmount)
                            .Cells(CInt(row), 23).SetValue(columns1(9))
                            .Cells(CInt(row), 24).SetValue(Val(columns1(15).ToString()) + Val(columns1(14).ToString()) + Val(columns1(13).ToString()))
                            .Cells(CInt(row), 25).SetValue(Val(columns1(18).ToString()))
                            ' Lines with more than 38 fields fill columns 42 to 45 and 54 to 57
                            ' from fields 35 to 38, but only in the mode checked inside. Lines
                            ' with more than 42 fields also fill columns 30 and 34 to 36 from
                            ' fields 39 to 42.
                            If columns1.Count() > 38 Then
                                If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                    .Cells(CInt(row), 54).SetValue(UCase(Trim(columns1(35))))
                                    .Cells(CInt(row), 55).SetValue(UCase(Trim(columns1(36))))
                                    .Cells(CInt(row), 56).SetValue(UCase(Trim(columns1(37))))
                                    .Cells(CInt(row), 57).SetValue(UCase(Trim(columns1(38))))
                                    .Cells(CInt(row), 42).SetValue(UCase(Trim(columns1(35))))
                                    .Cells(CInt(row), 43).SetValue(GetRemittanceName(Trim(columns1(36).ToString())))
                                    .Cells(CInt(row), 44).SetValue(UCase(Trim(columns1(37).ToString())))
                                    .Cells(CInt(row), 45).SetValue(ResolveUpperLabel(Trim(columns1(38).ToString())))
                                End If
                                If columns1.Count() > 42 Then
                                    .Cells(CInt(row), 34).SetValue(UCase(Trim(columns1(39))))
                                    .Cells(CInt(row), 35).SetValue(Trim(columns1(40)))
                                    .Cells(CInt(row), 30).SetValue(UCase(Trim(columns1(41))))
                                    .Cells(CInt(row), 36).SetValue(Trim(columns1(42).ToString()))
                                End If
                            End If
                            .Cells(CInt(row), 37).SetValue(Val(columns1(13).ToString()))
                            .Cells(CInt(row), 38).SetValue(Val(columns1(14).ToString()))
                            .Cells(CInt(row), 39).SetValue(Val(columns1(15).ToString()))
                            .Cells(CInt(row), 49).SetValue(_balanceAmount)
                            .Cells(CInt(row), 50).SetValue(columns1(31).ToString())
                            .Cells(CInt(row), 27).SetValue("")
                            ' A field 31 value above 1 puts a decoded marker in red in column 40,
                            ' and otherwise the column is cleared. A field 31 equal to the decoded
                            ' default turns column 2 red instead.
                            If Val(columns1(31).ToString()) > 1 Then
                                .Cells(CInt(row), 40).SetValue(StringDecoder.ReadString(21832))
                                .Cells(CInt(row), 40).Font.Color = Color.Red
                            Else
                                .Cells(CInt(row), 40).SetValue("")
                            End If
                            ' Column 2 turns red only when Newconsolfile returns True and field
                            ' 30, upper-cased, equals the first decoded value.
                            If Newconsolfile() Then
                                If Newconsolfile() And UCase(Trim(columns1(30))) = StringDecoder.ReadString(955) Then
                                    .Cells(CInt(row), 2).Font.Color = Color.Red
                                End If
                            End If
                            If Trim(columns1(31).ToString()) = StringDecoder.ReadString(21330) Then
                                .Cells(CInt(row), 2).Font.Color = Color.Red
                            End If
                            ' row moves on only for summary records. _rowCount counts them too and
                            ' is not reset in this method.
                            row = row + 1
                            _rowCount = _rowCount + 1
                        End With
                        ' The next summary line in the same group starts from one more than this
                        ' value, unless its own field 4 differs.
                        _balanceAmount = _balanceAmount + 1

                    Case StringDecoder.ReadString(987)
                        ' _roundedAmount is incremented before the ReDim. If it starts at 0, the
                        ' first salary record lands at index 1 and index 0 stays empty.
                        _salaryAmount = _salaryAmount + 1
                        _roundedAmount = _roundedAmount + 1
                        ReDim Preserve _salaryRecordsBackup(CInt(_roundedAmount))
                        ' SerialNo is the record's own array index as text.
                        _salaryRecordsBackup(CInt(_roundedAmount)).SerialNo = CStr(_roundedAmount)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col03 = columns1(3)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col06 = columns1(6)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col07 = columns1(7)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col08 = columns1(8)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col09 = columns1(9)
                        ' Non-empty fields 10 and 11 are reformatted from their day-first 2+2+4
                        ' layout. A non-empty value shorter than eight characters throws.
                        If Len(columns1(10)) > 0 Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col10 = Format(DateTime.ParseExact(columns1(10).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(10).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(10).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(30839))
                        End If
                        If Len(columns1(11)) > 0 Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col11 = Format(DateTime.ParseExact(columns1(11).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(11).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(11).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(30839))
                        End If
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col12 = columns1(12)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col16 = columns1(16)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col17 = columns1(17)
                        ' Col17B copies field 17 alongside Col17.
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col17B = columns1(17)
                        ' For report years after 2012, Col38 is resolved in three steps. It takes
                        ' field 38, or field 39 if that is blank. If it is then neither of the two
                        ' decoded values, it takes field 39, and if it still isn't one of them it
                        ' becomes the first value. For example, field 38 "X" with a blank field 39
                        ' ends as the first value.
                        If RowCounter.ReportYear > 2012 Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col18 = columns1(18)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col21 = columns1(21)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col34 = columns1(34)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col35 = columns1(35)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col22 = columns1(22)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col23 = columns1(23)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col37 = columns1(37)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col36 = columns1(36)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col38 = columns1(38)
                            If UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).Col38)) = "" Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col38 = columns1(39)
                            End If
                            If UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).Col38)) <> StringDecoder.ReadString(958) And UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).Col38)) <> StringDecoder.ReadString(955) Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col38 = columns1(39)
                            End If
                            If UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).Col38)) <> StringDecoder.ReadString(958) And UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).Col38)) <> StringDecoder.ReadString(955) Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col38 = StringDecoder.ReadString(955)
                            End If
                        Else
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col18 = columns1(18)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col21 = columns1(21)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col22 = columns1(22)
                        End If
                        ' Col16 is overwritten with field 22, replacing the field 16 copied above.
                        ' Deduction lines may replace it again with a sum.
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col16 = columns1(22)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col24 = columns1(24)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col23B = columns1(23)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col24B = columns1(24)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col25 = columns1(25)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col26 = columns1(26)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col27 = columns1(27)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col28 = columns1(28)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col29 = columns1(29)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col18B = columns1(18)
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col31 = columns1(31)
                        ' For report years after 2015, the line needs at least 67 fields, because
                        ' field 66 is read. Col39 is field 39, or field 40 when that is one of the
                        ' two decoded values.
                        If RowCounter.ReportYear > 2015 Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col39 = columns1(39)
                            If UCase(Trim(columns1(40))) = StringDecoder.ReadString(958) Or UCase(Trim(columns1(40))) = StringDecoder.ReadString(955) Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col39 = columns1(40)
                            End If
                            ' When field 40 is one of the two decoded values, Col36 to Col39 are
                            ' reloaded from the raw fields. That replaces the three-step Col38
                            ' result above with field 38 unchanged.
                            If Trim(columns1(40)) = StringDecoder.ReadString(955) Or Trim(columns1(40)) = StringDecoder.ReadString(958) Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col36 = columns1(36)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col37 = columns1(37)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col38 = columns1(38)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col39 = columns1(39)
                            End If
                            ' CInt throws on a blank or non-numeric field 40 or field 50.
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col40 = CInt(columns1(40))
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col41 = columns1(41)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col42 = columns1(42)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col43 = columns1(43)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col44 = columns1(44)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col45 = columns1(45)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col46 = columns1(46)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col47 = columns1(47)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col48 = columns1(48)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col49 = columns1(49)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col50 = CInt(columns1(50))
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col51 = columns1(51)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col52 = columns1(52)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col53 = columns1(53)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col54 = columns1(54)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col55 = columns1(55)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col56 = columns1(56)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col57 = columns1(57)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col58 = columns1(58)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col59 = columns1(59)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col60 = columns1(60)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col61 = columns1(61)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col62 = columns1(62)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col63 = columns1(63)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col64 = columns1(64)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col65 = columns1(65)
                            _salaryRecordsBackup(CInt(_roundedAmount)).Col66 = columns1(66)
                            ' Fields 61 and 62 are first copied raw and then, when non-empty,
                            ' replaced with their reformatted day-first dates.
                            If Len(columns1(61)) > 0 Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col61 = Format(DateTime.ParseExact(columns1(61).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(61).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(61).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(30839))
                            End If
                            If Len(columns1(62)) > 0 Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col62 = Format(DateTime.ParseExact(columns1(62).ToString().Substring(0, 2) & StringDecoder.ReadString(356) & columns1(62).ToString().Substring(2, 2) & StringDecoder.ReadString(356) & columns1(62).ToString().Substring(4, 4), "dd" & StringDecoder.ReadString(356) & "MM" & StringDecoder.ReadString(356) & "yyyy", Globalization.CultureInfo.InvariantCulture), StringDecoder.ReadString(30839))
                            End If
                        End If
                        ' For report years after 2017, Col67 to Col78 come from fields 67 to 78
                        ' only when the line has at least 79 fields.
                        If RowCounter.ReportYear > 2017 Then
                            ' Lines with fewer than 79 fields get the same default value in
                            ' Col67 to Col78.
                            If columns1.Count() < 79 Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col67 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col68 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col69 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col70 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col71 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col72 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col73 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col74 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col75 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col76 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col77 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col78 = StringDecoder.ReadString(1013)
                            Else
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col67 = columns1(67)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col68 = columns1(68)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col69 = columns1(69)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col70 = columns1(70)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col71 = columns1(71)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col72 = columns1(72)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col73 = columns1(73)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col74 = columns1(74)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col75 = columns1(75)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col76 = columns1(76)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col77 = columns1(77)
                                _salaryRecordsBackup(CInt(_roundedAmount)).Col78 = columns1(78)
                            End If
                            ' A zero or blank Col67 takes Col34 when Col34 is positive. Col34 is
                            ' always set on this path, because years above 2017 also passed the
                            ' 2012 check.
                            If Val(_salaryRecordsBackup(CInt(_roundedAmount)).Col34) > 0 Then
                                If Val(_salaryRecordsBackup(CInt(_roundedAmount)).Col67) = 0 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).Col67 = _salaryRecordsBackup(CInt(_roundedAmount)).Col34
                                End If
                            End If
                        End If

                    ' Deduction lines attach to the newest salary entry, with field 5 choosing the
                    ' slot and field 6 giving the value. Col16 becomes the sum of DeductionA and
                    ' DeductionB after each line. "1000" and "500" give "1500", and DeductionC is
                    ' not included.
                    Case StringDecoder.ReadString(1022)
                        Select Case columns1(5)
                            Case StringDecoder.ReadString(1029)
                                _salaryRecordsBackup(CInt(_roundedAmount)).DeductionA = columns1(6)
                            Case StringDecoder.ReadString(1042)
                                _salaryRecordsBackup(CInt(_roundedAmount)).DeductionB = columns1(6)
                            Case StringDecoder.ReadString(1057)
                                _salaryRecordsBackup(CInt(_roundedAmount)).DeductionC = columns1(6)
                        End Select
                        _salaryRecordsBackup(CInt(_roundedAmount)).Col16 = CStr(Val(_salaryRecordsBackup(CInt(_roundedAmount)).DeductionA) + Val(_salaryRecordsBackup(CInt(_roundedAmount)).DeductionB))

                    ' Other-amount lines also attach to the newest salary entry. Two of the codes
                    ' both write OtherAmount2, so whichever comes later in the file wins.
                    Case StringDecoder.ReadString(1070)
                        Select Case columns1(5)
                            Case StringDecoder.ReadString(1077)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount1 = columns1(6)
                            Case StringDecoder.ReadString(1088)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount2 = columns1(6)
                            Case StringDecoder.ReadString(1099)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount2 = columns1(6)
                            Case StringDecoder.ReadString(1110)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount3 = columns1(6)
                            Case StringDecoder.ReadString(1123)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount4 = columns1(6)
                            Case StringDecoder.ReadString(1130)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount5 = columns1(6)
                            Case StringDecoder.ReadString(1141)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount6 = columns1(6)
                            Case StringDecoder.ReadString(1158)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount7 = columns1(6)
                            Case StringDecoder.ReadString(1177)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount8 = columns1(6)
                            Case StringDecoder.ReadString(1194)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount9 = columns1(6)
                            Case StringDecoder.ReadString(1201)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount10 = columns1(6)
                            Case StringDecoder.ReadString(1208)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount11 = columns1(6)
                            Case StringDecoder.ReadString(1215)
                                _salaryRecordsBackup(CInt(_roundedAmount)).OtherAmount12 = columns1(6)
                        End Select

                End Select

                ' Blank lines return to the top of the loop before this point, so only non-blank
                ' lines count towards the trim interval.
                rowno = rowno + 1
                columns1 = Nothing

                If rowno = totalrecreducebyn400000 Then
                    rowno = 0

                    Try
                        ' The trim is attempted only on Windows NT-family platforms.
                        If System.Environment.OSVersion.Platform = PlatformID.Win32NT Then
                            AppStartup.WriteLog(StringDecoder.ReadString(29075), StringDecoder.ReadString(30049) & row, StringDecoder.ReadString(29230))

                            ' Passing -1 for both sizes to SetProcessWorkingSetSize asks Windows
                            ' to page out as much of the process's working set as it can. The
                            ' result is a success flag and is not checked.
                            Dim prevprocessid As Integer = SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)

                            AppStartup.WriteLog(StringDecoder.ReadString(29301), StringDecoder.ReadString(30146), StringDecoder.ReadString(29230))
                        End If
                    Catch ex As Exception
                        ' A failed trim is only logged, and the import carries on with the next
                        ' line.
                        AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(30207), StringDecoder.ReadString(29230))
                    End Try

                End If
            End While

            ' The reader is closed before FillExcelSheet runs. Finally disposes it again, which
            ' does nothing more.
            fileReader.Close()
            fileReader.Dispose()
            recdrow = 3
            ' _isBusy is set before FillExcelSheet and is not cleared in this method.
            _isBusy = True
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(30258))
            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(30414) & row, StringDecoder.ReadString(29230))
            ' FillExcelSheet runs after every line has been parsed and is still inside the
            ' BeginUpdate batch, so its writes are applied together with the import's.
            FillExcelSheet()
            AppStartup.WriteLog(StringDecoder.ReadString(30946), StringDecoder.ReadString(31263), StringDecoder.ReadString(29230))

        Catch ex As Exception
            ' Any exception in the import is logged, together with the next summary row, and
            ' shown. Values already written to the sheets stay there.
            AppStartup.WriteLog(ex.Message, Me.Name, StringDecoder.ReadString(29230) & row)
            MsgBox(ex.Message)
        Finally
            ' This disposal covers the early Exit Sub paths and exceptions, where the Close above
            ' was never reached.
            If fileReader IsNot Nothing Then
                fileReader.Dispose()
            End If
            ' EndUpdate is the only place the batch is closed. Leaving it out on any exit path
            ' would keep the document suspended.
            If batchOpen Then AppStartup.SourceWorkbook.EndUpdate()
        End Try

    End Sub
End Class
