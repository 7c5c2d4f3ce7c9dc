' Turns each row of _resultTable whose kind column holds one of two accepted values into one
' delimited text line, and adds detail lines from BuildReportLine and BuildDataRowText for rows of
' the ReadString(34644) kind. Every field is kept in a string that is not local to the method and
' always ends with Activation.TextHelper.Separator, so a line is the plain concatenation of these
' strings in a fixed order. Two things decide which column feeds a field, and whether the field is
' left empty: the row kind, and the numeric value of Activation.AppStartup.VersionText. The
' running line number J is shared with the caller and with the detail builders, which hand it back
' through LastSerial. All collected lines go to Activation.LicenseValidator.LogWriter in a single
' Write call after the loop.
Imports System.Data.OleDb
Imports System.Text
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Services


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the text for every qualifying row of _resultTable. J is ByRef, so the caller sees the
    ''' last line number used. It is raised once per main line and reloaded from LastSerial after
    ''' each detail builder. FNAME is written unchanged as the third field of every main line and is
    ''' also passed to both detail builders. Any exception inside the loop stops the run at that
    ''' row, shows a message box and skips the Write call, because that call comes only after the
    ''' loop.
    ''' </summary>
    Private Function BuildReportText(ByRef J As Double, ByVal FNAME As String) As String

        Dim lineCode As Double

        ' Collects every main and detail line, each ending in Environment.NewLine, until the
        ' single Write call after the loop.
        Dim reportLines As New System.Text.StringBuilder

        Dim FT As New Scripting.FileSystemObject

        ' Scratch holders for formatted dates. striDate serves the row's first pair of date cells
        ' and stroDate the second pair. Each is overwritten right before it is used, so no date
        ' passes from one row to the next.
        Dim striDate As String = ""
        Dim stroDate As String = ""

        Try

            ' The Where predicate compares each row with itself, so every row of _resultTable is
            ' visited in table order. The kind test just below does the real filtering.
            For Each rRow As DataRow In _resultTable.AsEnumerable().Where(Function(row) row Is row).Select(Function(row) row)

                ' Only rows whose kind column ReadString(53621), upper-cased, equals
                ' ReadString(34671) or ReadString(34644) produce output. Any other row is passed
                ' over without touching J, the row counter or any field text. The same upper-cased
                ' kind test is repeated before nearly every field below to choose that field's
                ' source.
                If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) _
                     Or rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then

                    ' J goes up before any field is built, so a caller passing J = 0 gets 1 in the
                    ' first field of the first line. After the detail lines J is reloaded from
                    ' LastSerial, and the next matched row continues from that value plus one.
                    J = J + 1
                    ' J is a Double, so a line number of 3 is written as "3" with no decimals.
                    FirstValue = J & Activation.TextHelper.Separator()
                    ' The second field is the same constant on every line. The third is FNAME as
                    ' passed in.
                    SecondValue = Activation.StringDecoder.ReadString(987) & Activation.TextHelper.Separator()
                    ThirdValue = FNAME & Activation.TextHelper.Separator()
                    ReportTag = lineCode & Activation.TextHelper.Separator()

                    ' For ReadString(34644) rows, ReportTag is a running count kept in
                    ' Activation.RowCounter.Factor. This method raises that count but never resets
                    ' it, so it carries on across calls: if Factor is 4 on entry, the first such
                    ' row gets 5. ReadString(34671) rows instead copy column ReadString(53756) as
                    ' it stands.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        Activation.RowCounter.Factor += 1
                        ReportTag = Activation.RowCounter.Factor & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        ReportTag = "" & rRow(Activation.StringDecoder.ReadString(53756)) & Activation.TextHelper.Separator()
                    End If

                    ' FourthValue echoes the row's kind constant, so the fifth field on the line
                    ' tells the two kinds apart.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        FourthValue = Activation.StringDecoder.ReadString(34671) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        FourthValue = Activation.StringDecoder.ReadString(34644) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(29797) Then
                        FourthValue = Activation.StringDecoder.ReadString(29797) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(67057) Then
                        FourthValue = "" & Activation.TextHelper.Separator()
                    End If

                    ' NameValue is always an empty field, which keeps every later field in its
                    ' position.
                    NameValue = "" & Activation.TextHelper.Separator()

                    ' CodeValue carries column ReadString(53779) only for ReadString(34644) rows.
                    ' The same column decides the TitleValue test below.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        CodeValue = "" & rRow(Activation.StringDecoder.ReadString(53779)) & Activation.TextHelper.Separator()
                    Else
                        CodeValue = "" & Activation.TextHelper.Separator()
                    End If

                    ' TitleValue is filled only for a ReadString(34644) row that passes two tests.
                    ' First, its code, trimmed and upper-cased, must be one of three constants.
                    ' Second, column ReadString(53792) must start with a positive number. Val
                    ' reads only the leading number, so "12abc" gives 12 and passes, while "" or
                    ' "abc" gives 0 and leaves the field empty. Text that passes goes to
                    ' FormatAmountToWidth with a width of 10.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        TitleValue = "" & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        If UCase(Trim("" & rRow(Activation.StringDecoder.ReadString(53779)))) = Activation.StringDecoder.ReadString(34445) _
                            Or UCase(Trim("" & rRow(Activation.StringDecoder.ReadString(53779)))) = Activation.StringDecoder.ReadString(34487) _
                            Or UCase(Trim("" & rRow(Activation.StringDecoder.ReadString(53779)))) = Activation.StringDecoder.ReadString(34466) Then
                            ' Val ignores leading spaces and stops at the first character that
                            ' cannot belong to a number, so "  3.5 x" counts as 3.5.
                            If Val(Trim("" & rRow(Activation.StringDecoder.ReadString(53792)))) > 0 Then
                                TitleValue = Activation.AppStartup.FormatAmountToWidth(UCase(Trim("" & rRow(Activation.StringDecoder.ReadString(53792)))) & "", 10) & Activation.TextHelper.Separator()
                            Else
                                TitleValue = "" & Activation.TextHelper.Separator()
                            End If
                        Else
                            TitleValue = "" & Activation.TextHelper.Separator()
                        End If
                    End If

                    ' CallByName reads, at run time, the property named by ReadString(83865) from
                    ' the object stored in column ReadString(53805). If that object has no such
                    ' property the call throws, and the Catch ends the whole run.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        StatusValue = "" & CallByName(rRow(Activation.StringDecoder.ReadString(53805)), Activation.StringDecoder.ReadString(83865), CallType.Get) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        StatusValue = "" & Activation.TextHelper.Separator()
                    End If

                    ' AmountValue copies the cell text unformatted. A DBNull cell gives an empty
                    ' field, because concatenating DBNull with "" yields "" in Visual Basic.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        AmountValue = "" & rRow(Activation.StringDecoder.ReadString(53820)) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        AmountValue = "" & Activation.TextHelper.Separator()
                    End If

                    ' Both date cells are parsed here only for the ReadString(34644) kind. The
                    ' ReadString(34671) kind's date fields are emptied a few lines later. An
                    ' empty or unparsable date cell therefore makes CDate throw for that kind.
                    ' CDate reads the text with the current culture's date rules.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                    ' The parsed date is written with the format ReadString(83842). Nested
                    ' ReplaceText calls then remove ReadString(356), ReadString(17030) and
                    ' ReadString(21327) in turn, and the result plus the separator becomes
                    ' CountValue.
                    striDate = CDate(Trim("" & rRow(Activation.StringDecoder.ReadString(53843)))).ToString(Activation.StringDecoder.ReadString(83842))
                    CountValue = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(striDate, Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), "") & Activation.TextHelper.Separator()

                    ' The second date cell, column ReadString(53858), goes through the same format
                    ' and removals into QuantityValue.
                    striDate = CDate(Trim("" & rRow(Activation.StringDecoder.ReadString(53858)))).ToString(Activation.StringDecoder.ReadString(83842))
                    QuantityValue = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(striDate, Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), "") & Activation.TextHelper.Separator()
                    End If

                    ' CountValue and QuantityValue are not local to this method and would
                    ' otherwise keep the previous row's dates. So both kinds assign them here:
                    ' ReadString(34644) rows from the date cells, and ReadString(34671) rows as
                    ' empty fields.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        striDate = CDate(Trim("" & rRow(Activation.StringDecoder.ReadString(53843)))).ToString(Activation.StringDecoder.ReadString(83842))
                        CountValue = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(striDate, Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), "") & Activation.TextHelper.Separator()

                        striDate = CDate(Trim("" & rRow(Activation.StringDecoder.ReadString(53858)))).ToString(Activation.StringDecoder.ReadString(83842))
                        QuantityValue = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(striDate, Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), "") & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        CountValue = "" & Activation.TextHelper.Separator()
                        QuantityValue = "" & Activation.TextHelper.Separator()
                    End If

                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        ' PriceValue passes the raw cell text to FormatNumber without Val, so text
                        ' that is not a number, including an empty cell, throws and ends the run
                        ' through the Catch. A number is written with two decimals, a leading
                        ' zero, a minus sign rather than parentheses, and no digit grouping. For
                        ' example, 1234.5 becomes "1234.50" and 0.5 becomes "0.50".
                        PriceValue = FormatNumber("" & rRow(Activation.StringDecoder.ReadString(54293)), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        PriceValue = "" & Activation.TextHelper.Separator()
                    End If

                    ' TotalValue is an empty field on every line.
                    TotalValue = "" & Activation.TextHelper.Separator()

                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        ' TaxValue counts how many of three columns start with a positive number,
                        ' giving 0 to 3. With cells "5", "0" and "" the count is 1.
                        Dim COLCOUNT As Integer = 0
                        If Val(Activation.LicenseValidator.ToSafeString(rRow(Activation.StringDecoder.ReadString(54734)))) > 0 Then COLCOUNT = COLCOUNT + 1
                        If Val(Activation.LicenseValidator.ToSafeString(rRow(Activation.StringDecoder.ReadString(54761)))) > 0 Then COLCOUNT = COLCOUNT + 1
                        If Val(Activation.LicenseValidator.ToSafeString(rRow(Activation.StringDecoder.ReadString(54681)))) > 0 Then COLCOUNT = COLCOUNT + 1
                        TaxValue = COLCOUNT & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        TaxValue = "" & Activation.TextHelper.Separator()
                    End If

                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        ' Here Val runs first, so any text becomes a number before formatting.
                        ' "abc" gives "0.00", "12.3x" gives "12.30", and an empty cell gives
                        ' "0.00" rather than an exception.
                        SpacerValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(54790))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        SpacerValue = "" & Activation.TextHelper.Separator()
                    End If

                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        ScoreValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57301))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        ScoreValue = "" & Activation.TextHelper.Separator()
                    End If

                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        ' The number from Val is turned back into text with & "" and FormatNumber
                        ' parses it again. The result has the same two-decimal form as the fields
                        ' above.
                        LabelValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57328))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        LabelValue = "" & Activation.TextHelper.Separator()
                    End If

                    ' BonusValue is the only numeric field filled for both kinds from one column,
                    ' ReadString(54978). A ReadString(34671) row with an empty cell still shows
                    ' "0.00".
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) _
                        Or rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        BonusValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(54978))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                    End If

                    ' MinValue is empty for ReadString(34644) rows. For ReadString(34671) rows the
                    ' source column depends on the version: above 2012 it is ReadString(54978),
                    ' the same column as BonusValue, and otherwise ReadString(57657). CDbl reads
                    ' VersionText with the current culture's number rules, and text that is not a
                    ' number throws into the Catch.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        MinValue = "" & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        If CDbl(Activation.AppStartup.VersionText) > 2012 Then
                            MinValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(54978))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        Else
                            MinValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57657))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        End If
                    End If

                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        ' MaxValue takes whatever CountRowFlags returns for the whole row.
                        MaxValue = CountRowFlags(rRow) & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        MaxValue = "" & Activation.TextHelper.Separator()
                    End If

                    ' For ReadString(34644) rows this block fills six numeric fields and the
                    ' salary notes ninety-five to ninety-seven, all in the two-decimal form, while
                    ' note ninety-eight is always empty. ReadString(34671) rows get all ten as
                    ' empty fields. Both kinds therefore set every one of them afresh on each row.
                    If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                        AverageValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57414))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        MedianValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57443))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        RateValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(55814))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        DiscountValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        NetValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(55856))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        GrossValue = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(55865))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        _salaryNoteNinetyFiveText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(55886))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        ' The column behind _salaryNoteNinetySixText switches at version 2012:
                        ' ReadString(57529) above it, ReadString(23811) at or below it.
                        If CDbl(Activation.AppStartup.VersionText) > 2012 Then
                            _salaryNoteNinetySixText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57529))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        Else
                            _salaryNoteNinetySixText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(23811))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        End If
                        _salaryNoteNinetySevenText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(56036))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                        _salaryNoteNinetyEightText = "" & Activation.TextHelper.Separator()
                    ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                        AverageValue = "" & Activation.TextHelper.Separator()
                        MedianValue = "" & Activation.TextHelper.Separator()
                        RateValue = "" & Activation.TextHelper.Separator()
                        DiscountValue = "" & Activation.TextHelper.Separator()
                        NetValue = "" & Activation.TextHelper.Separator()
                        GrossValue = "" & Activation.TextHelper.Separator()
                        _salaryNoteNinetyFiveText = "" & Activation.TextHelper.Separator()
                        _salaryNoteNinetySixText = "" & Activation.TextHelper.Separator()
                        _salaryNoteNinetySevenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteNinetyEightText = "" & Activation.TextHelper.Separator()
                    End If

                    ' Notes ninety-nine and one hundred are empty on every line, for both kinds
                    ' and every version.
                    _salaryNoteNinetyNineText = "" & Activation.TextHelper.Separator()
                    _salaryNoteHundredText = "" & Activation.TextHelper.Separator()

                    ' The main version fork. Above 2012, notes from one hundred one onward are
                    ' chosen by the branches below. At 2012 or below, the Else branch resets every
                    ' note from ninety-eight onward to an empty field. In both branches,
                    ' ReadString(34644) rows are followed by detail lines.
                    If CDbl(Activation.AppStartup.VersionText) > 2012 Then

                        If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                            ' _salaryNoteHundredOneText is the sum of three columns, each read
                            ' through Val, so missing or non-numeric cells count as 0. Cells "10",
                            ' "2.5" and "" give "12.50".
                            _salaryNoteHundredOneText = FormatNumber(Val(Val("" & rRow(Activation.StringDecoder.ReadString(57179))) + Val("" & rRow(Activation.StringDecoder.ReadString(53926))) + Val("" & rRow(Activation.StringDecoder.ReadString(53977)))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwoText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57232))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                            _salaryNoteHundredThreeText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(55911))), 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                            _salaryNoteHundredFourText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57460))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                            ' _salaryNoteHundredFiveText copies the cell text unformatted.
                            _salaryNoteHundredFiveText = "" & rRow(Activation.StringDecoder.ReadString(57590)) & Activation.TextHelper.Separator()
                        ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                            _salaryNoteHundredOneText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwoText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThreeText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFourText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFiveText = "" & Activation.TextHelper.Separator()
                        End If

                        ' Notes one hundred six to one hundred twenty-six are taken from the row
                        ' only above version 2015, and only for ReadString(34644) rows.
                        If CDbl(Activation.AppStartup.VersionText) > 2015 Then
                            If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                                _salaryNoteHundredSixText = "" & rRow(Activation.StringDecoder.ReadString(56102)) & Activation.TextHelper.Separator()
                                ' When column ReadString(56102), trimmed, equals ReadString(955),
                                ' note one hundred seven gets the fixed text ReadString(21330).
                                ' Otherwise it gets the leading number of column ReadString(56169)
                                ' as Val prints it, so "12.50" becomes "12.5" and "7kg" becomes
                                ' "7".
                                If Trim("" & rRow(Activation.StringDecoder.ReadString(56102))) = Activation.StringDecoder.ReadString(955) Then
                                    _salaryNoteHundredSevenText = Activation.StringDecoder.ReadString(21330) & Activation.TextHelper.Separator()
                                Else
                                    _salaryNoteHundredSevenText = Val("" & rRow(Activation.StringDecoder.ReadString(56169))) & Activation.TextHelper.Separator()
                                End If
                                ' Notes one hundred eight to one hundred fifteen and one hundred
                                ' eighteen to one hundred twenty-five are trimmed copies of their
                                ' columns, so leading and trailing spaces never reach the output.
                                ' Notes one hundred six, one hundred sixteen and one hundred
                                ' twenty-six keep the raw cell text.
                                _salaryNoteHundredEightText = Trim("" & rRow(Activation.StringDecoder.ReadString(56204))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredNineText = Trim("" & rRow(Activation.StringDecoder.ReadString(56231))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredTenText = Trim("" & rRow(Activation.StringDecoder.ReadString(56260))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredElevenText = Trim("" & rRow(Activation.StringDecoder.ReadString(56287))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwelveText = Trim("" & rRow(Activation.StringDecoder.ReadString(56316))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredThirteenText = Trim("" & rRow(Activation.StringDecoder.ReadString(56343))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredFourteenText = Trim("" & rRow(Activation.StringDecoder.ReadString(56372))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredFifteenText = Trim("" & rRow(Activation.StringDecoder.ReadString(56399))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredSixteenText = "" & rRow(Activation.StringDecoder.ReadString(56428)) & Activation.TextHelper.Separator()
                                ' Notes one hundred sixteen and one hundred seventeen follow the
                                ' same rule as one hundred six and one hundred seven, using
                                ' columns ReadString(56428) and ReadString(56489).
                                If Trim("" & rRow(Activation.StringDecoder.ReadString(56428))) = Activation.StringDecoder.ReadString(955) Then
                                    _salaryNoteHundredSeventeenText = Activation.StringDecoder.ReadString(21330) & Activation.TextHelper.Separator()
                                Else
                                    _salaryNoteHundredSeventeenText = Val("" & rRow(Activation.StringDecoder.ReadString(56489))) & Activation.TextHelper.Separator()
                                End If
                                _salaryNoteHundredEighteenText = Trim("" & rRow(Activation.StringDecoder.ReadString(56520))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredNineteenText = Trim("" & rRow(Activation.StringDecoder.ReadString(56543))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyText = Trim("" & rRow(Activation.StringDecoder.ReadString(56568))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyOneText = Trim("" & rRow(Activation.StringDecoder.ReadString(56591))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyTwoText = Trim("" & rRow(Activation.StringDecoder.ReadString(56616))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyThreeText = Trim("" & rRow(Activation.StringDecoder.ReadString(56639))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyFourText = Trim("" & rRow(Activation.StringDecoder.ReadString(56664))) & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyFiveText = Trim("" & rRow(Activation.StringDecoder.ReadString(56687))) & Activation.TextHelper.Separator()
                                ' Note one hundred twenty-six keeps the raw text of column
                                ' ReadString(56712). Its first character is what the gate further
                                ' down tests.
                                _salaryNoteHundredTwentySixText = "" & rRow(Activation.StringDecoder.ReadString(56712)) & Activation.TextHelper.Separator()
                            ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                                ' ReadString(34671) rows get all twenty-one of these notes as
                                ' empty fields.
                                _salaryNoteHundredSixText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredSevenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredEightText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredNineText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredElevenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwelveText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredThirteenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFourteenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFifteenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredSixteenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredSeventeenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredEighteenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredNineteenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyOneText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyTwoText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyThreeText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyFourText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyFiveText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentySixText = "" & Activation.TextHelper.Separator()
                            End If
                        Else
                            ' In versions above 2012 up to 2015, notes one hundred six to one
                            ' hundred twenty-five are empty for both kinds, and only note one
                            ' hundred twenty-six varies.
                            _salaryNoteHundredSixText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredSevenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredEightText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredNineText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredElevenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwelveText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirteenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFourteenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFifteenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredSixteenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredSeventeenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredEighteenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredNineteenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwentyText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwentyOneText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwentyTwoText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwentyThreeText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwentyFourText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwentyFiveText = "" & Activation.TextHelper.Separator()
                            If CDbl(Activation.AppStartup.VersionText) > 2012 Then
                                If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                                    ' In that version range, a ReadString(34644) row's
                                    ' _salaryNoteHundredTwentySixText is the fixed text
                                    ' ReadString(955), the same constant the branch for versions
                                    ' above 2015 compares with. ReadString(34671) rows get an
                                    ' empty note.
                                    _salaryNoteHundredTwentySixText = Activation.StringDecoder.ReadString(955) & Activation.TextHelper.Separator()
                                Else
                                    _salaryNoteHundredTwentySixText = "" & Activation.TextHelper.Separator()
                                End If
                            Else
                                _salaryNoteHundredTwentySixText = "" & Activation.TextHelper.Separator()
                            End If
                        End If

                        ' Notes one hundred twenty-seven to one hundred thirty-three depend on the
                        ' first character of _salaryNoteHundredTwentySixText, upper-cased and
                        ' compared with ReadString(958). That note must therefore be assigned on
                        ' every path above, before this test. The notes are filled from the row
                        ' only when the character matches and the row is of the ReadString(34644)
                        ' kind.
                        If CDbl(Activation.AppStartup.VersionText) >= 2013 Then
                            If UCase(Strings.Left(_salaryNoteHundredTwentySixText, 1)) = Activation.StringDecoder.ReadString(958) Then
                                If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                                    ' Note one hundred twenty-seven copies column
                                    ' ReadString(56789) as it stands.
                                    _salaryNoteHundredTwentySevenText = "" & rRow(Activation.StringDecoder.ReadString(56789)) & Activation.TextHelper.Separator()

                                    ' The second pair of date cells, columns ReadString(56836) and
                                    ' ReadString(56881), gets the same format and removals as
                                    ' CountValue. These cells are parsed only when the gate above
                                    ' passes, so a row that fails the gate may leave them empty
                                    ' without raising an exception.
                                    stroDate = CDate(Trim("" & rRow(Activation.StringDecoder.ReadString(56836)))).ToString(Activation.StringDecoder.ReadString(83842))
                                    _salaryNoteHundredTwentyEightText = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(stroDate, Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), "") & Activation.TextHelper.Separator()

                                    stroDate = CDate(Trim("" & rRow(Activation.StringDecoder.ReadString(56881)))).ToString(Activation.StringDecoder.ReadString(83842))
                                    _salaryNoteHundredTwentyNineText = Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(stroDate, Activation.StringDecoder.ReadString(356), ""), Activation.StringDecoder.ReadString(17030), ""), Activation.StringDecoder.ReadString(21327), "") & Activation.TextHelper.Separator()

                                    _salaryNoteHundredThirtyText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(56922))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                                    ' _salaryNoteHundredThirtyOneText is written with four
                                    ' decimals instead of two, so 1.5 becomes "1.5000".
                                    _salaryNoteHundredThirtyOneText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(56971))) & "", 4, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                                    _salaryNoteHundredThirtyTwoText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57002))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                                    _salaryNoteHundredThirtyThreeText = FormatNumber(Val("" & rRow(Activation.StringDecoder.ReadString(57063))) & "", 2, TriState.True, TriState.False, TriState.False) & Activation.TextHelper.Separator()
                                Else
                                    ' A ReadString(34671) row that passes the first-character test
                                    ' still gets these seven notes as empty fields.
                                    _salaryNoteHundredTwentySevenText = "" & Activation.TextHelper.Separator()
                                    _salaryNoteHundredTwentyEightText = "" & Activation.TextHelper.Separator()
                                    _salaryNoteHundredTwentyNineText = "" & Activation.TextHelper.Separator()
                                    _salaryNoteHundredThirtyText = "" & Activation.TextHelper.Separator()
                                    _salaryNoteHundredThirtyOneText = "" & Activation.TextHelper.Separator()
                                    _salaryNoteHundredThirtyTwoText = "" & Activation.TextHelper.Separator()
                                    _salaryNoteHundredThirtyThreeText = "" & Activation.TextHelper.Separator()
                                End If
                            Else
                                ' When the first-character test fails, all seven notes are empty
                                ' for both kinds.
                                _salaryNoteHundredTwentySevenText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyEightText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredTwentyNineText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredThirtyText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredThirtyOneText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredThirtyTwoText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredThirtyThreeText = "" & Activation.TextHelper.Separator()
                            End If
                        Else
                            _salaryNoteHundredTwentySevenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwentyEightText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredTwentyNineText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyOneText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyTwoText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyThreeText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyFourText = ""
                        End If

                        ' Notes one hundred thirty-four to one hundred forty-six are empty for
                        ' both kinds. Both kinds are handled alike in this block.
                        If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                            _salaryNoteHundredThirtyFourText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyFiveText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtySixText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtySevenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyEightText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyNineText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyOneText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyTwoText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyThreeText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyFourText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyFiveText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortySixText = "" & Activation.TextHelper.Separator()
                            If CDbl(Activation.AppStartup.VersionText) >= 2010 Then
                                If CDbl(Activation.AppStartup.VersionText) >= 2023 Then
                                    ' Note one hundred forty-seven carries ReadString(1013) only
                                    ' from version 2023 on. Notes one hundred forty-eight to one
                                    ' hundred fifty-four are empty.
                                    _salaryNoteHundredFortySevenText = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Separator()
                                Else
                                    _salaryNoteHundredFortySevenText = "" & Activation.TextHelper.Separator()
                                End If
                                _salaryNoteHundredFortyEightText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFortyNineText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyOneText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyTwoText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyThreeText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyFourText = "" & Activation.TextHelper.Separator()
                            End If
                        ElseIf rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34671) Then
                            _salaryNoteHundredThirtyFourText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyFiveText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtySixText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtySevenText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyEightText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredThirtyNineText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyOneText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyTwoText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyThreeText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyFourText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortyFiveText = "" & Activation.TextHelper.Separator()
                            _salaryNoteHundredFortySixText = "" & Activation.TextHelper.Separator()
                            If CDbl(Activation.AppStartup.VersionText) >= 2010 Then
                                If CDbl(Activation.AppStartup.VersionText) >= 2023 Then
                                    _salaryNoteHundredFortySevenText = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Separator()
                                Else
                                    _salaryNoteHundredFortySevenText = "" & Activation.TextHelper.Separator()
                                End If
                                _salaryNoteHundredFortyEightText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFortyNineText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyOneText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyTwoText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyThreeText = "" & Activation.TextHelper.Separator()
                                _salaryNoteHundredFiftyFourText = "" & Activation.TextHelper.Separator()
                            End If
                        End If

                        ' Joins eighty-seven field texts in a fixed order. Each already ends in
                        ' the separator, so the line ends with one too. ReplaceText then runs over
                        ' the whole joined line, cell text included, removing ReadString(83859)
                        ' and then ReadString(83862), and a newline closes the line. Changing the
                        ' order or number of pieces shifts every later column for whatever reads
                        ' this text.
                        If CDbl(Activation.AppStartup.VersionText) >= 2010 Then
                            reportLines.Append(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue & _
                                CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue & _
                                AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue & _
                                _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText & _salaryNoteHundredText & _
                                _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText & _salaryNoteHundredFiveText & _
                                _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText & _salaryNoteHundredTenText & _
                                _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText & _
                                _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText & _
                                _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText & _salaryNoteHundredTwentyFiveText & _
                                _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText & _
                                _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText & _salaryNoteHundredThirtyFiveText & _
                                _salaryNoteHundredThirtySixText & _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText & _salaryNoteHundredFortyText & _
                                _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText & _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText & _salaryNoteHundredFortyFiveText & _
                                _salaryNoteHundredFortySixText & _salaryNoteHundredFortySevenText & _salaryNoteHundredFortyEightText & _salaryNoteHundredFortyNineText & _salaryNoteHundredFiftyText & _
                                _salaryNoteHundredFiftyOneText & _salaryNoteHundredFiftyTwoText & _salaryNoteHundredFiftyThreeText & _salaryNoteHundredFiftyFourText, _
                                Activation.StringDecoder.ReadString(83859), ""), Activation.StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        Else
                            reportLines.Append(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue & _
                                CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue & _
                                AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue & _
                                _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText & _salaryNoteHundredText & _
                                _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText & _salaryNoteHundredFiveText & _
                                _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText & _salaryNoteHundredTenText & _
                                _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText & _
                                _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText & _
                                _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText & _salaryNoteHundredTwentyFiveText & _
                                _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText & _
                                _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText & _salaryNoteHundredThirtyFiveText & _
                                _salaryNoteHundredThirtySixText & _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText & _salaryNoteHundredFortyText & _
                                _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText & _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText & _salaryNoteHundredFortyFiveText & _
                                _salaryNoteHundredFortySixText, _
                                Activation.StringDecoder.ReadString(83859), ""), Activation.StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        End If

                        If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                            ' The detail lines go straight after the row's main line and start
                            ' from the current J. J is then taken from LastSerial, so that member
                            ' must hold the last line number used, or the next row's numbering is
                            ' off. If LastSerial is 9 after both calls, the next matched row gets
                            ' 10.
                            reportLines.Append(BuildReportLine(J, FNAME, ReportTag, Activation.AppStartup.StatusText, rRow))
                            J = LastSerial
                            reportLines.Append(BuildDataRowText(J, FNAME, ReportTag, Activation.AppStartup.StatusText, rRow))
                            J = LastSerial
                        End If

                    Else

                        ' At version 2012 or below, notes ninety-eight onward are set empty for
                        ' both kinds. Notes ninety-five to ninety-seven keep the values set above
                        ' for this row. The line still carries all eighty-seven fields, so the
                        ' column count matches the other version branch.
                        _salaryNoteNinetyEightText = "" & Activation.TextHelper.Separator()
                        _salaryNoteNinetyNineText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredOneText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwoText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThreeText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFourText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFiveText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredSixText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredSevenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredEightText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredNineText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredElevenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwelveText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirteenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFourteenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFifteenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredSixteenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredSeventeenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredEighteenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredNineteenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwentyText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwentyOneText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwentyTwoText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwentyThreeText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwentyFourText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwentyFiveText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwentySixText = "" & Activation.TextHelper.Separator()
                        If CDbl(Activation.AppStartup.VersionText) > 2013 Then
                            _salaryNoteHundredTwentySevenText = Activation.StringDecoder.ReadString(955) & Activation.TextHelper.Separator()
                        Else
                            _salaryNoteHundredTwentySevenText = "" & Activation.TextHelper.Separator()
                        End If
                        _salaryNoteHundredTwentyEightText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredTwentyNineText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtyText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtyOneText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtyTwoText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtyThreeText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtyFourText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtyFiveText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtySixText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtySevenText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtyEightText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredThirtyNineText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFortyText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFortyOneText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFortyTwoText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFortyThreeText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFortyFourText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFortyFiveText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFortySixText = "" & Activation.TextHelper.Separator()
                        If CDbl(Activation.AppStartup.VersionText) >= 2023 Then
                            _salaryNoteHundredFortySevenText = Activation.StringDecoder.ReadString(1013) & Activation.TextHelper.Separator()
                        Else
                            _salaryNoteHundredFortySevenText = "" & Activation.TextHelper.Separator()
                        End If
                        _salaryNoteHundredFortyEightText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFortyNineText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFiftyText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFiftyOneText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFiftyTwoText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFiftyThreeText = "" & Activation.TextHelper.Separator()
                        _salaryNoteHundredFiftyFourText = "" & Activation.TextHelper.Separator()

                        ' Uses the same field order, the same two removals and the same closing
                        ' newline as the line built in the other version branch.
                        reportLines.Append(Activation.AppStartup.ReplaceText(Activation.AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue & _
                            CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue & _
                            AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue & _
                            _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText & _salaryNoteHundredText & _
                            _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText & _salaryNoteHundredFiveText & _
                            _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText & _salaryNoteHundredTenText & _
                            _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText & _
                            _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText & _
                            _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText & _salaryNoteHundredTwentyFiveText & _
                            _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText & _
                            _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText & _salaryNoteHundredThirtyFiveText & _
                            _salaryNoteHundredThirtySixText & _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText & _salaryNoteHundredFortyText & _
                            _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText & _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText & _salaryNoteHundredFortyFiveText & _
                            _salaryNoteHundredFortySixText & _salaryNoteHundredFortySevenText & _salaryNoteHundredFortyEightText & _salaryNoteHundredFortyNineText & _salaryNoteHundredFiftyText & _
                            _salaryNoteHundredFiftyOneText & _salaryNoteHundredFiftyTwoText & _salaryNoteHundredFiftyThreeText & _salaryNoteHundredFiftyFourText, _
                            Activation.StringDecoder.ReadString(83859), ""), Activation.StringDecoder.ReadString(83862), "") & Environment.NewLine)

                        ' As in the other branch, the main line is followed by the two detail
                        ' builders, with J reloaded from LastSerial after each.
                        If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() = Activation.StringDecoder.ReadString(34644) Then
                            reportLines.Append(BuildReportLine(J, FNAME, ReportTag, Activation.AppStartup.StatusText, rRow))
                            J = LastSerial
                            reportLines.Append(BuildDataRowText(J, FNAME, ReportTag, Activation.AppStartup.StatusText, rRow))
                            J = LastSerial
                        End If

                    End If

                    ' boolCreated becomes True at the first matched row whose upper-cased kind
                    ' text is not empty. While it is True the test is skipped, and this method
                    ' never sets it back to False, so it stays True for later rows and later
                    ' calls.
                    If Not boolCreated Then
                        If rRow(Activation.StringDecoder.ReadString(53621)).ToString().ToUpper() <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If

                End If

            Next

            ' All lines reach LogWriter in this one Write call after the loop. If any row fails,
            ' none of the lines built before it are written.
            Activation.LicenseValidator.LogWriter.Write(reportLines)

            reportLines.Clear()

            BuildReportText = reportLines.ToString()

        Catch ex As Exception
            ' The message box shows the exception text. The function then returns Nothing, because
            ' its result is assigned only after the loop, and J keeps whatever value it had
            ' reached.
            MsgBox(ex.Message.ToString())
        End Try

    End Function


End Class
