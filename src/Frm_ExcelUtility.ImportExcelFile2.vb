' Reads a delimited text file line by line and splits each line into fields. Field 1 gives the
' record type, and each type fills different form-level state: header values, report settings, an
' item record array, a linked row array, and a salary record array together with the detail lines
' that follow each salary record. The path comes from AppStartup.ErrorText or from an
' OpenFileDialog. After the whole file is read, a log entry is written and FillExcelSheet runs on
' the filled arrays. Line order matters: the settings record sets RowCounter.ReportYear, linked
' rows read the latest item record, and detail lines update the latest salary record. Any
' exception stops the import with a message box and skips FillExcelSheet.
Imports System.IO
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Results go only into form fields, not a return value. At the start only _salaryAmount is
    ''' reset, so _recordIndex, _rowCount and _roundedAmount carry over from earlier calls and the
    ''' arrays keep growing from where they were.
    ''' </summary>
    Private Sub ImportExcelFile2()
        Try
            ' The dialog is used only when AppStartup.ErrorText is empty on entry; otherwise that
            ' value is used as the path directly.
            Dim OFD As New OpenFileDialog
            ' _salaryAmount counts only the salary lines of this file. _roundedAmount, which
            ' indexes the salary array, is not reset here.
            _salaryAmount = 0
            ' A non-empty AppStartup.ErrorText skips the dialog. This method never clears it, so
            ' after one successful pick a later call opens the same path again without asking.
            If AppStartup.ErrorText = "" Then
                ' The filter text is decoded at runtime from index 1, so the choice of file types
                ' lives in the string table, not in this method.
                OFD.Filter = StringDecoder.ReadString(1)
                If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The chosen path is stored in AppStartup.ErrorText, which the checks and the
                    ' StreamReader below read from.
                    AppStartup.ErrorText = OFD.FileName
                End If
            End If
            ' Cancelling the dialog leaves the path empty. The method then returns before any file
            ' is opened, log entry written or array touched.
            If AppStartup.ErrorText = "" Then
                Exit Sub : End If
            ' The Using block disposes the reader on every exit: normal end of file, the Exit Sub
            ' branches inside the loop, and exceptions passed on to the Catch below.
            Using sr As New StreamReader(AppStartup.ErrorText)
            ' The start entry is logged only after the file opens. An open failure goes straight
            ' to the Catch without a log entry.
            AppStartup.WriteLog(StringDecoder.ReadString(29574), StringDecoder.ReadString(29104), StringDecoder.ReadString(29630))
            While (Not sr.EndOfStream)
                ' Holds the LookupRate result for a linked row. A zero result means the running
                ' _balanceAmount is used instead.
                Dim W As Double
                Dim Line As String = sr.ReadLine()
                Dim colA As String()
                ' The split uses delimiter string 206 with no limit (-1), and CompareMethod.Text
                ' matches the delimiter without regard to case. Empty fields are kept, so field
                ' positions stay fixed. For example, "a" + d + d + "b" gives four elements with
                ' two empty ones in the middle.
                colA = Split(Line, StringDecoder.ReadString(206), -1, CompareMethod.Text)
                ' A blank line splits into a single empty element and is skipped.
                If UBound(colA) < 1 Then Continue While
                ' Dispatches on the type in field 1. A type that matches no case is ignored, and
                ' the loop moves on to the next line.
                Select Case colA(1)
                    Case StringDecoder.ReadString(209)
                        ' Header record of type 209. Fields 2, 4, 6, 9 and 14 are read
                        ' unconditionally, so a line of this type with fewer than 15 fields throws
                        ' and ends the import.
                        _validationResult.CompanyCode = colA(2)
                        _validationResult.HeaderDate = colA(4)
                        _validationResult.BatchNumber = colA(6)
                        _validationResult.Currency = colA(9)
                        ' The status depends only on the exact length of field 14. A value of 20
                        ' characters gets string 214; 19 or 21 characters, or an empty field, get
                        ' string 223.
                        If (Len(colA(14)) = 20) Then
                            _validationResult.HeaderStatus = StringDecoder.ReadString(214)
                        Else
                            _validationResult.HeaderStatus = StringDecoder.ReadString(223)
                        End If
                        ' A field of only spaces stores an empty note. Otherwise the untrimmed
                        ' original value is stored.
                        If (Trim(colA(14)) <> "") Then
                            _validationResult.HeaderNote = colA(14)
                        Else
                            _validationResult.HeaderNote = ""
                        End If
                    Case StringDecoder.ReadString(234)
                        ' Settings record of type 234. Field 4 must equal AppStartup.DownloadUrl,
                        ' or the import stops here.
                        _reportSettings.RecordMode = colA(4)
                        ' On a mismatch the method shows a message and returns. Nothing further is
                        ' read and FillExcelSheet is not called, but the header values already
                        ' stored stay set.
                        If (_reportSettings.RecordMode <> AppStartup.DownloadUrl) Then
                            MsgBox(StringDecoder.ReadString(239))
                            Exit Sub
                        End If
                        _reportSettings.AccountCode = colA(12)
                        _reportSettings.AccountName = colA(14)
                        _reportSettings.Department = colA(15)
                        _reportSettings.DetailFullPeriod = colA(16)
                        ' The first four characters of field 16 become the report year. For
                        ' example, "2019..." gives 2019. A non-numeric start makes CInt throw,
                        ' which ends the import. Salary lines read this year, so this record must
                        ' come before them in the file.
                        RowCounter.ReportYear = CInt(Strings.Left(_reportSettings.DetailFullPeriod, 4))
                        _reportSettings.DetailColumn17 = colA(17)
                        _reportSettings.DetailColumn18 = colA(18)
                        _reportSettings.DetailColumn19 = colA(19)
                        _reportSettings.DetailColumn20 = colA(20)
                        _reportSettings.DetailColumn21 = colA(21)
                        _reportSettings.DetailColumn22 = colA(22)
                        _reportSettings.DetailColumn23 = colA(23)
                        _reportSettings.DetailColumn24 = colA(24)
                        ' Fields 25 and 39 go through GetStateName rather than being copied as-is.
                        _reportSettings.DetailStateName = GetStateName(colA(25))
                        _reportSettings.DetailColumn26 = colA(26)
                        _reportSettings.DetailColumn27 = colA(27)
                        _reportSettings.DetailColumn28 = colA(28)
                        _reportSettings.DetailColumn29 = colA(29)
                        _reportSettings.DetailColumn30 = colA(30)
                        ' The category is stored uppercased and trimmed, so later comparisons on
                        ' it do not depend on case or padding.
                        _reportSettings.DetailCategory = Trim(UCase(colA(31)))
                        _reportSettings.DetailColumn32 = colA(32)
                        _reportSettings.DetailColumn33 = colA(33)
                        _reportSettings.DetailColumn34 = colA(34)
                        _reportSettings.DetailColumn35 = colA(35)
                        _reportSettings.DetailColumn36 = colA(36)
                        _reportSettings.DetailColumn37 = colA(37)
                        _reportSettings.DetailColumn38 = colA(38)
                        _reportSettings.DetailStateNameAlt = GetStateName(colA(39))
                        _reportSettings.DetailColumn40 = colA(40)
                        _reportSettings.DetailColumn41 = colA(41)
                        _reportSettings.DetailColumn42 = colA(42)
                        _reportSettings.DetailColumn43 = colA(43)
                        ' Indexes up to 47 are read without a length check, so a settings line
                        ' with fewer than 48 fields throws and ends the import.
                        _reportSettings.DetailReference = colA(47)

                        ' Fields 54 to 60 are read only when the line has at least 61 elements.
                        ' Shorter lines leave DetailExtraA and Note2 to Note7 at their earlier
                        ' values.
                        If (UBound(colA) >= 60) Then
                            _reportSettings.DetailExtraA = colA(54)
                            _reportSettings.Note2 = colA(55)
                            _reportSettings.Note3 = colA(56)
                            _reportSettings.Note4 = colA(57)
                            _reportSettings.Note5 = colA(58)
                            _reportSettings.Note6 = colA(59)
                            _reportSettings.Note7 = colA(60)
                        End If
                        ' The check passes when at least one of fields 7 and 8 is exactly 15
                        ' characters long. If neither is, a message is shown and the method
                        ' returns before these two fields are stored.
                        If Not ((Len(colA(7)) = 15) Or (Len(colA(8)) = 15)) Then
                            Dim MsgResult = MsgBox(StringDecoder.ReadString(275))
                            Exit Sub
                        End If
                        _reportSettings.DetailStartText = colA(7)
                        _reportSettings.DetailEndText = colA(8)
                        ' Val reads only the leading numeric part. For example, "1250.75" gives
                        ' 1250.75, "1,250" gives 1, and a non-numeric value gives 0, with no
                        ' exception.
                        _reportSettings.AmountValue = Val(colA(13))
                        _reportSettings.DetailColumn30 = colA(30)
                        _reportSettings.DetailNote = colA(45)
                        ' The round trip through Val normalizes the text. For example, "00042" is
                        ' stored as "42".
                        _reportSettings.DetailCodeText = CStr(Val(colA(42)))
                    Case StringDecoder.ReadString(927)
                        ' Item record of type 927. The array grows to fit index _recordIndex, and
                        ' ReDim Preserve keeps every earlier record.
                        AppStartup.ShowWaitMessage("")
                        ReDim Preserve _errorRecords(CInt(_recordIndex))
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(30559) & CStr(_recordIndex))
                        ' CInt on field 3 throws for a non-numeric value, which ends the import
                        ' through the Catch.
                        _errorRecords(CInt(_recordIndex)).ItemColumn3 = CInt(colA(3))
                        _errorRecords(CInt(_recordIndex)).ItemColumn11 = colA(11)
                        _errorRecords(CInt(_recordIndex)).ItemColumn13 = colA(13)
                        _errorRecords(CInt(_recordIndex)).ItemColumn15 = colA(15)
                        ' A non-empty field 17 is split into parts of 2, 2 and 4 characters and
                        ' rejoined with string 356 between them. For example, "25032019" becomes
                        ' "25" + s + "03" + s + "2019". A value under 8 characters makes Substring
                        ' throw. An empty field leaves ItemColumn17 unset.
                        If (Len(colA(17)) > 0) Then
                            Dim Dd As String = colA(17).ToString.Substring(0, 2)
                            Dim Mm As String = colA(17).ToString.Substring(2, 2)
                            Dim yy As String = colA(17).ToString.Substring(4, 4)
                            _errorRecords(CInt(_recordIndex)).ItemColumn17 = Dd & StringDecoder.ReadString(356) & Mm & StringDecoder.ReadString(356) & yy
                        End If
                        _errorRecords(CInt(_recordIndex)).ItemColumn20 = colA(20)
                        _errorRecords(CInt(_recordIndex)).ItemColumn21 = colA(21)
                        ' _consolCode always holds field 22 of the latest item record read.
                        _consolCode = colA(22)
                        _errorRecords(CInt(_recordIndex)).ItemColumn22 = colA(22)
                        _errorRecords(CInt(_recordIndex)).ItemColumn23 = colA(23)
                        _errorRecords(CInt(_recordIndex)).ItemColumn24 = colA(24)
                        _errorRecords(CInt(_recordIndex)).ItemColumn25 = colA(25)
                        _errorRecords(CInt(_recordIndex)).ItemColumn28 = CStr(Val(colA(28)))
                        _errorRecords(CInt(_recordIndex)).ItemColumn26 = colA(26)
                        _errorRecords(CInt(_recordIndex)).ItemColumn35 = colA(35)
                        ' Field 36 is kept, untrimmed, only when its trimmed uppercase form equals
                        ' string 955 or string 958. Any other value is stored as empty.
                        If UCase(Trim(colA(36))) = StringDecoder.ReadString(955) Then
                            _errorRecords(CInt(_recordIndex)).ItemColumn36 = colA(36)
                        ElseIf UCase(Trim(colA(36))) = StringDecoder.ReadString(958) Then
                            _errorRecords(CInt(_recordIndex)).ItemColumn36 = colA(36)
                        Else
                            _errorRecords(CInt(_recordIndex)).ItemColumn36 = ""
                        End If
                        _errorRecords(CInt(_recordIndex)).ItemColumnExtra = ""
                        _errorRecords(CInt(_recordIndex)).ItemColumn0 = colA(0)
                        _errorRecords(CInt(_recordIndex)).ItemColumn1 = colA(1)
                        _errorRecords(CInt(_recordIndex)).ItemColumn2 = colA(2)
                        _errorRecords(CInt(_recordIndex)).ItemColumn4 = colA(4)
                        _errorRecords(CInt(_recordIndex)).ItemColumn5 = colA(5)
                        _errorRecords(CInt(_recordIndex)).ItemColumn29 = colA(29)
                        _errorRecords(CInt(_recordIndex)).ItemColumn30 = colA(30)
                        _errorRecords(CInt(_recordIndex)).ItemColumn31 = colA(31)
                        _errorRecords(CInt(_recordIndex)).ItemColumn32 = colA(32)
                        _errorRecords(CInt(_recordIndex)).ItemColumn33 = colA(33)
                        _errorRecords(CInt(_recordIndex)).ItemColumn34 = colA(34)
                        _errorRecords(CInt(_recordIndex)).ItemColumn38 = colA(38)
                        ' Normalized through Val in the same way as the other numeric fields, so
                        ' "007" is stored as "7".
                        _errorRecords(CInt(_recordIndex)).ItemColumn7 = CStr(Val(colA(7)))
                        _errorRecords(CInt(_recordIndex)).ItemColumn8 = colA(8)
                        _errorRecords(CInt(_recordIndex)).ItemColumn33B = colA(33)
                        _errorRecords(CInt(_recordIndex)).ItemColumn34B = colA(34)
                        _errorRecords(CInt(_recordIndex)).ItemColumn37 = colA(37)
                        ' Fields 39 and 40 are optional and read only when the line has at least
                        ' 41 elements.
                        If (UBound(colA) >= 40) Then
                            _errorRecords(CInt(_recordIndex)).ItemColumn39 = colA(39)
                            _errorRecords(CInt(_recordIndex)).ItemColumn40 = colA(40)
                        End If
                        ' Advancing the index after filling makes _recordIndex - 1 the record just
                        ' written. Linked rows below depend on this.
                        _recordIndex = _recordIndex + 1
                        ' Resets the sequence counter, so linked rows after this item record
                        ' number again from 1 when LookupRate returns 0.
                        _balanceAmount = 1
                    Case StringDecoder.ReadString(961)
                        ' Linked row of type 961, stored at index _rowCount of _records.
                        ReDim Preserve _records(CInt(_rowCount))
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(30622) & CStr(_rowCount))
                        ' Reads the most recent item record, at _recordIndex - 1. If no item
                        ' record has been read yet in this or an earlier call, the index is -1,
                        ' the access throws, and the import ends.
                        If UCase(_errorRecords(CInt(_recordIndex - 1)).ItemColumn5) = StringDecoder.ReadString(955) Then
                            ' When the item record's field 5 matches string 955, its fields 11 and
                            ' 26 are carried over. Otherwise ErrorCount is "0" and LinkedColumn26
                            ' keeps its default.
                            _records(CInt(_rowCount)).LinkedColumn20 = _errorRecords(CInt(_recordIndex - 1)).ItemColumn20
                            _records(CInt(_rowCount)).LinkedColumn3 = CStr(_errorRecords(CInt(_recordIndex - 1)).ItemColumn3)
                            _records(CInt(_rowCount)).ErrorCount = _errorRecords(CInt(_recordIndex - 1)).ItemColumn11
                            _records(CInt(_rowCount)).LinkedColumn26 = _errorRecords(CInt(_recordIndex - 1)).ItemColumn26
                        Else
                            _records(CInt(_rowCount)).LinkedColumn20 = _errorRecords(CInt(_recordIndex - 1)).ItemColumn20
                            _records(CInt(_rowCount)).LinkedColumn3 = CStr(_errorRecords(CInt(_recordIndex - 1)).ItemColumn3)
                            _records(CInt(_rowCount)).ErrorCount = CStr(0)
                        End If
                        _records(CInt(_rowCount)).ReportColumn7 = colA(7)
                        _records(CInt(_rowCount)).AccountName = colA(9)
                        If _records(CInt(_rowCount)).AccountName = StringDecoder.ReadString(30687) Then
                            _records(CInt(_rowCount)).AccountName = colA(9)
                        End If
                        _records(CInt(_rowCount)).ReportColumn10 = colA(10)
                        _records(CInt(_rowCount)).ReportColumn11 = colA(11)
                        _records(CInt(_rowCount)).ReportColumn12 = colA(12)
                        ' The very first linked row in the array always gets sequence 1, and
                        ' _balanceAmount restarts at 1.
                        If _rowCount = 0 Then
                            _balanceAmount = 1
                            _records(CInt(_rowCount)).ReportSequence = CStr(_balanceAmount)
                        Else
                            ' Later rows ask LookupRate with field 12 and the previous row index.
                            ' Example: after an item record, two linked rows for which LookupRate
                            ' returns 0 get sequences "1" and "2" from _balanceAmount. A non-zero
                            ' result is stored as the sequence instead.
                            W = LookupRate(_records(CInt(_rowCount)).ReportColumn12, _rowCount - 1)
                            If W = 0 Then
                                _records(CInt(_rowCount)).ReportSequence = CStr(_balanceAmount)
                            Else
                                _records(CInt(_rowCount)).ReportSequence = CStr(W)
                            End If
                        End If
                        _records(CInt(_rowCount)).ItemColumn21 = colA(13)
                        _records(CInt(_rowCount)).ItemColumn22 = colA(14)
                        _records(CInt(_rowCount)).ItemColumn23 = colA(15)
                        _records(CInt(_rowCount)).ReportColumn18 = colA(18)
                        _records(CInt(_rowCount)).ReportColumn21 = colA(21)
                        ' Fields 22, 23 and 24 each get the same 2-2-4 split rejoined with string
                        ' 356 when non-empty. Each needs at least 8 characters.
                        If (Len(colA(22)) > 0) Then
                            Dim Dd As String = colA(22).ToString.Substring(0, 2)
                            Dim Mm As String = colA(22).ToString.Substring(2, 2)
                            Dim yy As String = colA(22).ToString.Substring(4, 4)
                            _records(CInt(_rowCount)).ReportColumn22 = Dd & StringDecoder.ReadString(356) & Mm & StringDecoder.ReadString(356) & yy
                        End If
                        If (Len(colA(23)) > 0) Then
                            Dim Dd As String = colA(23).ToString.Substring(0, 2)
                            Dim Mm As String = colA(23).ToString.Substring(2, 2)
                            Dim yy As String = colA(23).ToString.Substring(4, 4)
                            _records(CInt(_rowCount)).ReportColumn23 = Dd & StringDecoder.ReadString(356) & Mm & StringDecoder.ReadString(356) & yy
                        End If
                        If (Len(colA(24)) > 0) Then
                            Dim Dd As String = colA(24).ToString.Substring(0, 2)
                            Dim Mm As String = colA(24).ToString.Substring(2, 2)
                            Dim yy As String = colA(24).ToString.Substring(4, 4)
                            _records(CInt(_rowCount)).ReportColumn24 = Dd & StringDecoder.ReadString(356) & Mm & StringDecoder.ReadString(356) & yy
                        End If
                        ' Normalized through Val, so non-numeric text becomes "0".
                        _records(CInt(_rowCount)).ReportColumn25 = CStr(Val(colA(25)))
                        _records(CInt(_rowCount)).ReportColumn27 = colA(27)
                        _records(CInt(_rowCount)).ReportColumn7B = colA(7)
                        _records(CInt(_rowCount)).ItemColumn0 = colA(0)
                        _records(CInt(_rowCount)).ItemColumn1 = colA(1)
                        _records(CInt(_rowCount)).ItemColumn2 = colA(2)
                        _records(CInt(_rowCount)).ReportColumn3 = colA(3)
                        _records(CInt(_rowCount)).ItemColumn4 = colA(4)
                        _records(CInt(_rowCount)).ItemColumn5 = colA(5)
                        _records(CInt(_rowCount)).ReportColumn6 = colA(6)
                        _records(CInt(_rowCount)).ReportColumn8 = colA(8)
                        _records(CInt(_rowCount)).ReportColumn9 = colA(9)
                        _records(CInt(_rowCount)).ReportColumn16 = colA(16)
                        _records(CInt(_rowCount)).ReportColumn26 = colA(26)
                        _records(CInt(_rowCount)).ReportColumn28 = colA(28)
                        _records(CInt(_rowCount)).ItemColumn29 = colA(29)
                        ' Stored uppercased and trimmed.
                        _records(CInt(_rowCount)).ItemColumn30 = UCase(Trim(colA(30)))
                        _records(CInt(_rowCount)).ReportColumn4 = colA(4)
                        _records(CInt(_rowCount)).ReportColumn31 = colA(31)
                        _rowCount = _rowCount + 1
                        ' Both counters advance after the row is filled. _rowCount points to the
                        ' next free slot, and _balanceAmount gives the fallback sequence for the
                        ' next row.
                        _balanceAmount = _balanceAmount + 1
                    Case StringDecoder.ReadString(987)
                        ' Salary record of type 987. _roundedAmount is incremented before use, so
                        ' the new record goes to the next index. Starting from 0, the first record
                        ' lands at index 1, and this method never writes index 0.
                        _salaryAmount = _salaryAmount + 1
                        _roundedAmount = _roundedAmount + 1
                        ReDim Preserve _salaryRecordsBackup(CInt(_roundedAmount))
                        ' The row number stored is the array index as text.
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryRowNumber = CStr(_roundedAmount)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn3 = colA(3)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn6 = colA(6)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn7 = colA(7)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn8 = colA(8)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn9 = colA(9)
                        ' Fields 10 and 11 get the 2-2-4 date split joined with string 356 when
                        ' non-empty. For example, "01042018" becomes "01" + s + "04" + s + "2018".
                        If (Len(colA(10)) > 0) Then
                            Dim Dd As String = colA(10).ToString.Substring(0, 2)
                            Dim Mm As String = colA(10).ToString.Substring(2, 2)
                            Dim yy As String = colA(10).ToString.Substring(4, 4)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn10 = Dd & StringDecoder.ReadString(356) & Mm & StringDecoder.ReadString(356) & yy
                        End If
                        If (Len(colA(11)) > 0) Then
                            Dim Dd As String = colA(11).ToString.Substring(0, 2)
                            Dim Mm As String = colA(11).ToString.Substring(2, 2)
                            Dim yy As String = colA(11).ToString.Substring(4, 4)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn11 = Dd & StringDecoder.ReadString(356) & Mm & StringDecoder.ReadString(356) & yy
                        End If
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn12 = colA(12)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn16 = colA(16)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn17 = colA(17)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn17B = colA(17)

                        ' The report year from the settings record picks the field layout. Years
                        ' after 2012 read fields 18 to 38 (and 39). Earlier years read only fields
                        ' 18, 21 and 22.
                        If RowCounter.ReportYear > 2012 Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn18 = colA(18)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn21 = colA(21)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn34 = colA(34)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn35 = colA(35)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn22 = colA(22)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn23 = colA(23)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn37 = colA(37)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn36 = colA(36)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38 = colA(38)
                            ' SalaryColumn38 falls back in steps. It starts from field 38, takes
                            ' field 39 if that is blank or not an accepted value, and takes string
                            ' 955 if the result is still not string 958 or 955. Example: field 38
                            ' "X" and field 39 "" end as string 955.
                            If UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38)) = "" Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38 = colA(39)
                            End If
                            If UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38)) <> StringDecoder.ReadString(958) And UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38)) <> StringDecoder.ReadString(955) Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38 = colA(39)
                            End If
                            If UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38)) <> StringDecoder.ReadString(958) And UCase(Trim(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38)) <> StringDecoder.ReadString(955) Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38 = StringDecoder.ReadString(955)
                            End If
                        Else
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn18 = colA(18)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn21 = colA(21)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn22 = colA(22)
                        End If
                        ' Later writes win. SalaryColumn16, set from field 16 above, is replaced
                        ' here by field 22, and a later type 1022 line recomputes it again.
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn16 = colA(22)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn24 = colA(24)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn23B = colA(23)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn24B = colA(24)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn25 = colA(25)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn26 = colA(26)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn27 = colA(27)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn28 = colA(28)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn29 = colA(29)
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn18B = colA(18)
                        _salaryRecordsBackup(CInt(_roundedAmount)).ReportColumn31 = colA(31)
                        ' Years after 2015 read fields 39 to 66 without a length check, so a
                        ' shorter line throws and ends the import.
                        If (RowCounter.ReportYear > 2015) Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn39 = colA(39)
                            ' Field 40 is compared trimmed and uppercased here, but trimmed only
                            ' in the next check, so a lowercase value passes this test and not the
                            ' next.
                            If UCase(Trim(colA(40))) = StringDecoder.ReadString(958) Or UCase(Trim(colA(40))) = StringDecoder.ReadString(955) Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn39 = colA(40)
                            End If
                            If Trim(colA(40)) = StringDecoder.ReadString(955) Or Trim(colA(40)) = StringDecoder.ReadString(958) Then
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn36 = colA(36)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn37 = colA(37)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn38 = colA(38)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn39 = colA(39)
                            End If
                            ' Fields 40 and 50 go through CInt, so a non-numeric value in either
                            ' one ends the import through the Catch.
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn40 = CInt(colA(40))
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn41 = colA(41)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn42 = colA(42)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn43 = colA(43)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn44 = colA(44)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn45 = colA(45)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn46 = colA(46)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn47 = colA(47)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn48 = colA(48)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn49 = colA(49)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn50 = CInt(colA(50))
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn51 = colA(51)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn52 = colA(52)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn53 = colA(53)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn54 = colA(54)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn55 = colA(55)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn56 = colA(56)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn57 = colA(57)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn58 = colA(58)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn59 = colA(59)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn60 = colA(60)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn61 = colA(61)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn62 = colA(62)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn63 = colA(63)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn64 = colA(64)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn65 = colA(65)
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn66 = colA(66)
                            ' Fields 61 and 62 were first stored raw above. When they are
                            ' non-empty they are replaced with the 2-2-4 split joined with string
                            ' 356, and each needs at least 8 characters.
                            If (Len(colA(61)) > 0) Then
                                Dim Dd As String = colA(61).ToString.Substring(0, 2)
                                Dim Mm As String = colA(61).ToString.Substring(2, 2)
                                Dim yy As String = colA(61).ToString.Substring(4, 4)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn61 = Dd & StringDecoder.ReadString(356) & Mm & StringDecoder.ReadString(356) & yy
                            End If
                            If (Len(colA(62)) > 0) Then
                                Dim Dd As String = colA(62).ToString.Substring(0, 2)
                                Dim Mm As String = colA(62).ToString.Substring(2, 2)
                                Dim yy As String = colA(62).ToString.Substring(4, 4)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn62 = Dd & StringDecoder.ReadString(356) & Mm & StringDecoder.ReadString(356) & yy
                            End If
                        End If
                        If (RowCounter.ReportYear > 2017) Then
                            ' Lines for years after 2017 that stop before field 78 get the default
                            ' string in fields 68 to 78, and in field 67 when it is missing,
                            ' instead of failing on a missing index.
                            If (UBound(colA) < 78) Then
                                ' Field 67 is still read when the line reaches it. Only fields 68
                                ' to 78 are filled with the default string 1013.
                                If (UBound(colA) >= 67) Then _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn67 = colA(67) Else _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn67 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn68 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn69 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn70 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn71 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn72 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn73 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn74 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn75 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn76 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn77 = StringDecoder.ReadString(1013)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn78 = StringDecoder.ReadString(1013)
                            Else
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn67 = colA(67)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn68 = colA(68)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn69 = colA(69)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn70 = colA(70)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn71 = colA(71)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn72 = colA(72)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn73 = colA(73)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn74 = colA(74)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn75 = colA(75)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn76 = colA(76)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn77 = colA(77)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn78 = colA(78)
                            End If
                            ' When field 34 is positive and field 67 evaluates to 0 (empty,
                            ' non-numeric or zero), field 34's value is copied into
                            ' SalaryColumn67. For example, "150" and "" end with both set to
                            ' "150".
                            If (Val(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn34) > 0) Then
                                If (Val(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn67) = 0) Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn67 = _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn34
                                End If
                            End If
                        End If
                    ' Detail line of type 1022. It updates the salary record at _roundedAmount, so
                    ' it must come after the salary line it belongs to.
                    Case StringDecoder.ReadString(1022)
                        ' Field 5 picks which of the three values receives field 6. An unmatched
                        ' field 5 stores nothing, but the sum below is still recomputed.
                        If (colA(5) = StringDecoder.ReadString(1029)) Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryValueA = colA(6)
                        ElseIf (colA(5) = StringDecoder.ReadString(1042)) Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryValueB = colA(6)
                        ElseIf (colA(5) = StringDecoder.ReadString(1057)) Then
                            _salaryRecordsBackup(CInt(_roundedAmount)).SalaryValueC = colA(6)
                        End If
                        ' SalaryColumn16 becomes the sum of the A and B values through Val, and C
                        ' is left out. For example, A "1200.5" and B "300" give "1500.5". A
                        ' missing value counts as 0.
                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryColumn16 = CStr(Val(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryValueA) + Val(_salaryRecordsBackup(CInt(_roundedAmount)).SalaryValueB))
                    ' Detail line of type 1070 for the current salary record, with field 5
                    ' selecting which item field to fill.
                    Case StringDecoder.ReadString(1070)
                        Select Case colA(5)
                            Case StringDecoder.ReadString(1077)
                                If RowCounter.ReportYear > 2017 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem1 = colA(6)
                                ElseIf RowCounter.ReportYear > 2012 And RowCounter.ReportYear < 2018 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem1 = colA(6)
                                Else
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem1 = colA(6)
                                End If
                            ' Sub-types 1088 and 1099 both write SalaryItem2, so whichever line
                            ' comes later in the file wins.
                            Case StringDecoder.ReadString(1088)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem2 = colA(6)
                            Case StringDecoder.ReadString(1099)
                                _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem2 = colA(6)
                            Case StringDecoder.ReadString(1110)
                                If RowCounter.ReportYear > 2017 Then
                                    ' colA.Length is the element count, one more than UBound. With
                                    ' 8 elements only field 6 is taken and the B and C parts get
                                    ' string 1013. With 10 elements fields 7 and 8 are taken too.
                                    ' Any other count stores nothing for this item.
                                    If colA.Length = 8 Then
                                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem3 = colA(6)
                                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem3B = StringDecoder.ReadString(1013)
                                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem3C = StringDecoder.ReadString(1013)
                                    ElseIf colA.Length = 10 Then
                                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem3 = colA(6)
                                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem3B = colA(7)
                                        _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem3C = colA(8)
                                    End If
                                ElseIf RowCounter.ReportYear > 2012 And RowCounter.ReportYear < 2018 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem3B = colA(6)
                                Else
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem3B = colA(6)
                                End If
                            Case StringDecoder.ReadString(1123)
                                ' Same 8-or-10 element rule. Items 4 to 10 have a B part only, so
                                ' with 10 elements field 8 is ignored.
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem4 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem4B = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem4 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem4B = colA(7)
                                End If
                            Case StringDecoder.ReadString(1130)
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem5 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem5B = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem5 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem5B = colA(7)
                                End If
                            Case StringDecoder.ReadString(1141)
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem6 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem6B = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem6 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem6B = colA(7)
                                End If
                            Case StringDecoder.ReadString(1158)
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem7 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem7B = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem7 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem7B = colA(7)
                                End If
                            Case StringDecoder.ReadString(1177)
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem8 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem8B = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem8 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem8B = colA(7)
                                End If
                            Case StringDecoder.ReadString(1194)
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem9 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem9B = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem9 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem9B = colA(7)
                                End If
                            Case StringDecoder.ReadString(1201)
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem10 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem10B = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem10 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem10B = colA(7)
                                End If
                            Case StringDecoder.ReadString(1208)
                                ' Items 11 and 12 have B and C parts, like item 3 for years after
                                ' 2017, and take fields 7 and 8 when the line has 10 elements.
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem11 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem11B = StringDecoder.ReadString(1013)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem11C = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem11 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem11B = colA(7)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem11C = colA(8)
                                End If
                            Case StringDecoder.ReadString(1215)
                                If colA.Length = 8 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem12 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem12B = StringDecoder.ReadString(1013)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem12C = StringDecoder.ReadString(1013)
                                ElseIf colA.Length = 10 Then
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem12 = colA(6)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem12B = colA(7)
                                    _salaryRecordsBackup(CInt(_roundedAmount)).SalaryItem12C = colA(8)
                                End If
                        End Select
                End Select
            End While
            End Using
            ' The closing log entry is written only after the reader is closed and every line has
            ' been processed with no early return.
            AppStartup.WriteLog(StringDecoder.ReadString(30491), StringDecoder.ReadString(29104), StringDecoder.ReadString(29630))
            ' FillExcelSheet is called only here, so it never runs after a cancelled dialog, a
            ' settings mismatch, a failed length check or an exception.
            FillExcelSheet()
        Catch ex As Exception
            ' Any exception from opening, parsing or conversion lands here. Only its message is
            ' shown, and arrays and settings filled before the failing line keep their values.
            MsgBox(ex.Message.ToString)
        End Try

    End Sub


End Class
