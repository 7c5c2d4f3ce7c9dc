Imports System.IO
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads one delimited input file line by line and dispatches each line on the record type in
    ''' field 1. The types are header, branch, group-loan, summary, demand, and two kinds of keyed
    ''' sub-record. Group-loan lines are built into MyRDets and summary lines into MyRSumm. Header,
    ''' branch and demand data go into form fields instead. The two output files under
    ''' Application.StartupPath are written only after the whole input has been read. Any exception
    ''' is logged by the outer handler and not rethrown.
    ''' </summary>
    Private Sub ExportUtilityRecords()

        ' A new Stopwatch is created on every call. It is started just before the parse loop and
        ' is not stopped anywhere in this method.
        _runStopwatch = New Stopwatch()
        ' Counts summary rows, starting at 2. The same value feeds the progress message, the row
        ' cap check, several log entries and _scaleFactor.
        Dim CounterJahcho As Double = 2
        ' Declared outside the Try so the Finally block can dispose the reader on every exit path,
        ' including Exit Sub and exceptions.
        Dim sr As StreamReader = Nothing

        Try

            Dim fd As OpenFileDialog = New OpenFileDialog
            Dim MyRSumm As New StringBuilder()
            Dim MyRDets As New StringBuilder()
            ' Reset here and raised once per demand record, so after a run it holds that file's
            ' demand count. _recordIndex, _roundedAmount and _rowCount are only incremented in
            ' this method, never reset.
            _salaryAmount = 0
            ' Counts the lines that pass the field-count test, and wraps back to 0 each time it
            ' reaches BrNoChk to trigger the periodic memory trim.
            Dim varBarraStop As Double = 0


            ' The dialog appears only while no input path is set. A cancelled dialog leaves
            ' ErrorText empty, so opening the StreamReader below throws and the outer handler logs
            ' it.
            If AppStartup.ErrorText = "" Then
                ' The file-type filter text comes from ReadString(1).
                fd.Filter = StringDecoder.ReadString(1)
                If fd.ShowDialog() = DialogResult.OK Then
                    ' The chosen path is kept in the shared AppStartup.ErrorText. A later call
                    ' finds it set and skips the dialog unless something else clears it.
                    AppStartup.ErrorText = fd.FileName
                End If
            End If

            ' Both extracts are deleted before parsing. An early return or an exception then
            ' leaves no file from an earlier run, because new files are written only after the
            ' loop ends.
            If System.IO.File.Exists(Application.StartupPath & StringDecoder.ReadString(31306)) Then
                System.IO.File.Delete(Application.StartupPath & StringDecoder.ReadString(31306))
            End If
            If System.IO.File.Exists(Application.StartupPath & StringDecoder.ReadString(31339)) Then
                System.IO.File.Delete(Application.StartupPath & StringDecoder.ReadString(31339))
            End If

            Dim BrNoChk As Double
            ' Default number of processed lines between memory trims. A value read from the
            ' command file replaces it.
            BrNoChk = 400000
            'open command File
            If System.IO.File.Exists(Application.StartupPath & StringDecoder.ReadString(29462)) Then
                ' The command file exists, so its first line sets the trim interval.
                Dim OBRCFLE As New StreamReader(Application.StartupPath & StringDecoder.ReadString(29462))
                Try
                    ' The string is converted implicitly to Double, and non-numeric text throws
                    ' into the outer handler. An empty file gives Nothing, which converts to 0.
                    ' The counter is checked only after being raised to at least 1, so 0 means no
                    ' trim ever runs.
                    BrNoChk = OBRCFLE.ReadLine()
                Finally
                    ' Runs in the Finally so the command file is released even when the conversion
                    ' throws.
                    OBRCFLE.Close()
                    OBRCFLE.Dispose()
                End Try
            Else
                'command not exist so create it
                Dim WriteBrNuncommand As System.IO.StreamWriter
                ' A missing command file is created holding the text from ReadString(29497). This
                ' run keeps 400000, because the new file is not read back.
                WriteBrNuncommand = New StreamWriter(Application.StartupPath & StringDecoder.ReadString(29462))
                WriteBrNuncommand.WriteLine(StringDecoder.ReadString(29497))
                WriteBrNuncommand.Close()
                WriteBrNuncommand.Dispose()
            End If


            ' The interval is also copied into _batchSize, a class field.
            _batchSize = BrNoChk

            ' This reader drives the parse loop. A failure here, such as an empty or missing path,
            ' ends the run before any line is read.
            sr = New StreamReader(AppStartup.ErrorText)

            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(29230), StringDecoder.ReadString(30708))
            Dim atr() As String
            ' The whole input is loaded a second time, but atr is used only for its Length, the
            ' total line count shown in the summary progress message.
            atr = System.IO.File.ReadAllLines(AppStartup.ErrorText)
            ' Raised once per group-loan record and shown only in that record's wait message.
            Dim CounterFinal As Double = 2
            _runStopwatch.Start()

            ' TcnNoHold is appended after every field of both output lines, so each line ends with
            ' a separator.
            Dim TcnNoHold As String = StringDecoder.ReadString(31376)
            ' ContComa and DoA live outside the loop so a summary record can read the product code
            ' and the pending line left by the group-loan record before it.
            Dim ContComa As String = ""
            Dim DoA As String = ""

            Do While sr.EndOfStream = False

                ' Split with CompareMethod.Text matches the separator without regard to case.
                ' Field 1 holds the record type; a blank line is skipped. An exception in the
                ' loop ends the run through the outer handler before either file is written.
                Dim arRou() As String = Split(sr.ReadLine, StringDecoder.ReadString(206), , CompareMethod.Text)
                ' A line without the separator splits into a single field with UBound 0, so it is
                ' skipped like a blank line. Skipped lines do not count toward the trim interval.
                If UBound(arRou) < 1 Then Continue Do
                If arRou(1) = StringDecoder.ReadString(209) Then
                    ' Header values are kept in _validationResult. HeaderDate must hold at least
                    ' eight characters, because the branch record cuts it into day, month and year
                    ' parts.
                    _validationResult.CompanyCode = arRou(2)
                    _validationResult.HeaderDate = arRou(4)
                    _validationResult.BatchNumber = arRou(6)
                    _validationResult.Currency = arRou(9)
                    ' The header status depends only on field 14 being exactly 20 characters.
                    If Len(arRou(14)) = 20 Then
                        _validationResult.HeaderStatus = StringDecoder.ReadString(214)
                    Else
                        _validationResult.HeaderStatus = StringDecoder.ReadString(223)
                    End If
                    ' A field 14 made only of spaces is stored as an empty note, not as the
                    ' spaces.
                    If Trim(arRou(14)) <> "" Then
                        _validationResult.HeaderNote = arRou(14).ToString
                    Else
                        _validationResult.HeaderNote = ""
                    End If
                ElseIf arRou(1) = StringDecoder.ReadString(234) Then
                    ' Case Branch Info

                    _reportSettings.RecordMode = arRou(4)
                    ' A branch identity that differs from AppStartup.DownloadUrl stops the run
                    ' after a message. Since the old extracts were already deleted, no extract
                    ' remains.
                    If _reportSettings.RecordMode <> AppStartup.DownloadUrl Then
                        ' Exit Sub inside the Try still runs the Finally, so the reader is
                        ' disposed. No output file is written for this input.
                        MsgBox(StringDecoder.ReadString(239))
                        Exit Sub
                    End If
                    _reportSettings.AccountCode = arRou(12)
                    _reportSettings.AccountName = arRou(14)
                    _reportSettings.Department = arRou(15)
                    _reportSettings.DetailFullPeriod = arRou(16)
                    ' The report year comes from the first four characters of field 16, e.g.
                    ' "2019..." gives 2019, and CInt throws if they are not digits. The year
                    ' decides which demand fields are read (above 2012, 2015 and 2017). Demand
                    ' records therefore rely on the branch record coming first.
                    RowCounter.ReportYear = CInt(Microsoft.VisualBasic.Left(_reportSettings.DetailFullPeriod, 4))
                    _deducteeCount = RowCounter.ReportYear
                    _reportSettings.BR_TAN_NO = arRou(17)
                    _reportSettings.BR_PAN_No = arRou(18)
                    _reportSettings.BR_REG_NO = arRou(19)
                    _reportSettings.BR_SERVICE_TAX_NO = arRou(20)
                    _reportSettings.BR_VAT_NO = arRou(21)
                    _reportSettings.BR_CST_NO = arRou(22)
                    _reportSettings.BR_LBT_NO = arRou(23)
                    _reportSettings.BR_ADD1 = arRou(24)
                    ' Fields 25 and 39 are state values passed through GetStateName. The other
                    ' address fields are stored unchanged.
                    _reportSettings.DetailStateName = GetStateName(arRou(25))
                    _reportSettings.BR_Country = arRou(26)
                    _reportSettings.BR_City = arRou(27)
                    _reportSettings.BR_Zip_Code = arRou(28)
                    _reportSettings.BR_EMAIL = arRou(29)
                    _reportSettings.BR_PHONE = arRou(30)
                    ' The category is stored trimmed and upper-cased, so later comparisons need
                    ' not handle case or padding.
                    _reportSettings.DetailCategory = Trim(UCase(arRou(31)))
                    _reportSettings.BR_BusType = arRou(32)
                    _reportSettings.BR_Ag_Reg_Date = arRou(33)
                    _reportSettings.BR_STARTEGY_DATE = arRou(34)
                    _reportSettings.BR_TYPE = arRou(35)
                    _reportSettings.BR_PRE_BR_NO = arRou(36)
                    _reportSettings.BR_PRE_BR_NAME = arRou(37)
                    _reportSettings.FC_BR_DESIG = arRou(38)
                    _reportSettings.DetailStateNameAlt = GetStateName(arRou(39))
                    _reportSettings.FC_BR_DISTICT = arRou(40)
                    _reportSettings.FC_BR_Inst_Name = arRou(41)
                    _reportSettings.FC_BR_Inst_Acc_No = arRou(42)
                    _reportSettings.FC_BR_Inst_IFSC = arRou(43)

                    _reportSettings.DetailReference = arRou(47)
                    ' Count > 68 means at least 69 fields, so index 68 exists. Shorter branch
                    ' records skip these eight assignments, and those settings keep the values
                    ' they held before this record.
                    If arRou.Count > 68 Then
                        _reportSettings.DetailExtraA = arRou(54)
                        _reportSettings.Note2 = arRou(55)
                        _reportSettings.Note3 = arRou(56)
                        _reportSettings.Note4 = arRou(57)
                        _reportSettings.Note5 = arRou(58)
                        _reportSettings.Note6 = arRou(59)
                        _reportSettings.Note7 = arRou(60)
                        _reportSettings.FC_Acc_Block = arRou(68)
                    End If


                    ' The branch record is accepted only if field 7 or field 8 is exactly 15
                    ' characters long.
                    If Len(arRou(7)) = 15 Or Len(arRou(8)) = 15 Then

                    Else
                        ' The run stops after this message with nothing written, and the Finally
                        ' still disposes the reader.
                        MsgBox(StringDecoder.ReadString(275))
                        Exit Sub
                    End If
                    ' The header date is split into characters 0-1, 2-3 and 4-7, e.g. "25032020"
                    ' gives "25", "03", "2020". CDate reads the parts in the current culture's
                    ' date order. The header record must come before the branch record, or
                    ' HeaderDate is empty and Substring throws.
                    Dim DateString As String = Format(CDate(_validationResult.HeaderDate.Substring(0, 2) & StringDecoder.ReadString(356) & _validationResult.HeaderDate.Substring(2, 2) & StringDecoder.ReadString(356) & _validationResult.HeaderDate.Substring(4, 4)), StringDecoder.ReadString(992))

                    Dim BrN As Integer = StrComp(Trim(_validationResult.HeaderDate), "")
                    ' Fields 7 and 8 are the same values whose lengths were checked above, stored
                    ' as text.
                    _reportSettings.DetailStartText = arRou(7).ToString
                    _reportSettings.DetailEndText = arRou(8).ToString
                    ' Val turns field 13 into a number, giving 0 for blank or non-numeric text.
                    _reportSettings.AmountValue = Val(arRou(13))
                    _reportSettings.BR_PHONE = arRou(30)
                    _reportSettings.DetailNote = arRou(45)
                    ' Field 42 also went raw into FC_BR_Inst_Acc_No. Here Val makes it numeric, so
                    ' leading zeros are lost, e.g. "00123" gives 123.
                    _reportSettings.DetailCodeText = Val(arRou(42))


                ElseIf arRou(1) = StringDecoder.ReadString(927) Then
                    'Case Group Loan

                    ReDim Preserve _errorRecords(CInt(_recordIndex))
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(30768) & CounterFinal)
                    ' CInt throws on a non-numeric field 3, which ends the whole run through the
                    ' outer handler.
                    _errorRecords(_recordIndex).GapCount = CInt(arRou(3))
                    _errorRecords(_recordIndex).process_date = arRou(11)
                    _errorRecords(_recordIndex).Last_credit_trans = arRou(26)
                    _errorRecords(_recordIndex).Ag_bms_id_CO = arRou(20)
                    _errorRecords(_recordIndex).Ag_State_CO = arRou(5)

                    ' The consolidation code is overwritten by every group-loan record, so after
                    ' the loop it holds the last one's field 22.
                    _consolCode = arRou(22)
                    ' DateString is filled by the due-date step and read again by the second
                    ' due-date column, so both columns show the same value.
                    Dim DateString As String = ""
                    ' Both are cleared so the line and product code built here belong only to this
                    ' record. A summary record tests ContComa to decide whether this line is still
                    ' pending.
                    ContComa = ""
                    DoA = ""
                    CounterFinal = CounterFinal + 1
                    ' Val drops leading zeros and stops at the first non-numeric character, e.g.
                    ' "007" gives "7" and "12ab" gives "12".
                    DoA = DoA + Val(arRou(3).ToString).ToString + TcnNoHold
                    ' In the ReadString(29148) mode the product column is fixed text, and ContComa
                    ' stays empty.
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                        DoA = DoA + StringDecoder.ReadString(30862) + TcnNoHold
                    ElseIf arRou(20).ToString <> "" Then
                        ' A non-empty field 20 is mapped through TranslateKey to get the product
                        ' code written in this column.
                        ContComa = TranslateKey(arRou(20).ToString)
                        DoA = DoA + ContComa + TcnNoHold
                    Else
                        ContComa = arRou(20).ToString
                        If ContComa = "" Then
                            ' A positive field 4 with no product code writes the marker from
                            ' ReadString(31379). The next summary record replaces that marker with
                            ' its own product code.
                            If Val(arRou(4).ToString) > 0 Then
                                DoA = DoA + StringDecoder.ReadString(31379) + TcnNoHold
                            Else
                                DoA = DoA + ContComa + TcnNoHold
                            End If
                        Else
                            DoA = DoA + ContComa + TcnNoHold
                        End If

                    End If
                    ' Fields 21 to 25 each pass through Val and are formatted with the format
                    ' string from ReadString(1013). Blank or non-numeric text becomes 0 before
                    ' formatting.
                    DoA = DoA + Val(arRou(21).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoA = DoA + Val(arRou(22).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoA = DoA + Val(arRou(23).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoA = DoA + Val(arRou(24).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoA = DoA + Val(arRou(25).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    ' A blank field 39 writes the ReadString(1013) text itself as the column value
                    ' instead of a formatted number.
                    If Trim(arRou(39).ToString) <> "" Then
                        DoA = DoA + Val(arRou(39).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    Else
                        DoA = DoA + StringDecoder.ReadString(1013) + TcnNoHold
                    End If

                    DoA = DoA + Val(arRou(26).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    ' Fields 35 and 15 are copied as they are, with no trimming or separator
                    ' replacement.
                    DoA = DoA + arRou(35).ToString + TcnNoHold

                    DoA = DoA + arRou(15).ToString + TcnNoHold
                    ' Due Date Calc
                    If Len(arRou(17)) > 0 Then
                        ' The parts are joined with the ReadString(356) separator, parsed by
                        ' CDate, formatted with ReadString(30839) and parsed again, so the final
                        ' value depends on the current culture.
                        DateString = CDate(Format(CDate(arRou(17).ToString.Substring(0, 2) & StringDecoder.ReadString(356) & arRou(17).ToString.Substring(2, 2) & StringDecoder.ReadString(356) & arRou(17).ToString.Substring(4, 4)), StringDecoder.ReadString(30839)))

                        DoA = DoA + CStr(CDate(DateString)) + TcnNoHold
                    Else
                        ' A blank due date writes the ReadString(29794) text so the column count
                        ' stays the same.
                        DoA = DoA + StringDecoder.ReadString(29794) + TcnNoHold
                    End If


                    DoA = DoA + arRou(36).ToString + TcnNoHold

                    'Checking
                    If UCase(arRou(36).ToString) = StringDecoder.ReadString(955) Or UCase(arRou(36).ToString) = "" Then
                        DoA = DoA + arRou(11).ToString + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(29794) + TcnNoHold

                    ElseIf UCase(arRou(36).ToString) = StringDecoder.ReadString(958) Then
                        DoA = DoA + StringDecoder.ReadString(29794) + TcnNoHold
                        If UCase(arRou(13).ToString) = "" Then
                            DoA = DoA + arRou(11).ToString + TcnNoHold
                        Else
                            DoA = DoA + arRou(13).ToString + TcnNoHold
                        End If
                    End If

                    DoA = DoA + arRou(37).ToString + TcnNoHold
                    If Trim(arRou(40).ToString) <> "" Then
                        ' Field 40 is copied when it has non-space text, otherwise the
                        ' ReadString(29794) text fills the column.
                        DoA = DoA + arRou(40).ToString + TcnNoHold
                    Else
                        DoA = DoA + StringDecoder.ReadString(29794) + TcnNoHold
                    End If
                    DoA = DoA + StringDecoder.ReadString(29794) + TcnNoHold
                    ' Field 26 is written a second time in this format, followed by fixed filler
                    ' columns that keep later positions stable.
                    DoA = DoA + Val(arRou(26).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoA = DoA + StringDecoder.ReadString(1013) + TcnNoHold
                    DoA = DoA + StringDecoder.ReadString(1013) + TcnNoHold
                    DoA = DoA + Val(arRou(33).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoA = DoA + Val(arRou(34).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoA = DoA + StringDecoder.ReadString(1013) + TcnNoHold
                    DoA = DoA + StringDecoder.ReadString(1013) + TcnNoHold


                    ' These trailing columns are added only when DownloadUrl differs from
                    ' ReadString(29148), so line width depends on that setting.
                    If AppStartup.DownloadUrl <> StringDecoder.ReadString(29148) Then
                        ' IIf evaluates both branches. Field 28 is used when field 26's value is 0
                        ' or less. For example, "0" and "450" give 450.
                        DoA = DoA & IIf(Val(arRou(26).ToString) <= 0, Val(arRou(28).ToString), Val(arRou(26).ToString)) & TcnNoHold
                        DoA = DoA + arRou(15).ToString + TcnNoHold
                        ' Due Date Calcu
                        If Len(arRou(17)) > 0 Then
                            ' This runs under the same non-empty field 17 test as the first
                            ' due-date column, so DateString is already set and both columns
                            ' match.
                            DoA = DoA + CStr(CDate(DateString)) + TcnNoHold
                        Else
                            DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        End If
                        ' Field 11 is used when it is non-empty, otherwise field 13. IIf evaluates
                        ' both ToString calls either way.
                        DoA = DoA & IIf(Len(arRou(11).ToString) > 0, arRou(11).ToString, arRou(13).ToString) & TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        ' Written before _recordIndex is raised, so the column holds this record's
                        ' slot in _errorRecords.
                        DoA = DoA + CStr(_recordIndex) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        ' One less than field 7's value, e.g. "05" gives 4.
                        DoA = DoA + CStr(Val(arRou(7)) - 1) + TcnNoHold
                        ' Location
                        DoA = DoA + arRou(8).ToString.ToUpper + TcnNoHold
                        DoA = DoA + StringDecoder.ReadString(31400) + TcnNoHold
                        DoA = DoA + arRou(4).ToString + TcnNoHold
                    End If

                    ' Moves to the next slot. A later summary record reads the slot just filled
                    ' through _recordIndex - 1.
                    _recordIndex = _recordIndex + 1
                    ' Starts the summary sequence for this group at 1. Each summary row may
                    ' replace it with its field 4, writes it, and then adds 1.
                    _balanceAmount = 1
                    ' The line is added now only when the product code is known or field 4 is 0.
                    ' Otherwise it waits for the next summary record to fill the marker, and if
                    ' none comes before another group-loan record, the line is not written.
                    If ContComa <> "" Or Val(arRou(4).ToString) = 0 Then
                        MyRDets.AppendLine(DoA)

                    End If

                ElseIf arRou(1) = StringDecoder.ReadString(961) Then
                    'Case Loan Summary
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(29907) & CounterJahcho & StringDecoder.ReadString(31405) & atr.Length)

                    ' Working values are reset for every summary record, so nothing carries over
                    ' from the previous summary line except _balanceAmount and ContComa.
                    Dim ColVer As String = ""
                    Dim ColVerN As String = ""
                    Dim NewTcn As String = ""
                    Dim FCDayColl As String = ""
                    Dim DoExtra As String = ""
                    Dim NewDpProd As String = ""
                    FCDayColl = ""
                    ' CounterJahcho starts at 2 and rises once per summary row. Parsing stops once
                    ' it passes 1048570, so at most 1048569 summary rows are kept. Later lines of
                    ' every type are dropped, but both files are still written.
                    If CounterJahcho > 1048570 Then
                        ' Leaves the loop but still runs the write step below, so both files hold
                        ' what was collected so far.
                        Exit Do
                    End If


                    ' The summary reads the slot of the most recent group-loan record,
                    ' _recordIndex - 1. A summary record before any group-loan record reads index
                    ' -1 and throws. The outer handler then ends the run with no extract written.
                    If UCase(_errorRecords(_recordIndex - 1).Ag_State_CO) = StringDecoder.ReadString(955) Or UCase(CStr(_errorRecords(_recordIndex - 1).GapCount)) <> "" Then
                        ' Copies fields 20, 3, 11 and 26, which the owning group-loan record saved
                        ' into its slot, for the summary columns below.
                        ColVer = _errorRecords(_recordIndex - 1).Ag_bms_id_CO
                        ColVerN = CStr(_errorRecords(_recordIndex - 1).GapCount)
                        NewTcn = _errorRecords(_recordIndex - 1).process_date
                        FCDayColl = _errorRecords(_recordIndex - 1).Last_credit_trans
                    Else
                        ColVer = _errorRecords(_recordIndex - 1).Ag_bms_id_CO
                        ColVerN = CStr(_errorRecords(_recordIndex - 1).GapCount)
                        NewTcn = StringDecoder.ReadString(21330)
                    End If


                    If arRou(4) <> _balanceAmount Then
                        _balanceAmount = arRou(4)
                    End If
                    ' Holds the highest field index of the latest summary record, one less than
                    ' its field count.
                    _challanRowCount = UBound(arRou)
                    Dim SanDateColl As String = ""
                    Dim DisDateColl As String = ""

                    ' The product code comes from field 33 when it is non-blank, else from field
                    ' 20 of the owning group-loan record.
                    If UCase(Trim(arRou(33))) <> "" Then
                        ' Field 33 is trimmed and upper-cased before TranslateKey. The fallback
                        ' passes the group-loan record's raw field 20 instead.
                        NewDpProd = TranslateKey(UCase(Trim(arRou(33))))
                        DoExtra = DoExtra & NewDpProd & TcnNoHold
                    Else
                        NewDpProd = TranslateKey(ColVer)
                        DoExtra = DoExtra & NewDpProd & TcnNoHold


                    End If

                    ' The first summary after an unresolved group-loan record writes that record's
                    ' pending line with the marker replaced by this product code. Setting ContComa
                    ' keeps later summaries of the same group from writing it again.
                    If ContComa = "" Then
                        ContComa = NewDpProd
                        MyRDets.AppendLine(DoA.Replace(StringDecoder.ReadString(31379), ContComa))
                    End If
                    ' TcnNoHold is ReadString(31376), the column separator of both extracts. Any
                    ' copy of it inside a field is replaced so a value cannot add a column.
                    DoExtra = DoExtra & Trim(arRou(7)).Replace(StringDecoder.ReadString(31376), StringDecoder.ReadString(29794)) & TcnNoHold
                    ' Field 9 is trimmed, upper-cased and cleaned of separators. The raw trimmed
                    ' field 9 is written again further along without that cleaning.
                    DoExtra = DoExtra & Trim(Trim(arRou(9)).ToUpper).Replace(StringDecoder.ReadString(31376), StringDecoder.ReadString(29794)) & TcnNoHold
                    DoExtra = DoExtra & Trim(Trim(arRou(11))).Replace(StringDecoder.ReadString(31376), StringDecoder.ReadString(29794)) & TcnNoHold
                    DoExtra = DoExtra & Trim(Trim(arRou(12))).Replace(StringDecoder.ReadString(31376), StringDecoder.ReadString(29794)) & TcnNoHold
                    ' The column after field 12 is field 21 as a formatted number. Blank gives 0
                    ' in that format.
                    DoExtra = DoExtra & Val(arRou(21).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    ' The date needs at least eight characters. Both tests are always evaluated,
                    ' and the trimmed test alone decides.
                    If Len(arRou(22)) > 0 And Trim(arRou(22)) <> "" Then

                        ' SanDateColl keeps the date as culture-formatted text. It is parsed again
                        ' by CDate when written, so this relies on a round trip in the same
                        ' culture.
                        SanDateColl = CDate(Format(CDate(arRou(22).ToString.Substring(0, 2) & StringDecoder.ReadString(356) & arRou(22).ToString.Substring(2, 2) & StringDecoder.ReadString(356) & arRou(22).ToString.Substring(4, 4)), StringDecoder.ReadString(992)))
                    End If
                    ' A summary record with a blank field 22 leaves the sanction date column
                    ' empty.
                    DoExtra = DoExtra & If(Len(SanDateColl) > 0, CStr(CDate(SanDateColl)), "") & TcnNoHold 'Sanction Date
                    ' Field 27 goes out trimmed but without separator replacement, unlike the
                    ' earlier text fields.
                    DoExtra = DoExtra & Trim(arRou(27)) & TcnNoHold
                    ' The loan amount uses the ReadString(31442) format instead of
                    ' ReadString(1013) used for the other amounts.
                    DoExtra = DoExtra & Val(arRou(25).ToString).ToString(StringDecoder.ReadString(31442)) + TcnNoHold ' Loan Amount
                    ' Only in the ReadString(29157) mode does a blank field 26 become the
                    ' ReadString(955) text. Other modes write the trimmed field even when empty.
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                        DoExtra = DoExtra & IIf(Len(Trim(arRou(26))) <= 0, StringDecoder.ReadString(955), arRou(26)) & TcnNoHold
                    Else
                        DoExtra = DoExtra & Trim(arRou(26)) & TcnNoHold
                    End If
                    ' Fields 13, 14 and 15 are each formatted in turn. The same three are repeated
                    ' later in the row, together with their sum.
                    DoExtra = DoExtra & Val(arRou(13).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoExtra = DoExtra & Val(arRou(14).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoExtra = DoExtra & Val(arRou(15).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    ' Total due is fields 13 + 14 + 15 as numbers, e.g. "100", "20.5", "" give
                    ' 120.5, then formatted.
                    DoExtra = DoExtra & (Val(arRou(15).ToString) + Val(arRou(14).ToString) + Val(arRou(13).ToString)).ToString(StringDecoder.ReadString(1013)) + TcnNoHold ' Total Amount due
                    ' Same eight-character rule as the sanction date, applied to field 23.
                    If Len(arRou(23)) > 0 And Trim(arRou(23)) <> "" Then
                        DisDateColl = CDate(Format(CDate(arRou(23).ToString.Substring(0, 2) & StringDecoder.ReadString(356) & arRou(23).ToString.Substring(2, 2) & StringDecoder.ReadString(356) & arRou(23).ToString.Substring(4, 4)), StringDecoder.ReadString(992)))
                    End If
                    ' When field 23 is blank, the sanction date stands in for the disbursement
                    ' date.
                    DoExtra = DoExtra & If(Len(DisDateColl) <= 0, If(Len(SanDateColl) > 0, CStr(CDate(SanDateColl)), ""), CStr(CDate(DisDateColl))) & TcnNoHold ' DISBURSMENT DATE
                    ' Field 18 is formatted here and written again near the end of the numeric
                    ' block.
                    DoExtra = DoExtra & Val(arRou(18).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoExtra = DoExtra & StringDecoder.ReadString(29794) + TcnNoHold

                    ' NewTcn and ColVerN come from the group-loan slot, and Val turns the gap
                    ' count text back into a number.
                    DoExtra = DoExtra & NewTcn + TcnNoHold
                    DoExtra = DoExtra & Val(ColVerN) & TcnNoHold

                    DoExtra = DoExtra & Trim(arRou(29)) + TcnNoHold
                    DoExtra = DoExtra & Trim(arRou(34)) + TcnNoHold
                    ' The last credit value from the group-loan record is formatted. An empty
                    ' value gives 0.
                    DoExtra = DoExtra & Val(FCDayColl).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    ' The sequence number set from field 4 or carried from the previous row. It is
                    ' raised only after the line is complete.
                    DoExtra = DoExtra & Val(_balanceAmount) & TcnNoHold
                    DoExtra = DoExtra & Trim(arRou(9)) + TcnNoHold
                    DoExtra = DoExtra & (Val(arRou(15).ToString) + Val(arRou(14).ToString) + Val(arRou(13).ToString)).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoExtra = DoExtra & Val(arRou(18).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold

                    ' Empty columns keep the positions of the later fields fixed, so every row has
                    ' the same layout apart from the mode-dependent block.
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & UCase(Trim(arRou(41))) + TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    ' Fields 39 and 41 are upper-cased. Fields 40 and 42 are only trimmed.
                    DoExtra = DoExtra & UCase(Trim(arRou(39))) + TcnNoHold
                    DoExtra = DoExtra & Trim(arRou(40)) + TcnNoHold
                    DoExtra = DoExtra & Trim(arRou(42)) + TcnNoHold
                    DoExtra = DoExtra & Val(arRou(13).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoExtra = DoExtra & Val(arRou(14).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    DoExtra = DoExtra & Val(arRou(15).ToString).ToString(StringDecoder.ReadString(1013)) + TcnNoHold
                    ' The marker is added only when field 31's value exceeds 1. Otherwise the
                    ' column is left empty.
                    If Val(arRou(31).ToString) > 1 Then
                        DoExtra = DoExtra & StringDecoder.ReadString(21832) + TcnNoHold
                    Else
                        DoExtra = DoExtra & TcnNoHold
                    End If
                    DoExtra = DoExtra & TcnNoHold

                    ' In the ReadString(29157) mode, fields 36 and 38 are mapped through
                    ' GetRemittanceName and ResolveUpperLabel. Other modes write four empty
                    ' columns so this part keeps its width.
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                        DoExtra = DoExtra & UCase(Trim(arRou(35))) + TcnNoHold
                        DoExtra = DoExtra & GetRemittanceName(Trim(arRou(36).ToString)) + TcnNoHold
                        DoExtra = DoExtra & UCase(Trim(arRou(37))) + TcnNoHold
                        DoExtra = DoExtra & ResolveUpperLabel(Trim(arRou(38).ToString)) + TcnNoHold
                    Else
                        DoExtra = DoExtra & TcnNoHold
                        DoExtra = DoExtra & TcnNoHold
                        DoExtra = DoExtra & TcnNoHold
                        DoExtra = DoExtra & TcnNoHold
                    End If
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    ' The same sequence value as the earlier column, since the increment comes
                    ' after this line is finished.
                    DoExtra = DoExtra & _balanceAmount & TcnNoHold
                    ' Field 31 is written raw here. Earlier it only decided whether the
                    ' ReadString(21832) marker was written.
                    DoExtra = DoExtra & arRou(31).ToString + TcnNoHold
                    DoExtra = DoExtra & TcnNoHold
                    DoExtra = DoExtra & TcnNoHold

                    DoExtra = DoExtra & Trim(arRou(11)) + TcnNoHold 'Loan Account
                    ' These four columns are added only in the ReadString(29157) mode, so in that
                    ' mode each row has four more columns than in the others.
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                        DoExtra = DoExtra & UCase(Trim(arRou(35))) + TcnNoHold
                        DoExtra = DoExtra & UCase(Trim(arRou(36))) + TcnNoHold
                        DoExtra = DoExtra & UCase(Trim(arRou(37))) + TcnNoHold
                        DoExtra = DoExtra & UCase(Trim(arRou(38))) + TcnNoHold
                    End If

                    ' Each summary row raises the cap counter, the class row count and the group
                    ' sequence, then its line is added to MyRSumm.
                    CounterJahcho = CounterJahcho + 1
                    _rowCount = _rowCount + 1
                    _balanceAmount = _balanceAmount + 1
                    MyRSumm.AppendLine(DoExtra)
                ElseIf arRou(1) = StringDecoder.ReadString(987) Then
                    'Case Loan Demand
                    _salaryAmount = _salaryAmount + 1

                    _roundedAmount = _roundedAmount + 1
                    ' _roundedAmount is raised before the resize, so each demand record takes the
                    ' slot just after the previous one, and SrialNo equals its index.
                    ReDim Preserve _salaryRecordsBackup(CInt(_roundedAmount))
                    _salaryRecordsBackup(_roundedAmount).SrialNo = _roundedAmount
                    _salaryRecordsBackup(_roundedAmount).Ag_Co_Status = arRou(3)
                    _salaryRecordsBackup(_roundedAmount).Ag_fc_last_run = arRou(6)
                    _salaryRecordsBackup(_roundedAmount).Branch_FC = arRou(7)
                    _salaryRecordsBackup(_roundedAmount).ODBranch_CO_FC = arRou(8)
                    _salaryRecordsBackup(_roundedAmount).LoanGroup = arRou(9)
                    ' A non-empty field 10 or 11 is cut into day, month and year parts, parsed
                    ' with CDate and reformatted with ReadString(30839). It needs at least eight
                    ' characters, and an empty field leaves the value unset.
                    If Len(arRou(10)) > 0 Then
                        _salaryRecordsBackup(_roundedAmount).ag_date_rec = Format(
                            CDate(arRou(10).ToString.Substring(0, 2) & StringDecoder.ReadString(356) &
                                  arRou(10).ToString.Substring(2, 2) & StringDecoder.ReadString(356) &
                                  arRou(10).ToString.Substring(4, 4)), StringDecoder.ReadString(30839))

                    End If
                    If Len(arRou(11)) > 0 Then
                        _salaryRecordsBackup(_roundedAmount).Ag_process_date = Format(
                            CDate(arRou(11).ToString.Substring(0, 2) & StringDecoder.ReadString(356) &
                                  arRou(11).ToString.Substring(2, 2) & StringDecoder.ReadString(356) &
                                  arRou(11).ToString.Substring(4, 4)), StringDecoder.ReadString(30839))
                    End If

                    _salaryRecordsBackup(_roundedAmount).BMS_CO_LAST_CREDIT_TRANS = arRou(12)
                    _salaryRecordsBackup(_roundedAmount).AG_PAN_NO = arRou(16)
                    ' Ag_ver_from and Ag_ver_to both take field 17.
                    _salaryRecordsBackup(_roundedAmount).Ag_ver_from = arRou(17)
                    _salaryRecordsBackup(_roundedAmount).Ag_ver_to = arRou(17)
                    ' ReportYear comes from the most recent branch record, or from whatever value
                    ' RowCounter holds if none has been read yet.
                    If RowCounter.ReportYear > 2012 Then

                        _salaryRecordsBackup(_roundedAmount).Ag_sd_acc_number = arRou(18)
                        _salaryRecordsBackup(_roundedAmount).Ag_sd_bank = arRou(21)


                        _salaryRecordsBackup(_roundedAmount).Ag_balance = arRou(34)
                        _salaryRecordsBackup(_roundedAmount).Ag_Status_Date = arRou(35)

                        _salaryRecordsBackup(_roundedAmount).Ag_last_transaction_date = arRou(22)
                        _salaryRecordsBackup(_roundedAmount).Ag_Last_tcn = arRou(23)
                        _salaryRecordsBackup(_roundedAmount).Ag_Next_due_date = arRou(37)
                        _salaryRecordsBackup(_roundedAmount).Ag_sd_acc_type = arRou(36)
                        _salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number = arRou(38)
                        ' These three steps leave Ag_sd_adjacc_number, trimmed and upper-cased,
                        ' equal to one of the two values from ReadString(958) and ReadString(955).
                        ' Field 38 is tried first, then field 39, and the value from
                        ' ReadString(955) is the fallback.
                        If UCase(Trim(_salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number)) = "" Then

                            _salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number = arRou(39)
                        End If
                        If UCase(Trim(_salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number)) <> StringDecoder.ReadString(958) And UCase(Trim(_salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number)) <> StringDecoder.ReadString(955) Then
                            _salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number = arRou(39)
                        End If

                        If UCase(Trim(_salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number)) <> StringDecoder.ReadString(958) And UCase(Trim(_salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number)) <> StringDecoder.ReadString(955) Then
                            _salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number = StringDecoder.ReadString(955)
                        End If
                    Else
                        _salaryRecordsBackup(_roundedAmount).Ag_sd_acc_number = arRou(18)
                        _salaryRecordsBackup(_roundedAmount).Ag_sd_bank = arRou(21)


                        _salaryRecordsBackup(_roundedAmount).Ag_last_transaction_date = arRou(22)
                    End If
                    _salaryRecordsBackup(_roundedAmount).AG_PAN_NO = arRou(22)
                    _salaryRecordsBackup(_roundedAmount).Borrower_name = arRou(24)
                    _salaryRecordsBackup(_roundedAmount).Loan_acc_number = arRou(23)
                    _salaryRecordsBackup(_roundedAmount).Branch_Lender_Code = arRou(24)
                    _salaryRecordsBackup(_roundedAmount).Ag_Member_number = arRou(25)
                    _salaryRecordsBackup(_roundedAmount).Ag_loan_application_date = arRou(26)
                    _salaryRecordsBackup(_roundedAmount).Ag_loan_purpose_code = arRou(27)
                    _salaryRecordsBackup(_roundedAmount).Ag_borrower_acc_number = arRou(28)
                    _salaryRecordsBackup(_roundedAmount).Ag_sanction_amt = arRou(29)
                    _salaryRecordsBackup(_roundedAmount).Ao_ho = arRou(18)
                    _salaryRecordsBackup(_roundedAmount).DPDayCo = arRou(31)


                    ' Years above 2015 read fields up to index 66, so such records need at least
                    ' 67 fields or indexing throws.
                    If RowCounter.ReportYear > 2015 Then

                        _salaryRecordsBackup(_roundedAmount).AG_BR_APPR_DATE = arRou(39)
                        ' Field 39 is the default, and field 40 replaces it only when, trimmed and
                        ' upper-cased, it equals one of the two values.
                        If UCase(Trim(arRou(40))) = StringDecoder.ReadString(958) Or UCase(Trim(arRou(40))) = StringDecoder.ReadString(955) Then
                            _salaryRecordsBackup(_roundedAmount).AG_BR_APPR_DATE = arRou(40)

                        End If

                        ' This test trims but does not upper-case. On a match, fields 36 to 39 are
                        ' stored again, and raw field 38 replaces the adjusted value set in the
                        ' earlier block.
                        If Trim(arRou(40)) = StringDecoder.ReadString(955) Or Trim(arRou(40)) = StringDecoder.ReadString(958) Then
                            _salaryRecordsBackup(_roundedAmount).Ag_sd_acc_type = arRou(36)
                            _salaryRecordsBackup(_roundedAmount).Ag_Next_due_date = arRou(37)
                            _salaryRecordsBackup(_roundedAmount).Ag_sd_adjacc_number = arRou(38)
                            _salaryRecordsBackup(_roundedAmount).AG_BR_APPR_DATE = arRou(39)
                        End If
                        ' CInt throws on a non-numeric field 40, and the same holds for field 50
                        ' below. Either ends the run.
                        _salaryRecordsBackup(_roundedAmount).Trancode7 = CInt(arRou(40))
                        _salaryRecordsBackup(_roundedAmount).BR_APPR_STATUS = arRou(41)
                        _salaryRecordsBackup(_roundedAmount).SANCTION_CYCle = arRou(42)
                        _salaryRecordsBackup(_roundedAmount).sanc_amt_dev = arRou(43)
                        _salaryRecordsBackup(_roundedAmount).sanc_appr_from_dmd = arRou(44)

                        _salaryRecordsBackup(_roundedAmount).PREV_DUE = arRou(45)
                        _salaryRecordsBackup(_roundedAmount).PREV_PENALTY = arRou(46)
                        _salaryRecordsBackup(_roundedAmount).PREV_DISBURSE = arRou(47)
                        _salaryRecordsBackup(_roundedAmount).PRI_NUMBER = arRou(48)
                        _salaryRecordsBackup(_roundedAmount).PREV_BALANCE = arRou(49)
                        _salaryRecordsBackup(_roundedAmount).NO_OF_INSTALL = CInt(arRou(50))
                        _salaryRecordsBackup(_roundedAmount).DAY_DUE = arRou(51)
                        _salaryRecordsBackup(_roundedAmount).MONTHLY_DUE = arRou(52)
                        _salaryRecordsBackup(_roundedAmount).DUE_UP_TO_DATE = arRou(53)

                        _salaryRecordsBackup(_roundedAmount).Ag_disbursement_date = arRou(54)
                        _salaryRecordsBackup(_roundedAmount).DAY_DIS = arRou(55)
                        _salaryRecordsBackup(_roundedAmount).MONTH_DIS = arRou(56)
                        _salaryRecordsBackup(_roundedAmount).DIS_BAL_DUE_UP_TO_DATE = arRou(57)
                        _salaryRecordsBackup(_roundedAmount).DIS_BAL_NO_OF_INNST = arRou(58)
                        _salaryRecordsBackup(_roundedAmount).OD_BR_PRESENT_PENDENCY = arRou(59)
                        _salaryRecordsBackup(_roundedAmount).CO_PRESENCE_PENDENCY = arRou(60)
                        _salaryRecordsBackup(_roundedAmount).FIELD_COLLNOTPREPOST_COM = arRou(61)
                        _salaryRecordsBackup(_roundedAmount).FIELD_COLL_TCN_PENDENCY = arRou(62)
                        _salaryRecordsBackup(_roundedAmount).FIELD_PARTIAL_LAST_YEAR = arRou(63)
                        _salaryRecordsBackup(_roundedAmount).FIELDPARTIAL_CURRENT_MONTH = arRou(64)
                        _salaryRecordsBackup(_roundedAmount).FIELD_SINGLE_PAYMENT_PARTIAL = arRou(65)
                        _salaryRecordsBackup(_roundedAmount).CALL_PENDENCY_PRESENT = arRou(66)
                        ' The raw field 61 stored above is replaced by the formatted date when
                        ' present. The field needs at least eight characters for the substrings.
                        If Len(arRou(61)) > 0 Then
                            _salaryRecordsBackup(_roundedAmount).FIELD_COLLNOTPREPOST_COM = Format(
                                CDate(arRou(61).ToString.Substring(0, 2) & StringDecoder.ReadString(356) &
                                      arRou(61).ToString.Substring(2, 2) & StringDecoder.ReadString(356) &
                                      arRou(61).ToString.Substring(4, 4)), StringDecoder.ReadString(30839))

                        End If
                        If Len(arRou(62)) > 0 Then
                            _salaryRecordsBackup(_roundedAmount).FIELD_COLL_TCN_PENDENCY = Format(
                                CDate(arRou(62).ToString.Substring(0, 2) & StringDecoder.ReadString(356) &
                                      arRou(62).ToString.Substring(2, 2) & StringDecoder.ReadString(356) &
                                      arRou(62).ToString.Substring(4, 4)), StringDecoder.ReadString(30839))
                        End If

                    End If


                    If RowCounter.ReportYear > 2017 Then


                        ' A record with fewer than 79 fields gets the default value for all twelve
                        ' fields. Otherwise fields up to index 78 are read, so the record must
                        ' carry at least 79 fields.
                        If arRou.Count < 79 Then
                            ' Every one of the twelve fields gets the ReadString(1013) text, so
                            ' later Val tests on these fields read them as numbers.
                            _salaryRecordsBackup(_roundedAmount).CO_LAST_TRANSC_MODE = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).CO_LAST_TRANSC_DATE = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).CO_LAST_TRANSC_AMT = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).BR_LAST_TRANSC_MODE = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).BR_LAST_TRANSC_DATE = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).BR_LAST_TRANSC_AMT = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).FC_LAST_TRANS_MODE = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).DMD_FC_LAST_TRANS_DATE = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).DMD_FC_LAST_TRANS_AMT = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).DMD_CO_BR_FOUR_TRANSC_MODE = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).DMD_CO_LDR_RACTN_DATE = StringDecoder.ReadString(1013)
                            _salaryRecordsBackup(_roundedAmount).DMD_CO_LDR_RACTN_AMT = StringDecoder.ReadString(1013)
                        Else
                            ' Fields 67 to 78 map in order onto the twelve transaction fields.
                            _salaryRecordsBackup(_roundedAmount).CO_LAST_TRANSC_MODE = arRou(67)
                            _salaryRecordsBackup(_roundedAmount).CO_LAST_TRANSC_DATE = arRou(68)
                            _salaryRecordsBackup(_roundedAmount).CO_LAST_TRANSC_AMT = arRou(69)
                            _salaryRecordsBackup(_roundedAmount).BR_LAST_TRANSC_MODE = arRou(70)
                            _salaryRecordsBackup(_roundedAmount).BR_LAST_TRANSC_DATE = arRou(71)
                            _salaryRecordsBackup(_roundedAmount).BR_LAST_TRANSC_AMT = arRou(72)
                            _salaryRecordsBackup(_roundedAmount).FC_LAST_TRANS_MODE = arRou(73)
                            _salaryRecordsBackup(_roundedAmount).DMD_FC_LAST_TRANS_DATE = arRou(74)
                            _salaryRecordsBackup(_roundedAmount).DMD_FC_LAST_TRANS_AMT = arRou(75)
                            _salaryRecordsBackup(_roundedAmount).DMD_CO_BR_FOUR_TRANSC_MODE = arRou(76)
                            _salaryRecordsBackup(_roundedAmount).DMD_CO_LDR_RACTN_DATE = arRou(77)
                            _salaryRecordsBackup(_roundedAmount).DMD_CO_LDR_RACTN_AMT = arRou(78)
                        End If

                        ' When a balance is present and the last CO transaction mode reads as 0
                        ' (the default included), the balance is copied into it.
                        If Val(_salaryRecordsBackup(_roundedAmount).Ag_balance) > 0 Then
                            If Val(_salaryRecordsBackup(_roundedAmount).CO_LAST_TRANSC_MODE) = 0 Then
                                _salaryRecordsBackup(_roundedAmount).CO_LAST_TRANSC_MODE = _salaryRecordsBackup(_roundedAmount).Ag_balance
                            End If
                        End If

                    End If
                ElseIf arRou(1) = StringDecoder.ReadString(1022) Then
                    ' Field 5 is the key and field 6 the value. A key that matches none of the
                    ' three leaves the record as it was, apart from the recomputed sum.
                    If arRou(5) = StringDecoder.ReadString(1029) Then
                        _salaryRecordsBackup(_roundedAmount).FieldPartial_Pre_Year = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1042) Then
                        _salaryRecordsBackup(_roundedAmount).FieldPartial_Current_Month = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1057) Then
                        _salaryRecordsBackup(_roundedAmount).FieldSingle_Pay_Partial_Pending = arRou(6)
                    End If
                    ' Recomputed after each sub-record of this type as prior-year plus
                    ' current-month partials. Val treats an empty value as 0, e.g. "10" and ""
                    ' give 10.
                    _salaryRecordsBackup(_roundedAmount).AG_PAN_NO = Val(_salaryRecordsBackup(_roundedAmount).FieldPartial_Pre_Year) + Val(_salaryRecordsBackup(_roundedAmount).FieldPartial_Current_Month)
                ElseIf arRou(1) = StringDecoder.ReadString(1070) Then

                    ' Same key-value layout. Unmatched keys change nothing.
                    If arRou(5) = StringDecoder.ReadString(1077) Then
                        _salaryRecordsBackup(_roundedAmount).BrBorr_change_mode = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1088) Then
                        ' Two keys set the same field, so whichever sub-record comes later in the
                        ' file wins.
                        _salaryRecordsBackup(_roundedAmount).BrBorr_Demand_mode = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1099) Then
                        _salaryRecordsBackup(_roundedAmount).BrBorr_Demand_mode = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1110) Then
                        _salaryRecordsBackup(_roundedAmount).SMSPP_A_DSC = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1123) Then
                        _salaryRecordsBackup(_roundedAmount).PPP_BMS_DSC = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1130) Then
                        _salaryRecordsBackup(_roundedAmount).RA_Y_CHILD = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1141) Then
                        _salaryRecordsBackup(_roundedAmount).RA_BL_CHILD = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1158) Then
                        _salaryRecordsBackup(_roundedAmount).BL_DISTRIB_Y = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1177) Then
                        _salaryRecordsBackup(_roundedAmount).BL_DISTIB_A = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1194) Then
                        _salaryRecordsBackup(_roundedAmount).BL_FCIR_PROG = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1201) Then
                        _salaryRecordsBackup(_roundedAmount).MC_UNIT_IDEN = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1208) Then
                        _salaryRecordsBackup(_roundedAmount).MC_BS_COACT = arRou(6)
                    ElseIf arRou(5) = StringDecoder.ReadString(1215) Then
                        _salaryRecordsBackup(_roundedAmount).MC_BS_PCALL = arRou(6)
                    End If

                End If

                ' Blank and single-field lines never reach this point, so they do not count toward
                ' the trim interval.
                varBarraStop = varBarraStop + 1
                ' The field array is released before the next line is read.
                arRou = Nothing
                ' With the default of 400000, the trim runs after the 400000th processed line, the
                ' 800000th, and so on.
                If varBarraStop = BrNoChk Then
                    varBarraStop = 0
                    Try
                        ' Runs only on Windows NT platforms. Passing -1 for both sizes asks
                        ' Windows to trim the process working set.
                        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                            AppStartup.WriteLog(StringDecoder.ReadString(29075), StringDecoder.ReadString(30049) & CounterJahcho, StringDecoder.ReadString(29230))
                            Dim MemResult As Integer = SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)
                            AppStartup.WriteLog(StringDecoder.ReadString(29301), StringDecoder.ReadString(30146), StringDecoder.ReadString(29230))
                        End If
                    Catch ex As Exception
                        ' A failed trim is only logged, and parsing continues with the next line.
                        AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(30207), StringDecoder.ReadString(29230))
                    End Try
                End If

            Loop
            ' The reader is closed before writing. The Dispose in the Finally then has no further
            ' effect.
            sr.Close()
            sr.Dispose()
            ' Summary rows written plus 2, because CounterJahcho starts at 2.
            _scaleFactor = CounterJahcho
            CounterFinal = 3
            ' The wait message and log entry run after parsing and before either file is written.
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(30258))
            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(31455) & CounterJahcho, StringDecoder.ReadString(29230))
            Dim WriteRecSummary As StreamWriter
            Dim WriteRecDetail As StreamWriter

            ' MyRDets, the group-loan lines, goes to the path from ReadString(31339), and MyRSumm,
            ' the summary lines, to the path from ReadString(31306). False replaces any existing
            ' file.
            WriteRecSummary = New StreamWriter(Application.StartupPath & StringDecoder.ReadString(31339), False)
            ' Each line already ends with the newline from AppendLine, so the file ends with one.
            ' An empty builder still creates an empty file.
            WriteRecSummary.Write(MyRDets)
            WriteRecSummary.Close()
            WriteRecSummary.Dispose()

            ' The summary lines go to the path that was deleted first at the start of the run.
            WriteRecDetail = New StreamWriter(Application.StartupPath & StringDecoder.ReadString(31306), False)
            WriteRecDetail.Write(MyRSumm)
            WriteRecDetail.Close()
            WriteRecDetail.Dispose()
            AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(31563), StringDecoder.ReadString(29230))
            ' Set only after both files are written. An early return or an exception leaves it
            ' unchanged.
            _isBusy = True
            ' These log entries are reached only when both files were written.
            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(30414) & CounterJahcho, StringDecoder.ReadString(29230))
            AppStartup.WriteLog(StringDecoder.ReadString(30946), StringDecoder.ReadString(31263), StringDecoder.ReadString(29230))


        Catch ex As Exception
            ' Any failure abandons the rest of the file. The count of summary rows reached is
            ' added to the log entry.
            AppStartup.WriteLog(ex.Message, Me.Name, StringDecoder.ReadString(29230) & CounterJahcho)
        Finally
            ' sr is Nothing when the failure came before the reader was opened, such as a
            ' cancelled dialog.
            If sr IsNot Nothing Then
                sr.Dispose()
            End If
        End Try

    End Sub

End Class
