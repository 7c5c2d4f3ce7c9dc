Imports System.IO
Imports Activation
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads one record per line and dispatches on the record type in field 1. The order of
    ''' records matters: a detail record must set the year and archive sheet first. Item records
    ''' append report rows, summary records use the last item record, and fee and charge records
    ''' write into the row of the latest archive record. Any exception ends the whole import in
    ''' the outer Catch, and rows already written stay in the workbook.
    ''' </summary>
    Private Sub ImportExcelFile3()
        ' These Doubles live for the whole call. Each archive record clears the amounts that
        ' its fee and charge lines set, and netAmount is set by the pre-2013 archive branch.
        Dim receivedAmount, stampAmount, otherAmount4, otherAmount5, otherAmount3, taxAmount, otherAmount1, otherAmount2, otherAmount6, chargeRevised, chargeAmount, serviceAmount, serviceRevised, depositAmount, depositRevised, outstandingAmount, outstandingCharges, outstandingTax, netAmount, linesRead As Double
        ' The reader is declared outside the Try so the Finally block can reach it. It stays
        ' Nothing until the input file is opened, and the Finally block tests for that before
        ' disposing.
        Dim reader As StreamReader = Nothing
        ' batchOpen is True only while BeginUpdate has run without a matching EndUpdate. The
        ' Finally block ends the batch when this is still True, so an early Exit Sub or an
        ' exception does not leave the workbook inside an update. The normal path clears it before
        ' calling EndUpdate itself, so the batch ends once.
        Dim batchOpen As Boolean = False
        Try
            ' Group numbers are remembered per call, while _rowCount and _balanceAmount are
            ' fields that persist between calls.
            Dim groupMap As New Dictionary(Of String, Integer)
            ' The dialog object is created on every call, but it is only shown when no input path
            ' is already set.
            Dim openDialog As New OpenFileDialog
            ' groupValue holds the group number found for a summary record's key, and 0 when the
            ' key is not in groupMap. The existing rule treats a stored 0 the same as a missing
            ' key.
            Dim groupValue As Double
            ' summarySerial numbers summary rows within this call only. It is raised before each
            ' write, so the first summary row gets 1, and it is written to column 0 of the summary
            ' sheet.
            Dim summarySerial As Double = 0
            ' computedAmount is scratch space for the archive branches and the pre-2013 fee
            ' recalculation. It is built from a cell's displayed text plus another amount, then
            ' written back as a number.
            Dim computedAmount As Double = 0
            ' baseAmount is reset and set from field 12 by each archive record. The fee lines for
            ' 2013 to 2017 and for earlier years subtract the fee amounts from it, so a fee line
            ' uses the base of the most recent archive record.
            Dim baseAmount As Double = 0
            ' sheetName is set only when a detail record's field 17 matches the code. It holds the
            ' same decoded name that is shown, and that name is then used to fetch
            ' AppStartup.ArchiveSheet.
            Dim sheetName As String = ""
            ' statusText collects the resolved status of each archive record before it is written
            ' to its column. It is reset at the start of every resolution, so nothing carries over
            ' from the previous record.
            Dim statusText As String = ""
            Dim statusTextAlt As String = ""
            ' _salaryAmount is cleared here and raised once per archive record, so it counts the
            ' archive records of this call only. _roundedAmount, which is raised beside it, is not
            ' cleared.
            _salaryAmount = 0
            ' AppStartup.ErrorText doubles as the input path. A value already set skips the
            ' dialog, and a cancelled dialog leaves it empty and ends the method.
            If AppStartup.ErrorText = "" Then
                ' The filter comes from the decoder and limits which files the dialog lists. It
                ' does not check the contents of the chosen file.
                openDialog.Filter = StringDecoder.ReadString(1)
                ' ShowDialog blocks until the user closes the dialog. Only the OK result stores
                ' the chosen path, so Cancel or closing the window leaves ErrorText empty.
                If openDialog.ShowDialog = DialogResult.OK Then
                    AppStartup.ErrorText = openDialog.FileName
                End If
            End If
            ' This exit comes before BeginUpdate and before the reader is opened. The Finally
            ' block still runs, but batchOpen is False and reader is Nothing, so it has nothing to
            ' undo.
            If AppStartup.ErrorText = "" Then Exit Sub
            ' taxRevised is cleared by every archive record and by every tax charge line before
            ' that line's length is checked. An 8-field tax line sets it to 0 explicitly.
            Dim taxRevised As Double
            ' Item rows advance before writing and start at index 3. Summary rows are written
            ' first and then advance, starting at index 2. Archive rows advance before writing
            ' and start at index 2. Cells indexes are zero-based, so these are sheet rows 4, 3
            ' and 3.
            Dim detailRow As Double = 2
            ' summaryRow is both the write index and the value shown in the progress and log
            ' messages. It is raised after each summary row, so it always names the next row to be
            ' written.
            Dim summaryRow As Double = 2
            ' archiveRow is raised before each archive write. Fee and charge lines never move it,
            ' so they always write into the row of the latest archive record.
            Dim archiveRow As Double = 1
            ' feePending, feeReceived and feeWrittenOff are cleared by each archive record and by
            ' each fee line. After a fee line, at most one of them is non-zero.
            Dim feePending As Double = 0
            Dim feeReceived As Double = 0
            Dim feeWrittenOff As Double = 0
            ' batchSize is compared with linesRead by equality only. A value that linesRead never
            ' reaches, such as 0, a negative number or a fraction, means the working set is never
            ' trimmed during the read.
            Dim batchSize As Double
            Try
                ' The batch size is the first line of a settings file beside the executable. A
                ' missing file is created with a default line and 400000 is used. Any read or
                ' parse error also falls back to 400000.
                If IO.File.Exists(Application.StartupPath & StringDecoder.ReadString(29462)) Then
                    ' The settings path is the startup folder joined with a decoded name. Only the
                    ' first line of the file is read. Any further lines are ignored.
                    Dim settingsReader As New StreamReader(Application.StartupPath & StringDecoder.ReadString(29462))
                    Dim settingsLine As String = settingsReader.ReadLine()
                    ' The settings reader is closed before CDbl runs, so a line that fails to
                    ' parse does not leave the file open when control jumps to the Catch.
                    settingsReader.Close()
                    settingsReader.Dispose()
                    ' CDbl parses with the current culture's number format and throws on text that
                    ' is not a number. That throw is caught just below and gives the default batch
                    ' size.
                    batchSize = CDbl(settingsLine)
                Else
                    ' Creating the StreamWriter creates the settings file. The default line
                    ' written here comes from the decoder, but this call uses the literal 400000
                    ' and does not parse what it wrote.
                    Dim settingsWriter As New StreamWriter(Application.StartupPath & StringDecoder.ReadString(29462))
                    settingsWriter.WriteLine(StringDecoder.ReadString(29497))
                    settingsWriter.Close()
                    settingsWriter.Dispose()
                    ' On a later call the file exists, so its first line, the default written
                    ' above, is parsed instead of this literal.
                    batchSize = 400000
                End If
            Catch ex As Exception
                ' This Catch covers the existence check, the read, the file creation and the
                ' parse. Any failure leaves the default, and the import carries on.
                batchSize = 400000
            End Try
            ' _batchSize receives the batch size.
            _batchSize = batchSize

            ' The document of the form's spreadsheet control is stored in AppStartup, and every
            ' sheet reference below is taken from that shared workbook rather than from the
            ' control.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' ReportSheet receives one row per item record, and SummarySheet receives one row per
            ' summary record. Both are looked up by decoded name each call.
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
            ' All cell writes below run inside this update batch.
            AppStartup.SourceWorkbook.BeginUpdate()
            ' The flag is set immediately after BeginUpdate, so any exception from here on is
            ' followed by exactly one EndUpdate in the Finally block.
            batchOpen = True

            ' The path was chosen above or was already set in ErrorText. If the file cannot be
            ' opened, the exception goes to the outer Catch, and the Finally block ends the batch
            ' opened just before.
            reader = New StreamReader(AppStartup.ErrorText)

            ' The start of the read is logged once, before any line is processed.
            AppStartup.WriteLog(StringDecoder.ReadString(29574), StringDecoder.ReadString(29104), StringDecoder.ReadString(29605))

            ' The loop ends at end of stream, on an Exit Sub from a rejected detail record, or on
            ' any exception. Only reaching end of stream leads to FillExcelSheet.
            While Not reader.EndOfStream

                ' Field 0 is never read, and field 1 is the record type. A blank line splits
                ' into a single empty element and is skipped.
                Dim fields() As String = Split(reader.ReadLine, StringDecoder.ReadString(206), -1, CompareMethod.Text)
                ' UBound below 1 means fewer than two fields, so there is no record type to test
                ' in field 1.
                If UBound(fields) < 1 Then Continue While

                ' Header record. The record types are tested in a fixed order, and a line whose
                ' type matches none of them writes nothing but still counts toward linesRead.
                If fields(1) = StringDecoder.ReadString(209) Then

                    ' The header reads field 14 unconditionally, so a header with fewer than 15
                    ' fields throws. By then fields 2, 4, 6 and 9 have already been stored.
                    _validationResult.CompanyCode = fields(2)
                    _validationResult.HeaderDate = fields(4)
                    _validationResult.BatchNumber = fields(6)
                    _validationResult.Currency = fields(9)
                    ' The status depends on field 14 being exactly 20 characters long,
                    ' untrimmed.
                    If Len(fields(14)) = 20 Then
                        ' The two status values are decoded strings, chosen only by the length
                        ' test above and not by the content of field 14.
                        _validationResult.HeaderStatus = StringDecoder.ReadString(214)
                    Else
                        _validationResult.HeaderStatus = StringDecoder.ReadString(223)
                    End If
                    ' The note is kept only when it has non-space content, and it is stored
                    ' untrimmed.
                    If Trim(fields(14)) <> "" Then
                        _validationResult.HeaderNote = fields(14)
                    Else
                        _validationResult.HeaderNote = ""
                    End If

                ElseIf fields(1) = StringDecoder.ReadString(234) Then

                    ' RecordMode is stored before it is compared, so a rejected file still leaves
                    ' the new mode in _reportSettings.
                    _reportSettings.RecordMode = fields(4)
                    ' A mode that differs from AppStartup.DownloadUrl stops the import at this
                    ' record. Rows already written stay in the sheets.
                    If _reportSettings.RecordMode <> AppStartup.DownloadUrl Then
                        ' The message box is modal. After it closes, Exit Sub runs the Finally
                        ' block, which ends the batch and disposes the reader, and FillExcelSheet
                        ' is not called.
                        MsgBox(StringDecoder.ReadString(239))
                        Exit Sub
                    End If
                    ' The detail branch reads indexes up to 47 without a length check, so a
                    ' matching detail record with fewer than 48 fields throws and ends the import.
                    _reportSettings.AccountCode = fields(12)
                    _reportSettings.AccountName = fields(14)
                    _reportSettings.Department = fields(15)
                    _reportSettings.DetailFullPeriod = fields(16)
                    ' The report year is the first four characters of field 16. For example,
                    ' "20172018" gives 2017. A non-numeric start makes CInt throw, which ends
                    ' the import.
                    RowCounter.ReportYear = CInt(Strings.Left(_reportSettings.DetailFullPeriod, 4))

                    ' Fields 17 to 43 are copied as raw strings. Only fields 25 and 39 go through
                    ' GetStateName, and field 31 is trimmed and upper-cased.
                    _reportSettings.DetailField17 = fields(17)
                    _reportSettings.DetailField18 = fields(18)
                    _reportSettings.DetailField19 = fields(19)
                    _reportSettings.DetailField20 = fields(20)
                    _reportSettings.DetailField21 = fields(21)
                    _reportSettings.DetailField22 = fields(22)
                    _reportSettings.DetailField23 = fields(23)
                    _reportSettings.DetailField24 = fields(24)
                    ' GetStateName receives the raw field 25, and its result is stored in place of
                    ' the field text.
                    _reportSettings.DetailStateName = GetStateName(fields(25))
                    _reportSettings.DetailField26 = fields(26)
                    _reportSettings.DetailField27 = fields(27)
                    _reportSettings.DetailField28 = fields(28)
                    _reportSettings.DetailField29 = fields(29)
                    _reportSettings.DetailField30 = fields(30)
                    ' Upper-case and Trim are applied so that later comparisons on the category
                    ' ignore case and surrounding spaces.
                    _reportSettings.DetailCategory = Trim(UCase(fields(31)))
                    _reportSettings.DetailField32 = fields(32)
                    _reportSettings.DetailField33 = fields(33)
                    _reportSettings.DetailField34 = fields(34)
                    _reportSettings.DetailField35 = fields(35)
                    _reportSettings.DetailField36 = fields(36)
                    _reportSettings.DetailField37 = fields(37)
                    _reportSettings.DetailField38 = fields(38)
                    _reportSettings.DetailStateNameAlt = GetStateName(fields(39))
                    _reportSettings.DetailField40 = fields(40)
                    _reportSettings.DetailField41 = fields(41)
                    _reportSettings.DetailField42 = fields(42)
                    _reportSettings.DetailField43 = fields(43)
                    _reportSettings.DetailReference = fields(47)

                    ' The extra fields are copied only when there are at least 61 fields. Shorter
                    ' records leave DetailExtraA and Note2 to Note7 holding whatever an earlier
                    ' detail record set.
                    If UBound(fields) >= 60 Then
                        _reportSettings.DetailExtraA = fields(54)
                        _reportSettings.Note2 = fields(55)
                        _reportSettings.Note3 = fields(56)
                        _reportSettings.Note4 = fields(57)
                        _reportSettings.Note5 = fields(58)
                        _reportSettings.Note6 = fields(59)
                        _reportSettings.Note7 = fields(60)
                    End If
                    ' A detail record is accepted only if field 7 or field 8 is exactly 15
                    ' characters long, counting any spaces.
                    If Not (Len(fields(7)) = 15 Or Len(fields(8)) = 15) Then
                        ' A rejected record exits after all the settings above, including
                        ' ReportYear, have been stored. The Finally block still closes the batch
                        ' and the reader.
                        MsgBox(StringDecoder.ReadString(275))
                        Exit Sub
                    End If

                    ' The start and end texts are stored untrimmed, so they keep the spacing that
                    ' the 15-character test counted.
                    _reportSettings.DetailStartText = fields(7)
                    _reportSettings.DetailEndText = fields(8)
                    ' Val reads the leading number of field 13, so an empty field gives 0 and no
                    ' exception.
                    _reportSettings.AmountValue = Val(fields(13))
                    _reportSettings.DetailField30 = fields(30)
                    ' Field 45 is copied as it stands into DetailNote.
                    _reportSettings.DetailNote = fields(45)

                    ' Val then CStr normalises the code. For example, "00042" becomes "42" and
                    ' an empty field becomes "0".
                    _reportSettings.DetailCodeText = CStr(Val(fields(42)))

                    ' Exactly one of the three archive sheets is shown, chosen by report year.
                    ' When field 17 does not match, all three are hidden and ArchiveSheet
                    ' keeps whatever it held before, yet archive and charge records still
                    ' write to it.
                    If _reportSettings.DetailField17 = StringDecoder.ReadString(15050) Then

                        ' These year bounds (2018 and later, 2013 to 2017, before 2013) decide
                        ' the column layout of every archive, fee and charge record below.
                        ' They must change together with those branches.
                        If RowCounter.ReportYear >= 2018 Then
                            ' Each branch shows one sheet and hides the other two by decoded name.
                            ' sheetName gets the same name as the visible sheet and is looked up
                            ' again just below.
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630)).Visible = True
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663)).Visible = False
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700)).Visible = False
                            sheetName = StringDecoder.ReadString(29630)
                        ElseIf RowCounter.ReportYear >= 2013 Then
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663)).Visible = True
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630)).Visible = False
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700)).Visible = False
                            sheetName = StringDecoder.ReadString(29663)
                        Else
                            ' In this branch sheetName is set before the visibility changes. The
                            ' order has no effect, because sheetName is only read after the If.
                            sheetName = StringDecoder.ReadString(29700)
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630)).Visible = False
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663)).Visible = False
                            AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700)).Visible = True
                        End If
                        ' ArchiveSheet keeps this sheet for all following archive, fee and charge
                        ' records until the next detail record whose field 17 matches replaces it.
                        AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(sheetName)
                    Else

                        ' All three archive sheets are hidden here. AppStartup.ArchiveSheet is not
                        ' assigned in this branch.
                        AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630)).Visible = False
                        AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663)).Visible = False
                        AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700)).Visible = False
                    End If

                ElseIf fields(1) = StringDecoder.ReadString(927) Then

                    ' The wait message is cleared and then reset with the progress text, so each
                    ' item record shows its own index.
                    AppStartup.ShowWaitMessage("")

                    ' The array grows by one slot per item record, and ReDim Preserve copies
                    ' the whole array each time. Neither the array nor _recordIndex is reset
                    ' in this method, so a second import continues after the first.
                    ReDim Preserve _errorRecords(_recordIndex)
                    ' The progress text shows the zero-based slot that is about to be filled,
                    ' which equals the number of item records stored before this one.
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(29727) & CStr(_recordIndex))

                    ' CInt throws on a non-integer item number, which ends the import.
                    _errorRecords(_recordIndex).ItemNumber = CInt(fields(3))
                    ' These item fields are kept in the array so that the following summary
                    ' records can read the latest item through _recordIndex - 1.
                    _errorRecords(_recordIndex).ItemField11 = fields(11)
                    _errorRecords(_recordIndex).ItemField26 = fields(26)
                    _errorRecords(_recordIndex).ItemField20 = fields(20)
                    _errorRecords(_recordIndex).ItemField5 = fields(5)

                    ' _consolCode is overwritten by every item record, so it always holds field 22
                    ' of the most recent one.
                    _consolCode = fields(22)

                    ' The local name refers to AppStartup.ReportSheet. Every cell of this item's
                    ' row is written through it, and it is cleared at the end of the branch.
                    Dim targetSheet As DevExpress.Spreadsheet.Worksheet = AppStartup.ReportSheet
                    detailRow = detailRow + 1

                    ' An item record reads indexes up to 37 without a length check, so it needs at
                    ' least 38 fields. The item number goes into column 0 as text, while the array
                    ' keeps it as the Integer parsed above.
                    targetSheet.Cells(detailRow, 0).SetValue(fields(3).ToString())

                    ' When field 36 matches the code, columns 12 and 13 are filled from fields
                    ' 11 and 13 by which of them is present. The first test does not trim
                    ' field 13, so an all-space value falls through to the later branches.
                    ' When neither field has a value, no branch matches and both columns keep
                    ' their contents.
                    If fields(36).ToString.ToUpper = StringDecoder.ReadString(958) Then
                        ' Calling ToUpper on the field and comparing with "" is the same as
                        ' testing for an empty field. Case plays no part in this test.
                        If fields(13).ToString.ToUpper = "" And fields(11).ToString.ToUpper <> "" Then

                            targetSheet.Cells(detailRow, 13).SetValue(fields(11).ToString())
                            ' When only one of fields 11 and 13 is present, its value goes to
                            ' column 13, and column 12 gets the decoded placeholder string.
                            targetSheet.Cells(detailRow, 12).SetValue(StringDecoder.ReadString(29794))

                        ElseIf fields(13).ToString.Trim <> "" And fields(11).ToString.Trim = "" Then

                            targetSheet.Cells(detailRow, 13).SetValue(fields(13).ToString())
                            targetSheet.Cells(detailRow, 12).SetValue(StringDecoder.ReadString(29794))

                        ElseIf fields(13).ToString.Trim <> "" And fields(11).ToString.Trim <> "" Then

                            ' When both fields are present, field 13 goes to column 13 and field
                            ' 11 to column 12, with no placeholder.
                            targetSheet.Cells(detailRow, 13).SetValue(fields(13).ToString())
                            targetSheet.Cells(detailRow, 12).SetValue(fields(11).ToString())
                        End If
                    Else
                        ' For any other value of field 36, both fields are copied as they stand,
                        ' empty or not.
                        targetSheet.Cells(detailRow, 12).SetValue(fields(11).ToString())
                        targetSheet.Cells(detailRow, 13).SetValue(fields(13).ToString())
                    End If

                    ' Dates are eight characters, day, month and year, for example "05042019"
                    ' gives 05, 04 and 2019. They are joined with the separator string and
                    ' stored as text. A shorter value makes Substring throw.
                    If Len(fields(17)) > 0 Then
                        Dim dayPart, monthPart, yearPart As String
                        ' Substring uses zero-based positions. For example, "05042019" yields "05"
                        ' from 0, "04" from 2 and "2019" from 4.
                        dayPart = fields(17).ToString.Substring(0, 2)
                        monthPart = fields(17).ToString.Substring(2, 2)
                        yearPart = fields(17).ToString.Substring(4, 4)
                        ' Columns 10 and 26 receive the same joined text, so they stay equal for
                        ' every item row that has a date.
                        targetSheet.Cells(detailRow, 10).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                        targetSheet.Cells(detailRow, 26).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                    End If
                    ' Val reads the leading number and ignores the rest. An empty field gives
                    ' 0, "12abc" gives 12 and "1,000" gives 1.
                    targetSheet.Cells(detailRow, 8).SetValue(Val(fields(35).ToString))
                    ' Field 15 is copied as text to both column 9 and column 25.
                    targetSheet.Cells(detailRow, 9).SetValue(fields(15).ToString)
                    ' Fields 21 to 25 fill columns 1 to 5, except that field 24 goes to column 4
                    ' and field 25 to column 5. All go through Val, so blank fields become 0.
                    targetSheet.Cells(detailRow, 4).SetValue(Val(fields(24).ToString))
                    ' Field 26 is written as a number to columns 7, 17 and 24, and the raw text is
                    ' also kept in the item array as ItemField26.
                    targetSheet.Cells(detailRow, 17).SetValue(Val(fields(26).ToString))

                    targetSheet.Cells(detailRow, 7).SetValue(Val(fields(26).ToString))
                    targetSheet.Cells(detailRow, 1).SetValue(Val(fields(21).ToString))
                    targetSheet.Cells(detailRow, 2).SetValue(Val(fields(22).ToString))
                    targetSheet.Cells(detailRow, 3).SetValue(Val(fields(23).ToString))
                    targetSheet.Cells(detailRow, 5).SetValue(Val(fields(25).ToString))

                    ' Fields 39 and 40 exist only when UBound is at least 40. Shorter records
                    ' get the placeholder and an empty column 15.
                    If UBound(fields) >= 40 Then
                        ' A value of 0, a negative value or a value that starts with no digits all
                        ' give the placeholder instead of a number in column 6.
                        If Val(fields(39).ToString) > 0 Then
                            targetSheet.Cells(detailRow, 6).SetValue(Val(fields(39).ToString))
                        Else
                            targetSheet.Cells(detailRow, 6).SetValue(StringDecoder.ReadString(21330))
                        End If

                        ' When field 40 is blank, column 15 is not written in this branch, so an
                        ' earlier value in that cell stays. The short-record branch below clears
                        ' it.
                        If Trim(fields(40).ToString) <> "" Then
                            targetSheet.Cells(detailRow, 15).SetValue(fields(40).ToString)
                        End If

                    Else
                        targetSheet.Cells(detailRow, 6).SetValue(StringDecoder.ReadString(21330))
                        targetSheet.Cells(detailRow, 15).SetValue("")
                    End If

                    ' Column 11 receives field 36 unchanged, the same field that chose how columns
                    ' 12 and 13 were filled.
                    targetSheet.Cells(detailRow, 11).SetValue(fields(36).ToString)
                    ' Columns 14 and 29 are cleared on every item row, so nothing written there
                    ' earlier survives a new import into the same row.
                    targetSheet.Cells(detailRow, 14).SetValue("")
                    ' Fields 33 and 34 go to columns 20 and 21 as numbers, and field 37 later goes
                    ' to column 32.
                    targetSheet.Cells(detailRow, 20).SetValue(Val(fields(33).ToString))
                    targetSheet.Cells(detailRow, 21).SetValue(Val(fields(34).ToString))

                    targetSheet.Cells(detailRow, 24).SetValue(Val(fields(26).ToString))
                    targetSheet.Cells(detailRow, 25).SetValue(fields(15).ToString)
                    ' Column 27 prefers field 11 and uses field 13 only when field 11 is
                    ' empty.
                    targetSheet.Cells(detailRow, 27).SetValue(IIf(Len(fields(11).ToString) > 0, fields(11).ToString, fields(13).ToString))
                    ' Column 49 keeps field 4 as text, with no Val conversion.
                    targetSheet.Cells(detailRow, 49).SetValue(fields(4).ToString)
                    targetSheet.Cells(detailRow, 29).SetValue("")

                    ' Column 30 is filled only while it is still empty and CharIndex is 3. An
                    ' existing value is kept.
                    If targetSheet.Cells(detailRow, 30).DisplayText = "" And LicenseValidator.CharIndex = 3 Then targetSheet.Cells(detailRow, 30).SetValue(StringDecoder.ReadString(28448))

                    ' Field 8 is upper-cased and compared with four decoded codes in turn. Only
                    ' the first match sets column 31, and no match clears it with a white fill.
                    If fields(8).ToString.ToUpper = StringDecoder.ReadString(29797) Then
                        targetSheet.Cells(detailRow, 31).SetValue(StringDecoder.ReadString(29800))
                        targetSheet.Cells(detailRow, 31).FillColor = Color.Silver
                    ElseIf fields(8).ToString.ToUpper = StringDecoder.ReadString(29815) Then
                        targetSheet.Cells(detailRow, 31).SetValue(StringDecoder.ReadString(29818))
                        targetSheet.Cells(detailRow, 31).FillColor = Color.White
                        targetSheet.Cells(detailRow, 31).SetValue(StringDecoder.ReadString(29818))
                        targetSheet.Cells(detailRow, 31).FillColor = Color.White
                        targetSheet.Cells(detailRow, 31).Font.Color = Color.Red
                        ' LicenseValidator.TimeoutSeconds is reset to 0 here so that the loop
                        ' below starts at column 0. Its earlier value is lost.
                        LicenseValidator.TimeoutSeconds = 0
                        ' Columns 0 to 22 turn red. The loop counter is the shared
                        ' LicenseValidator.TimeoutSeconds, which is left at 23 afterwards.
                        Do
                            targetSheet.Cells(detailRow, LicenseValidator.TimeoutSeconds).Font.Color = Color.Red
                            LicenseValidator.TimeoutSeconds = LicenseValidator.TimeoutSeconds + 1
                        Loop Until LicenseValidator.TimeoutSeconds > 22
                    ElseIf fields(8).ToString.ToUpper = StringDecoder.ReadString(29837) Then
                        ' This code and the next get their own labels in column 31 with a silver
                        ' fill, but no change of font colour.
                        targetSheet.Cells(detailRow, 31).SetValue(StringDecoder.ReadString(29840))
                        targetSheet.Cells(detailRow, 31).FillColor = Color.Silver
                    ElseIf fields(8).ToString.ToUpper = StringDecoder.ReadString(29881) Then
                        targetSheet.Cells(detailRow, 31).SetValue(StringDecoder.ReadString(29884))
                        targetSheet.Cells(detailRow, 31).FillColor = Color.Silver
                    Else
                        ' Only column 31's value and fill are reset here. Font colours on this row
                        ' are not changed.
                        targetSheet.Cells(detailRow, 31).SetValue("")
                        targetSheet.Cells(detailRow, 31).FillColor = Color.White
                    End If

                    ' Column 46 holds field 7 less one. For example, "5" gives 4 and an empty
                    ' field gives -1.
                    targetSheet.Cells(detailRow, 46).SetValue(Val(fields(7)) - 1)
                    ' Column 47 stores field 8 upper-cased, the same form that was compared with
                    ' the codes above.
                    targetSheet.Cells(detailRow, 47).SetValue(fields(8).ToString.ToUpper)
                    ' Column 32 takes field 37, the highest index an item record reads.
                    targetSheet.Cells(detailRow, 32).SetValue(Val(fields(37).ToString))

                    ' For the code that turned the row red above, columns 0 to 22 are coloured red
                    ' one cell at a time, the same range the loop covers.
                    If fields(8).ToString.ToUpper = StringDecoder.ReadString(29815) Then
                        targetSheet.Cells(detailRow, 0).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 1).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 2).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 3).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 4).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 5).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 6).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 7).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 8).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 9).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 10).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 11).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 12).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 13).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 14).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 15).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 16).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 17).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 18).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 19).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 20).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 21).Font.Color = Color.Red
                        targetSheet.Cells(detailRow, 22).Font.Color = Color.Red
                    End If

                    ' _recordIndex moves on only after the row is written, so it always points
                    ' at the next free slot. Resetting _balanceAmount to 1 means the next
                    ' unseen group key in a summary record is numbered from 1 again, even when
                    ' an earlier key already holds 1.
                    _recordIndex += 1
                    _balanceAmount = 1
                    ' Cell row 1, column 40 is overwritten on every item record with the running
                    ' count. After the loop it shows the total, including records from earlier
                    ' imports, because _recordIndex is not reset here.
                    targetSheet.Cells(1, 40).SetValue(_recordIndex)

                    ' The local reference is released. The sheet itself stays in
                    ' AppStartup.ReportSheet.
                    targetSheet = Nothing
                ElseIf fields(1) = StringDecoder.ReadString(961) Then

                    ' itemNumberText and itemValueText carry the latest item's number and value
                    ' into this summary row's columns 11 and 16.
                    Dim itemNumberText As String = ""
                    Dim itemValueText As String = ""

                    itemValueText = ""

                    ' The progress message uses summaryRow before it is raised, so it names the
                    ' row being written.
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(29907) & CStr(summaryRow))

                    itemValueText = ""

                    ' Summary records belong to the most recent item record, at _recordIndex -
                    ' 1. A summary record that arrives before any item record indexes -1,
                    ' which throws and ends the import in the outer Catch.
                    If UCase(_errorRecords(_recordIndex - 1).ItemField5) = StringDecoder.ReadString(955) Or UCase(CStr(_errorRecords(_recordIndex - 1).ItemNumber)) <> "" Then
                        ' Both branches take the item number from the latest item record. Only the
                        ' first branch also copies ItemField26 as the value text.
                        itemNumberText = CStr(_errorRecords(_recordIndex - 1).ItemNumber)
                        itemValueText = _errorRecords(_recordIndex - 1).ItemField26
                    Else
                        itemNumberText = CStr(_errorRecords(_recordIndex - 1).ItemNumber)
                    End If

                    ' This stores the highest field index, one less than the field count.
                    _challanRowCount = UBound(fields)

                    ' A summary record reads indexes up to 31 without a length check, so it needs
                    ' at least 32 fields.
                    Dim groupSheet As DevExpress.Spreadsheet.Worksheet = AppStartup.SummarySheet
                    ' summarySerial rises before the write, so the first summary row of each call
                    ' shows 1.
                    summarySerial = summarySerial + 1

                    ' Group numbers are keyed by field 12, upper-cased. A known key reuses its
                    ' number, and an unknown key takes the current _balanceAmount.
                    ' _balanceAmount rises after every summary row, not only after new keys.
                    ' For keys A, A, B in a row after an item record, A gets 1, A gets 1
                    ' again, and B gets 3.
                    If _rowCount = 0 Then

                        ' _rowCount is a field, so this branch runs only while it is still 0, for
                        ' the first summary row it has seen. That row always gets group 1.
                        _balanceAmount = 1

                        groupSheet.Cells(summaryRow, 1).SetValue(_balanceAmount)
                        groupSheet.Cells(summaryRow, 17).SetValue(_balanceAmount)
                        ' Dictionary.Add throws when the key is already present. In this branch
                        ' the map has just been created for this call.
                        groupMap.Add(fields(12).ToString.ToUpper, CInt(_balanceAmount))
                    Else
                        If groupMap.ContainsKey(fields(12).ToString.ToUpper) Then
                            ' The key is looked up upper-cased, so keys that differ only in case
                            ' share one group number.
                            groupValue = groupMap(fields(12).ToString.ToUpper)
                        Else
                            groupValue = 0
                        End If
                        ' A stored number of 0 counts the same as an unknown key, so the key
                        ' gets the current _balanceAmount.
                        If groupValue = 0 Then
                            groupSheet.Cells(summaryRow, 1).SetValue(_balanceAmount)
                            groupSheet.Cells(summaryRow, 17).SetValue(_balanceAmount)
                            ' New keys are stored with the current _balanceAmount converted by
                            ' CInt, so later rows with the same key reuse exactly this number.
                            groupMap.Add(fields(12).ToString.ToUpper, CInt(_balanceAmount))
                        Else
                            ' A known key writes its stored number to both column 1 and column 17,
                            ' the same pair that a new key fills.
                            groupSheet.Cells(summaryRow, 1).SetValue(groupValue)
                            groupSheet.Cells(summaryRow, 17).SetValue(groupValue)
                            If Not groupMap.ContainsKey(fields(12).ToString.ToUpper) Then
                                groupMap.Add(fields(12).ToString.ToUpper, CInt(groupValue))
                            End If
                        End If
                    End If
                    ' The serial is written after the group columns, but in the same row, so its
                    ' position among the writes does not change the result.
                    groupSheet.Cells(summaryRow, 0).SetValue(summarySerial)

                    ' Field 6 goes to column 2 as text, and field 11 to column 53.
                    groupSheet.Cells(summaryRow, 2).SetValue(fields(6).ToString)
                    groupSheet.Cells(summaryRow, 53).SetValue(fields(11).ToString)
                    ' Field 9 is upper-cased for both column 3 and column 18, and field 12
                    ' upper-cased for column 4, matching the form of the group key.
                    groupSheet.Cells(summaryRow, 3).SetValue(fields(9).ToString.ToUpper)
                    groupSheet.Cells(summaryRow, 4).SetValue(fields(12).ToString.ToUpper)

                    Dim dayText, monthText, yearText As String
                    Dim firstDate As String = ""
                    Dim secondDate As String = ""
                    Dim thirdDate As String = ""
                    ' Each date field must be empty or hold at least eight characters, because
                    ' Substring throws on shorter text and that ends the import.
                    If Len(fields(22).ToString) > 0 Then
                        dayText = fields(22).ToString.Substring(0, 2)
                        monthText = fields(22).ToString.Substring(2, 2)
                        yearText = fields(22).ToString.Substring(4, 4)
                        firstDate = dayText & StringDecoder.ReadString(356) & monthText & StringDecoder.ReadString(356) & yearText
                        ' Unlike the item dates, summary dates go through CDate. The result
                        ' therefore depends on the current culture's reading of the joined
                        ' string.
                        groupSheet.Cells(summaryRow, 5).SetValue(CDate(firstDate))
                    End If

                    ' Column 6 holds field 21 as a number. Val turns a blank field into 0.
                    groupSheet.Cells(summaryRow, 6).SetValue(Val(fields(21).ToString))

                    ' Fields 13, 14 and 15 go to columns 7, 8 and 9, and again to columns 23, 24
                    ' and 25.
                    groupSheet.Cells(summaryRow, 7).SetValue(Val(fields(13).ToString))
                    groupSheet.Cells(summaryRow, 8).SetValue(Val(fields(14).ToString))
                    groupSheet.Cells(summaryRow, 9).SetValue(Val(fields(15).ToString))
                    ' Column 10 is the sum of fields 13, 14 and 15. For example, 100 + 18 + 0
                    ' gives 118.
                    groupSheet.Cells(summaryRow, 10).SetValue(Val(fields(13).ToString) + Val(fields(15).ToString) + Val(fields(14).ToString))
                    ' The item number was stored as text, so Val turns it back into a number for
                    ' column 11.
                    groupSheet.Cells(summaryRow, 11).SetValue(Val(itemNumberText))

                    ' Field 18 is written as a number to both column 12 and column 20.
                    groupSheet.Cells(summaryRow, 12).SetValue(Val(fields(18).ToString))

                    ' The second date is built but not written here. It is used only for column 13
                    ' below.
                    If Len(fields(23)) > 0 Then
                        dayText = fields(23).ToString.Substring(0, 2)
                        monthText = fields(23).ToString.Substring(2, 2)
                        yearText = fields(23).ToString.Substring(4, 4)
                        secondDate = dayText & StringDecoder.ReadString(356) & monthText & StringDecoder.ReadString(356) & yearText
                    End If

                    ' Column 13 uses the second date and falls back to the first. If fields 22
                    ' and 23 are both empty, column 13 is left as it is.
                    If Len(secondDate) > 0 Or Len(firstDate) > 0 Then groupSheet.Cells(summaryRow, 13).SetValue(CDate(IIf(Len(secondDate) <= 0, firstDate, secondDate)))
                    If Len(fields(24)) > 0 Then
                        dayText = fields(24).ToString.Substring(0, 2)
                        monthText = fields(24).ToString.Substring(2, 2)
                        yearText = fields(24).ToString.Substring(4, 4)
                        thirdDate = dayText & StringDecoder.ReadString(356) & monthText & StringDecoder.ReadString(356) & yearText
                    End If
                    ' Column 14 is written only when field 24 held a date. Otherwise its earlier
                    ' content stays.
                    If Len(thirdDate) > 0 Then groupSheet.Cells(summaryRow, 14).SetValue(CDate(thirdDate))

                    ' Column 15 takes field 29 as text.
                    groupSheet.Cells(summaryRow, 15).SetValue(fields(29).ToString)
                    ' Val of an empty value text gives 0, so a summary row whose item had no value
                    ' text shows 0 in column 16.
                    groupSheet.Cells(summaryRow, 16).SetValue(Val(itemValueText))

                    groupSheet.Cells(summaryRow, 18).SetValue(fields(9).ToString.ToUpper)
                    ' Column 19 repeats the column 10 sum of fields 13, 14 and 15.
                    groupSheet.Cells(summaryRow, 19).SetValue(Val(fields(13).ToString) + Val(fields(15).ToString) + Val(fields(14).ToString))
                    groupSheet.Cells(summaryRow, 20).SetValue(Val(fields(18).ToString))

                    groupSheet.Cells(summaryRow, 23).SetValue(Val(fields(13).ToString))
                    groupSheet.Cells(summaryRow, 24).SetValue(Val(fields(14).ToString))
                    groupSheet.Cells(summaryRow, 25).SetValue(Val(fields(15).ToString))
                    ' Field 4 is written to column 49 as a number here, while item rows keep field
                    ' 4 as text.
                    groupSheet.Cells(summaryRow, 49).SetValue(Val(fields(4).ToString))
                    ' Column 21 is cleared on each summary row.
                    groupSheet.Cells(summaryRow, 21).SetValue("")
                    ' Column 50 keeps field 31 exactly as read, before the Val test below turns it
                    ' into a number.
                    groupSheet.Cells(summaryRow, 50).SetValue(fields(31).ToString)
                    ' Values above 1 in field 31 get the flag text and red font. The value
                    ' itself is kept in column 50.
                    If Val(fields(31).ToString) > 1 Then
                        groupSheet.Cells(summaryRow, 26).SetValue(StringDecoder.ReadString(21832))
                        groupSheet.Cells(summaryRow, 26).Font.Color = Color.Red
                    Else
                        ' When field 31 is not above 1, only the text of column 26 is cleared. Its
                        ' font colour is not changed here.
                        groupSheet.Cells(summaryRow, 26).SetValue("")
                    End If
                    ' Newconsolfile() is evaluated again inside, because And does not
                    ' short-circuit. When it is true and field 30 is not the code, the GoTo
                    ' skips both red-font steps below. When it is false, only the field 31
                    ' test applies.
                    If Newconsolfile() Then
                        If Not (Newconsolfile() And fields(30).ToString.ToUpper = StringDecoder.ReadString(955)) Then GoTo SkipFormatting
                        ' Column 3 turns red only when Newconsolfile is true and field 30,
                        ' upper-cased, equals the code.
                        groupSheet.Cells(summaryRow, 3).Font.Color = Color.Red
                    End If
                    ' This test trims field 31 and compares it exactly with the same placeholder
                    ' string used for item column 6.
                    If Trim(fields(31).ToString) = StringDecoder.ReadString(21330) Then
                        groupSheet.Cells(summaryRow, 3).Font.Color = Color.Red
                    End If
SkipFormatting:

                    ' All three counters move only after the row is complete. A summary record
                    ' that throws part way leaves them unchanged, but the import ends anyway.
                    summaryRow += 1
                    ' _rowCount persists between calls, so a later import skips the first-row
                    ' branch and starts with an empty groupMap.
                    _rowCount += 1
                    _balanceAmount += 1
                    ' The local reference is released. AppStartup.SummarySheet still holds the
                    ' sheet.
                    groupSheet = Nothing

                ElseIf fields(1) = StringDecoder.ReadString(987) Then

                    ' These totals and amounts restart for each archive record, so the sums
                    ' written below start from this record's own lines.
                    Dim totalDue As Double = 0
                    Dim recoveredAmount As Double = 0
                    feePending = 0
                    feeReceived = 0
                    feeWrittenOff = 0
                    otherAmount4 = 0
                    otherAmount5 = 0
                    otherAmount3 = 0
                    taxAmount = 0
                    taxRevised = 0
                    otherAmount1 = 0
                    otherAmount2 = 0
                    otherAmount6 = 0
                    depositAmount = 0
                    chargeAmount = 0
                    chargeRevised = 0
                    serviceAmount = 0
                    serviceRevised = 0
                    receivedAmount = 0
                    stampAmount = 0
                    depositRevised = 0
                    baseAmount = 0
                    outstandingAmount = 0
                    outstandingCharges = 0
                    outstandingTax = 0

                    ' The progress message shows archiveRow before it is raised, so it is one less
                    ' than the index about to be written.
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(29980) & CStr(archiveRow))
                    ' _roundedAmount is the running serial in column 0. Only _salaryAmount is
                    ' reset at the start, so the serial continues across imports, while
                    ' summarySerial restarts at 1 each call.
                    archiveRow = archiveRow + 1
                    ' Both counters rise together, but only _salaryAmount was cleared at the start
                    ' of this call.
                    _salaryAmount = _salaryAmount + 1
                    _roundedAmount = _roundedAmount + 1
                    Dim dayPart, monthPart, yearPart As String
                    ' Archive records in the 2018 and later layout read indexes up to 65 without a
                    ' length check, and the 2016 and later part below reads up to 66.
                    If RowCounter.ReportYear >= 2018 Then

                        ' Column 95 holds field 3 as text. This layout is the only one that writes
                        ' to that column.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 95).SetValue(fields(3).ToString)
                        ' Column 0 holds the running serial from _roundedAmount, not the row
                        ' index.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 0).SetValue(_roundedAmount)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 1).SetValue(fields(6).ToString.ToUpper)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 2).SetValue(fields(7).ToString)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 3).SetValue(fields(8).ToString.ToUpper)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 4).SetValue(fields(9).ToString)

                        ' Dates in fields 10 and 11 are stored as joined text in columns 5 and 6,
                        ' not converted with CDate as the summary dates are.
                        If Len(fields(10)) > 0 Then
                            dayPart = fields(10).ToString.Substring(0, 2)
                            monthPart = fields(10).ToString.Substring(2, 2)
                            yearPart = fields(10).ToString.Substring(4, 4)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 5).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                        End If
                        If Len(fields(11)) > 0 Then
                            dayPart = fields(11).ToString.Substring(0, 2)
                            monthPart = fields(11).ToString.Substring(2, 2)
                            yearPart = fields(11).ToString.Substring(4, 4)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 6).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                        End If

                        If RowCounter.ReportYear > 2017 Then
                            ' Records that stop before field 78 get the placeholder string in
                            ' the revised-amount columns 8, 9, 13 to 19, 25 and 53, and in
                            ' column 7 when field 67 is missing.
                            If UBound(fields) < 78 Then

                                ' The single-line If writes field 67 as a number when the record
                                ' reaches index 67, and the placeholder when it does not.
                                If UBound(fields) >= 67 Then AppStartup.ArchiveSheet.Cells(archiveRow, 7).SetValue(Val(fields(67).ToString)) Else AppStartup.ArchiveSheet.Cells(archiveRow, 7).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 8).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 9).SetValue(StringDecoder.ReadString(1013))

                                AppStartup.ArchiveSheet.Cells(archiveRow, 13).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 14).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 15).SetValue(StringDecoder.ReadString(1013))

                                AppStartup.ArchiveSheet.Cells(archiveRow, 16).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 17).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 18).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 19).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 25).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 53).SetValue(StringDecoder.ReadString(1013))
                            Else

                                ' A record that reaches index 78 fills columns 7 to 9, 13 to 19,
                                ' 25 and 53 from fields 67 to 78 in order.
                                AppStartup.ArchiveSheet.Cells(archiveRow, 7).SetValue(Val(fields(67).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 8).SetValue(Val(fields(68).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 9).SetValue(Val(fields(69).ToString))

                                AppStartup.ArchiveSheet.Cells(archiveRow, 13).SetValue(Val(fields(70).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 14).SetValue(Val(fields(71).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 15).SetValue(Val(fields(72).ToString))

                                AppStartup.ArchiveSheet.Cells(archiveRow, 16).SetValue(Val(fields(73).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 17).SetValue(Val(fields(74).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 18).SetValue(Val(fields(75).ToString))
                                ' outstandingTax is set only on this path. For shorter records it
                                ' stays at the 0 set at the top of the branch, so no tax is
                                ' deducted in column 23.
                                outstandingTax = Val(fields(76).ToString)
                                AppStartup.ArchiveSheet.Cells(archiveRow, 19).SetValue(Val(fields(76).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 25).SetValue(Val(fields(77).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 53).SetValue(Val(fields(78).ToString))

                            End If

                            ' A zero in column 7 is replaced by field 34. The test reads the
                            ' cell's displayed text, so the value written just above decides
                            ' whether the fallback applies.
                            If Val(fields(34).ToString) > 0 Then
                                If Val(AppStartup.ArchiveSheet.Cells(archiveRow, 7).DisplayText) = 0 Then
                                    AppStartup.ArchiveSheet.Cells(archiveRow, 7).SetValue(Val(fields(34).ToString))
                                End If
                            End If
                        End If
                        ' These three values are kept so that each later fee line can rebuild
                        ' column 23 without reading the archive record again.
                        outstandingAmount = Val(fields(34).ToString)
                        outstandingCharges = Val(fields(35).ToString)
                        baseAmount = Val(fields(12).ToString)

                        ' Fields 34, 35 and 12 go to columns 10, 11 and 12 as numbers, the same
                        ' values just kept in the variables.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 10).SetValue(Val(fields(34).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 11).SetValue(Val(fields(35).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 12).SetValue(Val(fields(12).ToString))

                        ' Column 23 is the outstanding amount plus charges, less tax and the
                        ' three fees. The fees are zero at this point, so this is only a first
                        ' value; each fee line recomputes it. For example, 1000 + 50 - 200
                        ' gives 850, and a later received fee of 300 gives 550.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 23).SetValue(Val(outstandingAmount) + Val(outstandingCharges) - (Val(outstandingTax) + Val(feeWrittenOff) + Val(feeReceived) + Val(feePending)))
                        ' Fields 17 and 18 go to columns 24 and 26. Column 25 comes from field 77
                        ' above when it exists.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 24).SetValue(Val(fields(17).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 26).SetValue(Val(fields(18).ToString))
                        ' This is a first value of column 50, built before this record's
                        ' charge lines arrive. Each charge line rebuilds it.
                        If Val(chargeRevised) = 0 Then
                            ' Every charge amount was cleared at the top of this branch, so this
                            ' first value of column 50 is 0.
                            AppStartup.ArchiveSheet.Cells(archiveRow, 50).SetValue(Val(chargeAmount) + Val(serviceAmount) + Val(taxAmount) + Val(otherAmount1) + Val(otherAmount2) + Val(otherAmount3) + Val(otherAmount4) + Val(otherAmount5) + Val(otherAmount6) + Val(depositAmount))
                        Else
                            AppStartup.ArchiveSheet.Cells(archiveRow, 50).SetValue(Val(chargeAmount) + Val(serviceRevised) + Val(taxAmount) + Val(otherAmount1) + Val(otherAmount2) + Val(otherAmount3) + Val(otherAmount4) + Val(otherAmount5) + Val(otherAmount6) + Val(depositAmount))
                        End If
                        ' Fields 22 to 27 fill columns 51, 52 and 54 to 57. Column 53 is left to
                        ' the field 78 value above.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 51).SetValue(Val(fields(22).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 52).SetValue(Val(fields(23).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 54).SetValue(Val(fields(24).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 55).SetValue(Val(fields(25).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 56).SetValue(Val(fields(26).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 57).SetValue(Val(fields(27).ToString))
                        recoveredAmount = 0
                        ' recoveredAmount takes field 27, which is also written to column 57, so
                        ' column 61 below is computed from the same figure.
                        recoveredAmount = Val(fields(27).ToString)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 58).SetValue(Val(fields(36).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 59).SetValue(Val(fields(37).ToString))
                        ' Column 60 sums fields 36, 37 and 65. Field 65 is read here for every
                        ' record in this layout, so these records need at least 66 fields.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 60).SetValue(Val(fields(36).ToString) + Val(fields(37).ToString) + Val(fields(65).ToString))
                        totalDue = 0
                        ' totalDue repeats the column 60 sum so that column 61 can be computed
                        ' without reading the cell back.
                        totalDue = Val(fields(36).ToString) + Val(fields(37).ToString) + Val(fields(65).ToString)
                        ' Column 61 is field 27 less the sum of fields 36, 37 and 65. For
                        ' example, 500 - (300 + 100 + 50) gives 50.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 61).SetValue(Val(recoveredAmount - totalDue))

                        ' The status resolves in order: field 38, then field 39 if that is
                        ' blank or not one of the two codes, and finally the code from string
                        ' 955. Matching ignores case and surrounding spaces, but a matched
                        ' value is stored as it appears in the file.
                        statusText = ""
                        ' For example, a blank field 38 and a field 39 that equals the first code
                        ' give that code. If both are blank, the result is the code from string
                        ' 955.
                        statusText = fields(38)
                        If UCase(Trim(statusText)) = "" Then
                            statusText = fields(39)
                        End If
                        If UCase(Trim(statusText)) <> StringDecoder.ReadString(958) And UCase(Trim(statusText)) <> StringDecoder.ReadString(955) Then
                            statusText = fields(39)

                        End If
                        If UCase(Trim(statusText)) <> StringDecoder.ReadString(958) And UCase(Trim(statusText)) <> StringDecoder.ReadString(955) Then
                            statusText = StringDecoder.ReadString(955)
                        End If
                        AppStartup.ArchiveSheet.Cells(archiveRow, 62).SetValue(statusText)
                        ' The alternate status defaults to field 39 and switches to field 40
                        ' only when field 40 is one of the two codes. Unlike statusText, it
                        ' has no final default.
                        If RowCounter.ReportYear >= 2016 Then
                            statusTextAlt = ""
                            statusTextAlt = fields(39)

                            If UCase(Trim(fields(40))) = StringDecoder.ReadString(958) Or UCase(Trim(fields(40))) = StringDecoder.ReadString(955) Then

                                statusTextAlt = fields(40)
                            End If
                            AppStartup.ArchiveSheet.Cells(archiveRow, 63).SetValue(statusTextAlt)
                            ' Column 64 keeps field 40 raw, even when column 63 already took it as
                            ' the alternate status.
                            AppStartup.ArchiveSheet.Cells(archiveRow, 64).SetValue(fields(40))
                            ' Fields 41 to 60 fill columns 65 to 84 in order. All are upper-cased
                            ' except field 50, which goes to column 74 as it stands.
                            AppStartup.ArchiveSheet.Cells(archiveRow, 65).SetValue(fields(41).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 66).SetValue(fields(42).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 67).SetValue(fields(43).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 68).SetValue(fields(44).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 69).SetValue(fields(45).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 70).SetValue(fields(46).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 71).SetValue(fields(47).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 72).SetValue(fields(48).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 73).SetValue(fields(49).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 74).SetValue(fields(50))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 75).SetValue(fields(51).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 76).SetValue(fields(52).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 77).SetValue(fields(53).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 78).SetValue(fields(54).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 79).SetValue(fields(55).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 80).SetValue(fields(56).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 81).SetValue(fields(57).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 82).SetValue(fields(58).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 83).SetValue(fields(59).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 84).SetValue(fields(60).ToString.ToUpper)

                            ' The date parts are cleared before each date, so a skipped date
                            ' leaves its column unwritten rather than reusing the previous date.
                            dayPart = ""
                            monthPart = ""
                            yearPart = ""
                            If Len(fields(61)) > 0 Then
                                dayPart = fields(61).ToString.Substring(0, 2)
                                monthPart = fields(61).ToString.Substring(2, 2)
                                yearPart = fields(61).ToString.Substring(4, 4)
                                AppStartup.ArchiveSheet.Cells(archiveRow, 85).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                            End If
                            dayPart = ""
                            monthPart = ""
                            yearPart = ""
                            If Len(fields(62)) > 0 Then
                                dayPart = fields(62).ToString.Substring(0, 2)
                                monthPart = fields(62).ToString.Substring(2, 2)
                                yearPart = fields(62).ToString.Substring(4, 4)
                                AppStartup.ArchiveSheet.Cells(archiveRow, 86).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                            End If

                            ' Columns 87 to 90 take fields 63 to 66. Field 64 stays text, and the
                            ' others go through Val.
                            AppStartup.ArchiveSheet.Cells(archiveRow, 87).SetValue(Val(fields(63)))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 88).SetValue(fields(64).ToString)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 89).SetValue(Val(fields(65).ToString))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 90).SetValue(Val(fields(66).ToString))

                            ' From 2020, field 79 is compared exactly, with case and spaces as
                            ' in the file. Anything else, or a record without field 79, gets
                            ' the third label.
                            If RowCounter.ReportYear >= 2020 Then
                                If UBound(fields) >= 79 AndAlso fields(79).ToString = StringDecoder.ReadString(958) Then
                                    AppStartup.ArchiveSheet.Cells(archiveRow, 91).SetValue(StringDecoder.ReadString(20234))
                                ElseIf UBound(fields) >= 79 AndAlso fields(79).ToString = StringDecoder.ReadString(955) Then
                                    AppStartup.ArchiveSheet.Cells(archiveRow, 91).SetValue(StringDecoder.ReadString(20202))
                                Else
                                    AppStartup.ArchiveSheet.Cells(archiveRow, 91).SetValue(StringDecoder.ReadString(29794))
                                End If
                            End If
                        End If

                        ' In this layout the flag goes to column 96, column 1 turns red, and the
                        ' flag cell is cleared when field 31 is not above 1.
                        If Val(fields(31).ToString) > 1 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 96).SetValue(StringDecoder.ReadString(21832))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 1).Font.Color = Color.Red
                        Else
                            AppStartup.ArchiveSheet.Cells(archiveRow, 96).SetValue("")
                        End If

                    ElseIf RowCounter.ReportYear >= 2013 Then

                        ' The 2013 to 2017 layout starts at column 0 with the serial and does not
                        ' write field 7. Fields 8 and 9 go to columns 2 and 3 upper-cased.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 0).SetValue(_roundedAmount)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 1).SetValue(fields(6).ToString.ToUpper)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 2).SetValue(fields(8).ToString.ToUpper)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 3).SetValue(fields(9).ToString.ToUpper)
                        dayPart = ""
                        monthPart = ""
                        yearPart = ""
                        ' In this layout the dates from fields 10 and 11 go to columns 4 and 5.
                        If Len(fields(10)) > 0 Then
                            dayPart = fields(10).ToString.Substring(0, 2)
                            monthPart = fields(10).ToString.Substring(2, 2)
                            yearPart = fields(10).ToString.Substring(4, 4)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 4).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                        End If
                        dayPart = ""
                        monthPart = ""
                        yearPart = ""
                        If Len(fields(11)) > 0 Then
                            dayPart = fields(11).ToString.Substring(0, 2)
                            monthPart = fields(11).ToString.Substring(2, 2)
                            yearPart = fields(11).ToString.Substring(4, 4)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 5).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                        End If

                        ' baseAmount is kept for the fee lines, which write base less received and
                        ' pending into column 12.
                        baseAmount = Val(fields(12).ToString)

                        ' Fields 34, 35 and 12 go to columns 6, 7 and 8 here, one column to the
                        ' left of the newer layout's 10, 11 and 12.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 6).SetValue(Val(fields(34).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 7).SetValue(Val(fields(35).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 8).SetValue(Val(fields(12).ToString))
                        ' Fields 17 and 18 go to columns 13 and 14, and field 18 is also written
                        ' to column 30 further down.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 13).SetValue(Val(fields(17).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 14).SetValue(Val(fields(18).ToString))
                        computedAmount = Val(Val(AppStartup.ArchiveSheet.Cells(archiveRow, 11).DisplayText & "")) + Val(fields(17).ToString)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 15).SetValue(computedAmount)
                        ' Column 15 ends this record holding receivedAmount, which the reset above
                        ' made 0. A received charge line for this record replaces it.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 15).SetValue(Val(receivedAmount))

                        ' Columns 15 to 17 start at zero for received, stamp and revised
                        ' deposit. The charge lines for this record overwrite them.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 16).SetValue(Val(stampAmount))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 17).SetValue(Val(depositRevised))
                        ' Fields 21 to 27 fill columns 18 to 24, fields 36 and 37 fill columns 25
                        ' and 26, and fields 28 and 29 fill columns 27 and 28.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 18).SetValue(Val(fields(21).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 19).SetValue(Val(fields(22).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 20).SetValue(Val(fields(23).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 21).SetValue(Val(fields(24).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 22).SetValue(Val(fields(25).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 23).SetValue(Val(fields(26).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 24).SetValue(Val(fields(27).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 25).SetValue(Val(fields(36).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 26).SetValue(Val(fields(37).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(fields(28).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 28).SetValue(Val(fields(29).ToString))

                        statusText = ""
                        ' The status is resolved by the same three steps as in the 2018 layout,
                        ' but it is written to column 29.
                        statusText = fields(38)
                        If UCase(Trim(statusText)) = "" Then
                            statusText = fields(39)
                        End If
                        If UCase(Trim(statusText)) <> StringDecoder.ReadString(958) And UCase(Trim(statusText)) <> StringDecoder.ReadString(955) Then
                            statusText = fields(39)

                        End If
                        If UCase(Trim(statusText)) <> StringDecoder.ReadString(958) And UCase(Trim(statusText)) <> StringDecoder.ReadString(955) Then
                            statusText = StringDecoder.ReadString(955)
                        End If
                        AppStartup.ArchiveSheet.Cells(archiveRow, 29).SetValue(statusText)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 30).SetValue(Val(fields(18).ToString))
                        ' From 2016 this layout copies fields 39 to 66 into columns 31 to 58, so
                        ' these records need at least 67 fields.
                        If RowCounter.ReportYear >= 2016 Then
                            statusTextAlt = ""
                            statusTextAlt = fields(39)
                            If UCase(Trim(fields(40))) = StringDecoder.ReadString(958) Or UCase(Trim(fields(40))) = StringDecoder.ReadString(955) Then
                                statusTextAlt = fields(40)
                            End If
                            AppStartup.ArchiveSheet.Cells(archiveRow, 31).SetValue(statusTextAlt)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 32).SetValue(fields(40))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 33).SetValue(fields(41).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 34).SetValue(fields(42).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 35).SetValue(fields(43).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 36).SetValue(fields(44).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 37).SetValue(fields(45).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 38).SetValue(fields(46).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 39).SetValue(fields(47).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 40).SetValue(fields(48).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 41).SetValue(fields(49).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 42).SetValue(fields(50))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 43).SetValue(fields(51).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 44).SetValue(fields(52).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 45).SetValue(fields(53).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 46).SetValue(fields(54).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 47).SetValue(fields(55).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 48).SetValue(fields(56).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 49).SetValue(fields(57).ToString.ToUpper)
                            ' Column 50 takes field 58 upper-cased in this layout, whereas the
                            ' 2018 layout keeps column 50 for the charge total.
                            AppStartup.ArchiveSheet.Cells(archiveRow, 50).SetValue(fields(58).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 51).SetValue(fields(59).ToString.ToUpper)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 52).SetValue(fields(60).ToString.ToUpper)

                            dayPart = ""
                            monthPart = ""
                            yearPart = ""
                            If Len(fields(61)) > 0 Then
                                dayPart = fields(61).ToString.Substring(0, 2)
                                monthPart = fields(61).ToString.Substring(2, 2)
                                yearPart = fields(61).ToString.Substring(4, 4)
                                ' The dates from fields 61 and 62 go to columns 53 and 54 as
                                ' joined text.
                                AppStartup.ArchiveSheet.Cells(archiveRow, 53).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                            End If
                            dayPart = ""
                            monthPart = ""
                            yearPart = ""
                            If Len(fields(62)) > 0 Then
                                dayPart = fields(62).ToString.Substring(0, 2)
                                monthPart = fields(62).ToString.Substring(2, 2)
                                yearPart = fields(62).ToString.Substring(4, 4)
                                AppStartup.ArchiveSheet.Cells(archiveRow, 54).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                            End If

                            ' Fields 63 to 66 become numbers in columns 55 to 58. Unlike the 2018
                            ' layout, field 64 is converted here too.
                            AppStartup.ArchiveSheet.Cells(archiveRow, 55).SetValue(Val(fields(63).ToString))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 56).SetValue(Val(fields(64).ToString))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 57).SetValue(Val(fields(65).ToString))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 58).SetValue(Val(fields(66).ToString))
                        End If
                        ' Column 80 keeps field 3 as text and column 81 keeps field 31 raw,
                        ' whatever the year within this layout.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 80).SetValue(fields(3).ToString)

                        AppStartup.ArchiveSheet.Cells(archiveRow, 81).SetValue(fields(31).ToString)

                        ' The flag is only set here, never cleared, so a row reused from an
                        ' earlier run keeps its old flag.
                        If Val(fields(31).ToString) > 1 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 61).SetValue(StringDecoder.ReadString(21832))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 2).Font.Color = Color.Red
                        End If

                    Else

                        ' The layout before 2013 writes field 7 to column 2 and fields 8 and 9
                        ' upper-cased to columns 3 and 4, then the dates to columns 5 and 6.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 0).SetValue(_roundedAmount)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 1).SetValue(fields(6).ToString.ToUpper)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 2).SetValue(fields(7).ToString)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 3).SetValue(fields(8).ToString.ToUpper)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 4).SetValue(fields(9).ToString.ToUpper)
                        dayPart = ""
                        monthPart = ""
                        yearPart = ""
                        If Len(fields(10)) > 0 Then
                            dayPart = fields(10).ToString.Substring(0, 2)
                            monthPart = fields(10).ToString.Substring(2, 2)
                            yearPart = fields(10).ToString.Substring(4, 4)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 5).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                        End If
                        dayPart = ""
                        monthPart = ""
                        yearPart = ""
                        If Len(fields(11)) > 0 Then
                            dayPart = fields(11).ToString.Substring(0, 2)
                            monthPart = fields(11).ToString.Substring(2, 2)
                            yearPart = fields(11).ToString.Substring(4, 4)
                            AppStartup.ArchiveSheet.Cells(archiveRow, 6).SetValue(dayPart & StringDecoder.ReadString(356) & monthPart & StringDecoder.ReadString(356) & yearPart)
                        End If

                        ' netAmount is set only in this branch. The pre-2013 fee lines add it to
                        ' column 11 when they rebuild column 14.
                        baseAmount = 0
                        netAmount = 0
                        baseAmount = Val(fields(12).ToString)
                        netAmount = Val(fields(17).ToString)

                        ' Column 7 holds the base amount from field 12, which is the starting
                        ' point for columns 10 and 11.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 7).SetValue(Val(fields(12).ToString))
                        ' Received and pending are still zero here, so column 10 starts at 0
                        ' and column 11 at the base amount until a fee line arrives.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 8).SetValue(Val(feeReceived))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 9).SetValue(Val(feePending))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 10).SetValue(Val(feeReceived) + Val(feePending))
                        ' Column 11 is computed from column 10's displayed text. Val stops at
                        ' the first character it cannot read, so a display such as "1,250"
                        ' reads as 1.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 11).SetValue(Val(baseAmount) - Val(AppStartup.ArchiveSheet.Cells(archiveRow, 10).DisplayText))

                        ' Fields 17 and 18 go to columns 12 and 13. Field 17 is the netAmount kept
                        ' above.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 12).SetValue(Val(fields(17).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 13).SetValue(Val(fields(18).ToString))
                        ' computedAmount reads column 11 back through its displayed text and adds
                        ' netAmount. The result is first written to column 14.
                        computedAmount = Val(AppStartup.ArchiveSheet.Cells(archiveRow, 11).DisplayText) + Val(netAmount)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 14).SetValue(Val(computedAmount))

                        ' Column 14 is then overwritten with receivedAmount, which the reset made
                        ' 0, so a received charge line later supplies its value. Columns 15 and 16
                        ' likewise start at 0.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 14).SetValue(Val(receivedAmount))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 15).SetValue(Val(stampAmount))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 16).SetValue(Val(depositRevised))
                        ' Fields 21 to 29 fill columns 17 to 25 as numbers.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 17).SetValue(Val(fields(21).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 18).SetValue(Val(fields(22).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 19).SetValue(Val(fields(23).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 20).SetValue(Val(fields(24).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 21).SetValue(Val(fields(25).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 22).SetValue(Val(fields(26).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 23).SetValue(Val(fields(27).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 24).SetValue(Val(fields(28).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 25).SetValue(Val(fields(29).ToString))

                        ' Column 26 repeats field 18, which column 13 also holds.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 26).SetValue(Val(fields(18).ToString))
                        ' Column 49 holds field 3 as a number here, while the newer layouts keep
                        ' it as text.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 49).SetValue(Val(fields(3).ToString))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 50).SetValue(fields(31).ToString)
                        ' In this layout the flag and its red font both go to column 29, and the
                        ' cell is cleared when field 31 is not above 1.
                        If Val(fields(31).ToString) > 1 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 29).SetValue(StringDecoder.ReadString(21832))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 29).Font.Color = Color.Red
                        Else
                            AppStartup.ArchiveSheet.Cells(archiveRow, 29).SetValue("")
                        End If
                    End If

                ElseIf fields(1) = StringDecoder.ReadString(1022) Then

                    ' Each fee line zeroes all three fee amounts before setting the one its
                    ' code in field 5 names. Only the latest fee line counts in the totals
                    ' below. For example, a received line of 300 followed by a pending line of
                    ' 200 leaves received at 0 and pending at 200.
                    feeReceived = 0
                    feePending = 0
                    feeWrittenOff = 0
                    ' The fee amount in field 6 goes through Val, so a blank or non-numeric amount
                    ' gives 0 rather than an exception.
                    If fields(5) = StringDecoder.ReadString(1029) Then
                        feeReceived = Val(fields(6).ToString)
                        If RowCounter.ReportYear > 2017 Then
                            ' A received fee goes to column 21 from 2018, to column 9 for 2013 to
                            ' 2017, and to column 8 before 2013.
                            AppStartup.ArchiveSheet.Cells(archiveRow, 21).SetValue(Val(fields(6).ToString))
                        ElseIf RowCounter.ReportYear >= 2013 And RowCounter.ReportYear < 2018 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 9).SetValue(Val(feeReceived))
                        Else
                            AppStartup.ArchiveSheet.Cells(archiveRow, 8).SetValue(Val(feeReceived))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1042) Then
                        ' A pending fee goes to column 22 from 2018, to column 10 for 2013 to
                        ' 2017, and to column 9 before 2013.
                        feePending = Val(fields(6).ToString)
                        If RowCounter.ReportYear > 2017 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 22).SetValue(Val(fields(6).ToString))
                        ElseIf RowCounter.ReportYear >= 2013 And RowCounter.ReportYear < 2018 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 10).SetValue(Val(feePending))
                        Else
                            AppStartup.ArchiveSheet.Cells(archiveRow, 9).SetValue(Val(feePending))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1057) Then
                        ' A written-off fee is written only in the 2018 layout, at column 20.
                        ' Earlier layouts keep it only in the variable, and their totals below do
                        ' not use it.
                        feeWrittenOff = Val(fields(6).ToString)
                        If RowCounter.ReportYear > 2017 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 20).SetValue(Val(fields(6).ToString))
                        End If

                    End If
                    ' Any fee line, including one whose code matched none of the three above,
                    ' rebuilds the total for its year layout with all three fees at their current
                    ' values.
                    If RowCounter.ReportYear > 2017 Then
                        ' The >2017 total in column 23 is rebuilt from the outstanding figures
                        ' kept by the last archive record and the single fee just read.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 23).SetValue(Val(Val(outstandingAmount) + Val(outstandingCharges) - (Val(outstandingTax) + Val(feeWrittenOff) + Val(feeReceived) + Val(feePending))))
                        AppStartup.ArchiveSheet.Cells(archiveRow, 23).SetValue(Val(outstandingAmount) + Val(outstandingCharges) - (Val(outstandingTax) + Val(feeWrittenOff) + Val(feeReceived) + Val(feePending)))
                    ElseIf RowCounter.ReportYear >= 2013 Then
                        ' For 2013 to 2017, column 12 is the base amount less received and
                        ' pending. For example, 5000 - (1200 + 300) = 3500.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 12).SetValue(Val(baseAmount) - (Val(feeReceived) + Val(feePending)))
                    Else
                        ' Before 2013, columns 10, 11 and 14 are rebuilt from the fee just
                        ' read. Column 11 reads column 10 back through its displayed text. For
                        ' example, base 5000 and received 1000 give 1000, 4000, and 4000 +
                        ' netAmount.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 10).SetValue(Val(feeReceived) + Val(feePending))
                        ' Column 11 is base less the displayed text of column 10, the same rule
                        ' that the pre-2013 archive branch uses.
                        AppStartup.ArchiveSheet.Cells(archiveRow, 11).SetValue(Val(baseAmount) - Val(AppStartup.ArchiveSheet.Cells(archiveRow, 10).DisplayText))
                        computedAmount = Val(AppStartup.ArchiveSheet.Cells(archiveRow, 11).DisplayText) + Val(netAmount)
                        AppStartup.ArchiveSheet.Cells(archiveRow, 14).SetValue(Val(computedAmount))
                    End If

                ElseIf fields(1) = StringDecoder.ReadString(1070) Then
                    ' CDbl throws on an empty or non-numeric amount, unlike Val, so a bad
                    ' charge value ends the import. A line with 8 fields carries one amount
                    ' and a line with 10 fields carries revised values. Any other length
                    ' leaves the amounts unchanged.
                    If fields(5) = StringDecoder.ReadString(1077) Then
                        ' Each code writes its amount to a different column depending on the year
                        ' layout. Charge amounts are held in the variables until the next archive
                        ' record clears them.
                        If RowCounter.ReportYear > 2017 Then
                            ' Column 27 takes a revised charge above 0 first, then a positive
                            ' received amount, and otherwise the original charge.
                            receivedAmount = CDbl(fields(6))
                            If Val(chargeRevised) = 0 Then
                                If Val(receivedAmount) > 0 Then
                                    AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(receivedAmount))
                                Else
                                    AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(chargeAmount))
                                End If
                            ElseIf Val(chargeRevised) > 0 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(chargeRevised))
                            Else
                                AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(chargeAmount))
                            End If
                        ElseIf RowCounter.ReportYear > 2012 And RowCounter.ReportYear < 2018 Then
                            ' For 2013 to 2017 the received amount goes to column 15, replacing
                            ' the 0 that the archive record wrote.
                            receivedAmount = CDbl(fields(6))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 15).SetValue(Val(receivedAmount))
                        Else
                            ' Before 2013 the received amount goes to column 14, replacing the 0
                            ' the archive record wrote there.
                            receivedAmount = CDbl(fields(6))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 14).SetValue(Val(receivedAmount))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1088) Then
                        ' Both stamp codes feed the same amount. From 2018 nothing is written
                        ' for them.
                        stampAmount = CDbl(fields(6))
                        ' For 2013 to 2017 the stamp amount goes to column 16, and before 2013 to
                        ' column 15.
                        If RowCounter.ReportYear > 2012 And RowCounter.ReportYear < 2018 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 16).SetValue(Val(stampAmount))
                        ElseIf RowCounter.ReportYear < 2013 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 15).SetValue(Val(stampAmount))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1099) Then
                        stampAmount = CDbl(fields(6))
                        If RowCounter.ReportYear > 2012 And RowCounter.ReportYear < 2018 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 16).SetValue(Val(stampAmount))
                        ElseIf RowCounter.ReportYear < 2013 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 15).SetValue(Val(stampAmount))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1110) Then
                        ' From 2018, deposits use columns 47 to 49. An 8-field line puts the
                        ' placeholder in 47 and 48, and a 10-field line fills them from fields
                        ' 7 and 8. Earlier years store field 6 as the revised deposit.
                        If RowCounter.ReportYear > 2017 Then
                            ' fields.Length counts elements, so 8 means indexes 0 to 7 and 10
                            ' means indexes 0 to 9. Elsewhere the code tests UBound, which is one
                            ' less.
                            If fields.Length = 8 Then
                                depositAmount = CDbl(fields(6).ToString)
                                depositRevised = 0
                                ' With no revised values, columns 47 and 48 get the placeholder,
                                ' and column 49 gets the deposit amount.
                                AppStartup.ArchiveSheet.Cells(archiveRow, 47).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 48).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 49).SetValue(Val(depositAmount))
                            ElseIf fields.Length = 10 Then
                                depositAmount = CDbl(fields(6).ToString)
                                depositRevised = CDbl(fields(7).ToString)
                                ' The CDbl on field 8 makes a non-numeric value throw, even though
                                ' the cell below is written through Val.
                                Dim extraValue As Double = CDbl(fields(8).ToString)
                                AppStartup.ArchiveSheet.Cells(archiveRow, 47).SetValue(Val(fields(7).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 48).SetValue(Val(fields(8).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 49).SetValue(Val(fields(6).ToString))
                            End If
                        ElseIf RowCounter.ReportYear > 2012 And RowCounter.ReportYear < 2018 Then
                            ' For 2013 to 2017 the deposit goes to column 17, and before 2013 to
                            ' column 16, replacing the 0 from the archive record.
                            depositRevised = CDbl(fields(6))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 17).SetValue(Val(depositRevised))
                        Else
                            depositRevised = CDbl(fields(6))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 16).SetValue(Val(depositRevised))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1123) Then
                        ' chargeRevised is cleared first, so a line of another length keeps
                        ' the old chargeAmount but no revised value.
                        chargeRevised = 0
                        ' An 8-field charge line sets only the amount. A 10-field line also sets
                        ' the revised amount from field 7.
                        If fields.Length = 8 Then

                            chargeAmount = CDbl(fields(6))
                            chargeRevised = 0
                        ElseIf fields.Length = 10 Then
                            chargeAmount = CDbl(fields(6))
                            chargeRevised = CDbl(fields(7))
                        End If
                        ' Columns 27 and 28 are written in every layout except 2013 to 2017.
                        ' Column 27 follows the same priority as the received branch, and column
                        ' 28 always takes the original charge.
                        If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                            If Val(chargeRevised) = 0 Then
                                If Val(receivedAmount) > 0 Then
                                    AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(receivedAmount))
                                Else
                                    AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(chargeAmount))
                                End If
                            ElseIf Val(chargeRevised) > 0 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(chargeRevised))
                            Else
                                AppStartup.ArchiveSheet.Cells(archiveRow, 27).SetValue(Val(chargeAmount))
                            End If
                            AppStartup.ArchiveSheet.Cells(archiveRow, 28).SetValue(Val(chargeAmount))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1130) Then
                        ' serviceRevised is cleared before the length test, so a line of another
                        ' length leaves no revised service value.
                        serviceRevised = 0
                        If fields.Length = 8 Then
                            serviceAmount = CDbl(fields(6))
                            serviceRevised = CDbl(StringDecoder.ReadString(1013))
                        ElseIf fields.Length = 10 Then
                            serviceAmount = CDbl(fields(6))
                            serviceRevised = CDbl(fields(7).ToString)
                        End If
                        ' Service amounts are written only from 2018. Column 29 prefers a positive
                        ' revised value, and column 30 holds the original.
                        If RowCounter.ReportYear > 2017 Then
                            If Val(serviceRevised) > 0 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 29).SetValue(Val(serviceRevised))
                            Else
                                AppStartup.ArchiveSheet.Cells(archiveRow, 29).SetValue(Val(serviceAmount))
                            End If

                            AppStartup.ArchiveSheet.Cells(archiveRow, 30).SetValue(Val(serviceAmount))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1141) Then
                        ' The revised tax and the original tax go to columns 31 and 32 in
                        ' every year layout except 2013 to 2017.
                        taxRevised = 0
                        If fields.Length = 8 Then
                            taxAmount = CDbl(fields(6).ToString)
                            taxRevised = 0
                        ElseIf fields.Length = 10 Then
                            taxAmount = CDbl(fields(6).ToString)
                            taxRevised = CDbl(fields(7).ToString)
                        End If
                        If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 31).SetValue(Val(taxRevised))
                            AppStartup.ArchiveSheet.Cells(archiveRow, 32).SetValue(Val(taxAmount))
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1158) Then
                        ' An 8-field line puts the placeholder in column 33 and the amount in
                        ' column 34. A 10-field line puts field 7 in 33 and field 6 in 34. Both
                        ' apply outside 2013 to 2017.
                        If fields.Length = 8 Then
                            otherAmount1 = CDbl(fields(6).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 33).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 34).SetValue(Val(fields(6).ToString))
                            End If
                        ElseIf fields.Length = 10 Then
                            otherAmount1 = CDbl(fields(6).ToString)
                            ' This CDbl converts field 7 only so that a non-numeric value throws.
                            ' The cell is written from Val of the same field.
                            Dim checkValue As Double = CDbl(fields(7).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 33).SetValue(Val(fields(7).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 34).SetValue(Val(fields(6).ToString))
                            End If
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1177) Then
                        ' This code follows the same pattern in columns 35 and 36 and sets
                        ' otherAmount2.
                        If fields.Length = 8 Then
                            otherAmount2 = CDbl(fields(6).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 35).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 36).SetValue(Val(fields(6).ToString))
                            End If
                        ElseIf fields.Length = 10 Then
                            otherAmount2 = CDbl(fields(6).ToString)
                            Dim checkValue As Double = CDbl(fields(7).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 35).SetValue(Val(fields(7).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 36).SetValue(Val(fields(6).ToString))
                            End If
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1194) Then
                        ' This code follows the same pattern in columns 37 and 38. It clears
                        ' otherAmount3 first, so a line of another length leaves it at 0.
                        otherAmount3 = 0
                        If fields.Length = 8 Then
                            otherAmount3 = CDbl(fields(6).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 37).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 38).SetValue(Val(fields(6).ToString))
                            End If
                        ElseIf fields.Length = 10 Then
                            otherAmount3 = CDbl(fields(6).ToString)
                            Dim checkValue As Double = CDbl(fields(7).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 37).SetValue(Val(fields(7).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 38).SetValue(Val(fields(6).ToString))
                            End If
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1201) Then
                        ' Unlike the other amounts, otherAmount4 takes the revised value in
                        ' field 7. It stays 0 for an 8-field line, so column 50 includes it
                        ' only when a revised value is supplied.
                        otherAmount4 = 0
                        If fields.Length = 8 Then
                            Dim checkValue As Double = CDbl(fields(6).ToString)
                            otherAmount4 = 0
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 39).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 40).SetValue(Val(fields(6).ToString))
                            End If
                        ElseIf fields.Length = 10 Then
                            Dim checkValue As Double = CDbl(fields(6).ToString)
                            otherAmount4 = CDbl(fields(7).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 39).SetValue(Val(fields(7).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 40).SetValue(Val(fields(6).ToString))
                            End If
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1208) Then
                        ' This code uses three columns. An 8-field line puts the placeholder in 41
                        ' and 42, and a 10-field line puts fields 7 and 8 there. Field 6 goes to
                        ' column 43 either way.
                        If fields.Length = 8 Then
                            otherAmount5 = CDbl(fields(6).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 41).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 42).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 43).SetValue(Val(fields(6).ToString))
                            End If
                        ElseIf fields.Length = 10 Then
                            otherAmount5 = CDbl(fields(6).ToString)
                            Dim checkValue As Double = CDbl(fields(7).ToString)
                            Dim extraValue As Double = CDbl(fields(8).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 41).SetValue(Val(fields(7).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 42).SetValue(Val(fields(8).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 43).SetValue(Val(fields(6).ToString))
                            End If
                        End If
                    ElseIf fields(5) = StringDecoder.ReadString(1215) Then
                        ' This code repeats the three-column pattern in columns 44 to 46 and sets
                        ' otherAmount6.
                        If fields.Length = 8 Then
                            otherAmount6 = CDbl(fields(6).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 44).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 45).SetValue(StringDecoder.ReadString(1013))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 46).SetValue(Val(fields(6).ToString))
                            End If
                        ElseIf fields.Length = 10 Then
                            otherAmount6 = CDbl(fields(6).ToString)
                            Dim checkValue As Double = CDbl(fields(7).ToString)
                            Dim extraValue As Double = CDbl(fields(8).ToString)
                            If RowCounter.ReportYear < 2013 Or RowCounter.ReportYear > 2017 Then
                                AppStartup.ArchiveSheet.Cells(archiveRow, 44).SetValue(Val(fields(7).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 45).SetValue(Val(fields(8).ToString))
                                AppStartup.ArchiveSheet.Cells(archiveRow, 46).SetValue(Val(fields(6).ToString))
                            End If
                        End If
                    End If

                    ' Column 50 is recomputed after every charge line, so it always reflects
                    ' the amounts seen so far for this row. When chargeRevised is non-zero,
                    ' serviceRevised replaces serviceAmount, but chargeAmount itself is always
                    ' summed. For example, charge 100, service 20 (revised 15), tax 5 and
                    ' deposit 10 give 135, or 130 once a revised charge is present.
                    If RowCounter.ReportYear > 2017 Then
                        If Val(chargeRevised) = 0 Then
                            AppStartup.ArchiveSheet.Cells(archiveRow, 50).SetValue(Val(chargeAmount) + Val(serviceAmount) + Val(taxAmount) + Val(otherAmount1) + Val(otherAmount2) + Val(otherAmount3) + Val(otherAmount4) + Val(otherAmount5) + Val(otherAmount6) + Val(depositAmount))
                        Else
                            AppStartup.ArchiveSheet.Cells(archiveRow, 50).SetValue(Val(chargeAmount) + Val(serviceRevised) + Val(taxAmount) + Val(otherAmount1) + Val(otherAmount2) + Val(otherAmount3) + Val(otherAmount4) + Val(otherAmount5) + Val(otherAmount6) + Val(depositAmount))
                        End If
                    End If
                End If
                ' Every line counts, whatever its record type.
                linesRead += 1

                ' Erase releases the field array before the next line is split.
                Erase fields

                ' The check runs after every line of any type, so the trim happens every batchSize
                ' lines counted across all record types.
                If linesRead = batchSize Then
                    ' linesRead goes back to 0, so the next trim comes after another full batch.
                    linesRead = 0
                    Try
                        ' The trim is attempted only on the Windows NT platform family. On other
                        ' platforms the counter is still reset, but nothing is logged.
                        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                            ' The log entry records summaryRow at the moment of the trim, as a
                            ' progress marker.
                            AppStartup.WriteLog(StringDecoder.ReadString(29075), StringDecoder.ReadString(30049) & CStr(summaryRow), StringDecoder.ReadString(29230))
                            ' Passing -1 for both sizes asks Windows to page out as much of
                            ' the process working set as it can. A failure is only logged and
                            ' reading continues.
                            Dim trimResult As Integer = SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)
                            ' This entry is logged after the call returns, whatever value
                            ' trimResult holds.
                            AppStartup.WriteLog(StringDecoder.ReadString(29301), StringDecoder.ReadString(30146), StringDecoder.ReadString(29230))
                        End If
                    Catch ex As Exception
                        ' Any exception from the trim or its logging is logged here and does not
                        ' stop the read.
                        AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(30207), StringDecoder.ReadString(29230))
                    End Try
                End If

            End While

            ' Reached only when the whole file is read without an early exit or exception.
            ' Only then is FillExcelSheet run.
            reader.Close()
            ' Dispose after Close does no harm, and the Finally block's second Dispose is also
            ' allowed by StreamReader.
            reader.Dispose()
            ' The batch ends before FillExcelSheet, as in ImportExcelFile.
            batchOpen = False
            ' batchOpen was cleared first, so the Finally block does not call EndUpdate a second
            ' time.
            AppStartup.SourceWorkbook.EndUpdate()
            ' _isBusy is set before FillExcelSheet runs and is not cleared in this method.
            _isBusy = True
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(30258))
            ' The completion log records summaryRow, the index of the next free summary row,
            ' before FillExcelSheet runs.
            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(30414) & CStr(summaryRow), StringDecoder.ReadString(29104))

            ' FillExcelSheet runs outside the update batch. An exception inside it reaches the
            ' Catch below, and the summary rows already written stay.
            FillExcelSheet()
            ' This entry is written only when FillExcelSheet returns normally.
            AppStartup.WriteLog(StringDecoder.ReadString(30491), StringDecoder.ReadString(30518), StringDecoder.ReadString(29104))
        Catch ex As Exception
            ' The exception message is logged with the form's Name. No message is shown to the
            ' user, and the rows already written stay in the sheets.
            AppStartup.WriteLog(ex.Message, Name, StringDecoder.ReadString(29104))
        Finally
            ' This closes the batch only for an exit or exception that came after BeginUpdate and
            ' before the normal EndUpdate.
            If batchOpen Then AppStartup.SourceWorkbook.EndUpdate()
            ' The reader is disposed on every exit path once the file has been opened, including
            ' Exit Sub from a rejected detail record.
            If reader IsNot Nothing Then reader.Dispose()
        End Try

    End Sub

End Class
