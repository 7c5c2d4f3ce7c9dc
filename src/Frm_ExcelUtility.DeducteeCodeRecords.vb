' Turns rows of _resultTable coded C or E into separator-delimited text: one record line per row,
' plus the detail text that BuildReportLine and BuildReportText return for it. Each field lives in
' a form-level string that carries its own trailing separator, so an empty field is the separator
' alone. The fields are joined in a fixed order, cleaned with ReplaceText and ended with a line
' break. Which fields hold values depends on the row's code and on numeric thresholds applied to
' AppStartup.VersionText. A by-reference serial numbers the records and is reloaded from
' LastSerial after each detail builder, and any exception ends the run with message boxes.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Returns the joined text of every record built from the C and E rows. intSrNo is ByRef: each
    ''' record takes the next serial after the value passed in, so passing 10 gives the first record
    ''' 11. It comes back holding the last serial written, including serials taken by the detail
    ''' builders, so the caller can keep numbering from it. Header becomes the third field of every
    ''' record and is also handed to the detail builders.
    ''' </summary>
    Private Function BuildReport(ByRef intSrNo As Double, Header As String) As String
        Dim dblTag As Double
        ' Holds the whole output. Each row appends its record line and, when the builders are
        ' called, their text, in the order the rows come from the table.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim FSO As New Scripting.FileSystemObject
        Dim strDate As String = ""
        Dim strNewDate As String = ""
        Dim oRow As DataRow
        ' strExtra1 to strExtra8 are locals, unlike the other field strings, so they start as
        ' Nothing on every call and would join as empty text on any path that left them
        ' unassigned.
        Dim strExtra8, strExtra7, strExtra6, strExtra5, strExtra4, strExtra3, strExtra2, strExtra1 As String
        Dim rows As IEnumerable(Of DataRow)
        Try
            ' The filter upper-cases the code before comparing, so lower-case c and e rows are
            ' included. A DBNull code turns into empty text through ToString and is left out. Rows
            ' keep the table's order.
            rows = _resultTable.AsEnumerable().Where(Function(row) row("codeOf").ToString.ToUpper = "C" Or row("codeOf").ToString.ToUpper = "E").Select(Function(row) row)
            For Each oRow In rows
                If oRow("codeOf").ToString.ToUpper = "C" Or oRow("codeOf").ToString.ToUpper = "E" Then

                    ' The serial advances before the record is built. After the detail builders
                    ' run it is reloaded from LastSerial, so the next row continues from the
                    ' builders' last number: if they leave LastSerial at 14, the next record gets
                    ' 15.
                    intSrNo = intSrNo + 1
                    If intSrNo = 275 Then
                        intSrNo = intSrNo
                    End If
                    ' Each field string ends with its own separator, and an empty field is the
                    ' separator alone, since separator & "" is just the separator. This keeps
                    ' every column in place whatever the code. These strings are form members, not
                    ' locals, so any field a branch leaves unassigned keeps the previous row's
                    ' text.
                    FirstValue = CStr(intSrNo) & TextHelper.FieldSeparator()
                    ' The second field is the fixed text KAPAN in every record.
                    SecondValue = "KAPAN" & TextHelper.FieldSeparator()
                    ThirdValue = Header & TextHelper.FieldSeparator()
                    ReportTag = CStr(dblTag) & TextHelper.FieldSeparator()
                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' E rows take their tag from a shared counter that is never reset here. It
                        ' carries whatever value it had when the method started and rises by one
                        ' per E row across the whole run: from 4, two E rows get 5 and 6. C rows
                        ' leave it unchanged.
                        Activation.RowCounter.Factor = Activation.RowCounter.Factor + 1
                        ReportTag = CStr(Activation.RowCounter.Factor) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        ' C rows take the tag from a column of the row as it stands. The &
                        ' operator treats a DBNull cell as empty text, which leaves only the
                        ' separator.
                        ReportTag = oRow(StringDecoder.ReadString(53756)) & TextHelper.FieldSeparator()
                    End If

                    ' The upper-cased code is written as the fourth field, so a lower-case c or e
                    ' in the table goes out as C or E.
                    If oRow("codeOf").ToString.ToUpper = "C" Then
                        FourthValue = "C" & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "E" Then
                        FourthValue = "E" & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "HUF" Then
                        FourthValue = "HUF" & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = StringDecoder.ReadString(67057) Then
                        FourthValue = TextHelper.FieldSeparator() & ""
                    End If
                    ' NameValue is an empty field in every record.
                    NameValue = TextHelper.FieldSeparator() & ""

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' For E rows the PAN cell is written as it stands, untrimmed. The same
                        ' cell decides the TitleValue rule below.
                        CodeValue = "" & oRow("panOfDeductee") & TextHelper.FieldSeparator()
                    Else
                        CodeValue = TextHelper.FieldSeparator() & ""
                    End If

                    If oRow("codeOf").ToString.ToUpper = "C" Then
                        TitleValue = TextHelper.FieldSeparator() & ""
                    ElseIf oRow("codeOf").ToString.ToUpper = "E" Then
                        ' When the PAN is NA, TitleValue holds the date only if the date text
                        ' starts with a positive number. Otherwise the field is left empty.
                        If UCase(Trim("" & oRow("panOfDeductee"))) = "NA" And UCase(Trim("" & oRow("panOfDeductee"))) = "NA" And UCase(Trim("" & oRow("panOfDeductee"))) = "NA" Then
                            If Val(Trim("" & oRow("dedDOB"))) > 0 Then
                                ' FormatAmountToWidth receives the trimmed, upper-cased cell text
                                ' and a width of 10. Its result, followed by a separator, becomes
                                ' the field.
                                TitleValue = AppStartup.FormatAmountToWidth(UCase(Trim("" & oRow("dedDOB"))) & "", 10) & TextHelper.FieldSeparator()
                            Else
                                TitleValue = TextHelper.FieldSeparator() & ""
                            End If
                        Else
                            TitleValue = TextHelper.FieldSeparator() & ""
                        End If
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' Free-text cells such as this one go through StripDisallowedChars before
                        ' being written, while numeric cells go through Val and FormatNumber
                        ' instead.
                        StatusValue = StripDisallowedChars("" & oRow("dedBranch")) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        StatusValue = TextHelper.FieldSeparator() & ""
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' E rows write this column's raw text with no numeric formatting. The
                        ' leading "" & turns a DBNull cell into empty text.
                        AmountValue = "" & oRow(StringDecoder.ReadString(53820)) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        AmountValue = TextHelper.FieldSeparator() & ""
                    End If

                    strDate = ""
                    ' CDate parses with the current culture and throws on blank or unparseable
                    ' text, which ends the whole report through the Catch. Only E rows go through
                    ' this parse; C rows get their two date fields set to empty below.
                    Dim u As DateTime
                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        u = CDate(Trim("" & oRow("BTDateOfReceipt")))
                        ' The format string gives four year digits, two month digits and two day
                        ' digits with no marks between them. Because a format string is used here,
                        ' the layout does not depend on how the culture displays dates.
                        strDate = u.ToString("yyyyMMdd").ToString
                        ' ReplaceText runs three times to remove three StringDecoder texts from
                        ' the formatted date, and only then is the separator added.
                        CountValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        strDate = ""
                        u = CDate(Trim("" & oRow("ordrefdate")))
                        strDate = u.ToString("yyyyMMdd")
                        QuantityValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                    End If
                    ' This block runs after the one above and assigns CountValue and QuantityValue
                    ' again from the same two columns, so its results are the ones that reach the
                    ' output. Any change to the date handling has to be made in both blocks to
                    ' keep them consistent.
                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        u = CDate(Trim("" & oRow("BTDateOfReceipt")))
                        strDate = u.ToString("yyyyMMdd")
                        CountValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        u = CDate(Trim("" & oRow("ordrefdate")))
                        strDate = u.ToString("yyyyMMdd")
                        QuantityValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        ' C rows skip the CDate parse entirely, so blank or missing date cells on
                        ' C rows cannot raise an error.
                        CountValue = TextHelper.FieldSeparator() & ""
                        QuantityValue = TextHelper.FieldSeparator() & ""
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' As in the other amounts, Val makes an empty or non-numeric cell 0.00.
                        ' The arguments give two decimals, a leading zero, a minus sign rather
                        ' than parentheses, and no digit grouping: 1234.5 becomes "1234.50" and
                        ' -12 becomes "-12.00". The decimal mark follows the current culture.
                        PriceValue = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54293))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        ' C rows carry no amounts in PriceValue and the fields that follow, apart
                        ' from BonusValue and MinValue.
                        PriceValue = TextHelper.FieldSeparator() & ""
                    End If
                    ' TotalValue is an empty field for both codes.
                    TotalValue = TextHelper.FieldSeparator() & ""

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' Counts how many of three columns hold a value that Val reads as above
                        ' zero, giving 0 to 3. For example, dedFlat "12", dedBuilding empty and
                        ' dedStreet "0" give 1. Text that does not begin with a number counts as
                        ' 0.
                        Dim cntFlags As Integer = 0
                        If Val("" & oRow("dedFlat")) > 0 Then
                            cntFlags = cntFlags + 1
                        End If
                        If Val("" & oRow("dedBuilding")) > 0 Then
                            cntFlags = cntFlags + 1
                        End If
                        If Val("" & oRow("dedStreet")) > 0 Then
                            cntFlags = cntFlags + 1
                        End If
                        TaxValue = CStr(cntFlags) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        TaxValue = TextHelper.FieldSeparator() & ""
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' SpacerValue, ScoreValue and the amounts below use the same two-decimal,
                        ' no-grouping format as PriceValue.
                        SpacerValue = FormatNumber(Val(oRow(StringDecoder.ReadString(54790))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        SpacerValue = TextHelper.FieldSeparator() & ""
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ScoreValue = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54823))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        ScoreValue = TextHelper.FieldSeparator() & ""
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' CallByName reads a property of the cell value by name, then reads a
                        ' property of that result, both late-bound. The comparison with the
                        ' StringDecoder text also requires VersionText to be at least 2020. A
                        ' non-numeric VersionText makes CDbl throw, which ends the report through
                        ' the Catch.
                        If CallByName(CallByName(oRow(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                            LabelValue = FormatNumber(Val(oRow(StringDecoder.ReadString(54868))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        Else
                            LabelValue = FormatNumber(Val(oRow(StringDecoder.ReadString(54868))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        End If
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        LabelValue = TextHelper.FieldSeparator() & ""
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Or oRow("codeOf").ToString.ToUpper = "C" Then
                        ' BonusValue is filled for both codes from the same column. Together with
                        ' MinValue, it is the only two-decimal amount a C record carries.
                        BonusValue = FormatNumber(Val(oRow(StringDecoder.ReadString(54978))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        MinValue = TextHelper.FieldSeparator() & ""
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        ' For C rows the column MinValue reads depends on VersionText. Above 2012
                        ' it is the column BonusValue uses, so both fields hold the same number;
                        ' at 2012 or below another column is used.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            MinValue = FormatNumber(Val(oRow(StringDecoder.ReadString(54978))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        Else
                            MinValue = FormatNumber(Val(oRow(StringDecoder.ReadString(57657))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        End If
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        ' MaxValue is whatever CountRowFlags returns for the row, written as plain
                        ' text with no decimals.
                        MaxValue = CStr(CountRowFlags(oRow)) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        MaxValue = TextHelper.FieldSeparator() & ""
                    End If

                    If oRow("codeOf").ToString.ToUpper = "E" Then
                        AverageValue = FormatNumber(Val(oRow(StringDecoder.ReadString(55726))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        MedianValue = FormatNumber(Val(oRow(StringDecoder.ReadString(55777))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        RateValue = FormatNumber(Val(oRow(StringDecoder.ReadString(55814))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        DiscountValue = FormatNumber(Val(oRow(StringDecoder.ReadString(23733))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        NetValue = FormatNumber(Val(oRow(StringDecoder.ReadString(55856))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        GrossValue = FormatNumber(Val(oRow(StringDecoder.ReadString(55865))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        ' E rows fill ten fields in a row from their own columns. The C branch
                        ' below sets the same ten fields to empty, so values from an earlier E row
                        ' cannot carry over into a C record.
                        _salaryNoteNinetyFiveText = FormatNumber(Val(oRow(StringDecoder.ReadString(55886))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        ' _salaryNoteNinetySixText reads a different column depending on whether
                        ' VersionText is above 2012.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteNinetySixText = FormatNumber(Val(oRow(StringDecoder.ReadString(55983))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        Else
                            _salaryNoteNinetySixText = FormatNumber(Val(oRow(StringDecoder.ReadString(23811))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        End If
                        _salaryNoteNinetySevenText = FormatNumber(Val(oRow(StringDecoder.ReadString(56036))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        ' Adds three columns, each read through Val, and formats the total to two
                        ' decimals: 100, an empty cell and 50.5 give 150.5, written as "150.50".
                        _salaryNoteNinetyEightText = FormatNumber(Val(Val(oRow(StringDecoder.ReadString(55036))) + Val(oRow(StringDecoder.ReadString(55092))) + Val(oRow(StringDecoder.ReadString(55156)))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                        AverageValue = TextHelper.FieldSeparator() & ""
                        MedianValue = TextHelper.FieldSeparator() & ""
                        RateValue = TextHelper.FieldSeparator() & ""
                        DiscountValue = TextHelper.FieldSeparator() & ""
                        NetValue = TextHelper.FieldSeparator() & ""
                        GrossValue = TextHelper.FieldSeparator() & ""
                        _salaryNoteNinetyFiveText = TextHelper.FieldSeparator() & ""
                        _salaryNoteNinetySixText = TextHelper.FieldSeparator() & ""
                        _salaryNoteNinetySevenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteNinetyEightText = TextHelper.FieldSeparator() & ""
                    End If
                    ' _salaryNoteNinetyNineText and _salaryNoteHundredText are empty for both
                    ' codes.
                    _salaryNoteNinetyNineText = TextHelper.FieldSeparator() & ""
                    _salaryNoteHundredText = TextHelper.FieldSeparator() & ""

                    ' Above 2012 the record gets the extended field set, and only E rows get
                    ' detail lines. At 2012 or below, the Else branch writes a shorter record and
                    ' adds detail lines for both codes. CDbl parses VersionText again at every
                    ' test.
                    If CDbl(AppStartup.VersionText) > 2012 Then
                        If oRow("codeOf").ToString.ToUpper = "E" Then
                            ' Sums three columns that also appear one by one in
                            ' _salaryNoteHundredThirtyFourText to _salaryNoteHundredThirtySixText
                            ' below, so this field equals their total: 1000, 250.5 and 0 give
                            ' "1250.50".
                            _salaryNoteHundredOneText = FormatNumber(Val(Val(oRow(StringDecoder.ReadString(53869))) + Val(oRow(StringDecoder.ReadString(53926))) + Val(oRow(StringDecoder.ReadString(53977)))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredTwoText = FormatNumber(Val(oRow(StringDecoder.ReadString(54250))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredThreeText = FormatNumber(Val(oRow(StringDecoder.ReadString(55911))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredFourText = FormatNumber(Val(oRow(StringDecoder.ReadString(55944))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            ' This cell is written raw, without StripDisallowedChars or number
                            ' formatting.
                            _salaryNoteHundredFiveText = "" & oRow(StringDecoder.ReadString(56055)) & TextHelper.FieldSeparator()
                        ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                            _salaryNoteHundredOneText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwoText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThreeText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFourText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFiveText = TextHelper.FieldSeparator() & ""
                        End If

                        ' Above 2015, E rows fill _salaryNoteHundredSixText to
                        ' _salaryNoteHundredTwentySixText from their own columns. Otherwise those
                        ' fields are emptied, and only _salaryNoteHundredTwentySixText may hold a
                        ' fixed StringDecoder text.
                        If CDbl(AppStartup.VersionText) > 2015 Then
                            If oRow("codeOf").ToString.ToUpper = "E" Then
                                _salaryNoteHundredSixText = "" & oRow(StringDecoder.ReadString(56102)) & TextHelper.FieldSeparator()
                                ' When the trimmed cell behind _salaryNoteHundredSixText equals
                                ' the StringDecoder text, the next field becomes a fixed
                                ' StringDecoder text. Otherwise it is Val of another column turned
                                ' into text by CStr, which keeps no fixed decimals: "12.50"
                                ' becomes "12.5" and a non-numeric cell becomes "0", with the
                                ' culture's decimal mark.
                                If Trim("" & oRow(StringDecoder.ReadString(56102))) = StringDecoder.ReadString(955) Then
                                    _salaryNoteHundredSevenText = StringDecoder.ReadString(21330) & TextHelper.FieldSeparator()
                                Else
                                    _salaryNoteHundredSevenText = CStr(Val("" & oRow(StringDecoder.ReadString(56169)))) & TextHelper.FieldSeparator()
                                End If
                                ' These free-text cells are each cleaned with StripDisallowedChars
                                ' before the separator is added.
                                _salaryNoteHundredEightText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56204))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredNineText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56231))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredTenText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56260))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredElevenText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56287))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredTwelveText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56316))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredThirteenText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56343))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredFourteenText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56372))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredFifteenText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56399))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredSixteenText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56428))) & TextHelper.FieldSeparator()
                                ' Follows the same rule as _salaryNoteHundredSevenText, this time
                                ' keyed on the cell behind _salaryNoteHundredSixteenText.
                                If Trim("" & oRow(StringDecoder.ReadString(56428))) = StringDecoder.ReadString(955) Then
                                    _salaryNoteHundredSeventeenText = StringDecoder.ReadString(21330) & TextHelper.FieldSeparator()
                                Else
                                    _salaryNoteHundredSeventeenText = CStr(Val("" & oRow(StringDecoder.ReadString(56489)))) & TextHelper.FieldSeparator()
                                End If
                                _salaryNoteHundredEighteenText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56520))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredNineteenText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56543))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredTwentyText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56568))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredTwentyOneText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56591))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredTwentyTwoText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56616))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredTwentyThreeText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56639))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredTwentyFourText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56664))) & TextHelper.FieldSeparator()
                                _salaryNoteHundredTwentyFiveText = StripDisallowedChars("" & oRow(StringDecoder.ReadString(56687))) & TextHelper.FieldSeparator()
                                ' Written raw like _salaryNoteHundredFiveText. Its first character
                                ' decides the block that follows.
                                _salaryNoteHundredTwentySixText = "" & oRow(StringDecoder.ReadString(56712)) & TextHelper.FieldSeparator()
                            ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                                ' C rows get all twenty-one fields from _salaryNoteHundredSixText
                                ' to _salaryNoteHundredTwentySixText empty.
                                _salaryNoteHundredSixText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredSevenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredEightText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredNineText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredElevenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwelveText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredThirteenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredFourteenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredFifteenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredSixteenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredSeventeenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredEighteenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredNineteenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentyText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentyOneText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentyTwoText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentyThreeText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentyFourText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentyFiveText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentySixText = TextHelper.FieldSeparator() & ""
                            End If
                        Else
                            ' With VersionText above 2012 but at most 2015, the fields from
                            ' _salaryNoteHundredSixText to _salaryNoteHundredTwentyFiveText are
                            ' empty for both codes.
                            _salaryNoteHundredSixText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredSevenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredEightText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredNineText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredElevenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwelveText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirteenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFourteenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFifteenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredSixteenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredSeventeenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredEighteenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredNineteenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwentyText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwentyOneText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwentyTwoText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwentyThreeText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwentyFourText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwentyFiveText = TextHelper.FieldSeparator() & ""
                            ' E rows get the StringDecoder text in _salaryNoteHundredTwentySixText
                            ' and C rows get an empty field. The first character of this field
                            ' decides the next block.
                            If CDbl(AppStartup.VersionText) > 2012 Then
                                If oRow("codeOf").ToString.ToUpper = "E" Then
                                    _salaryNoteHundredTwentySixText = StringDecoder.ReadString(955) & TextHelper.FieldSeparator()
                                Else
                                    _salaryNoteHundredTwentySixText = TextHelper.FieldSeparator() & ""
                                End If
                            Else
                                _salaryNoteHundredTwentySixText = TextHelper.FieldSeparator() & ""
                            End If
                        End If

                        ' _salaryNoteHundredTwentySevenText to _salaryNoteHundredThirtyThreeText
                        ' get values only for E rows when VersionText is at least 2013 and
                        ' _salaryNoteHundredTwentySixText starts with the text tested below. Every
                        ' other case writes empty fields.
                        If CDbl(AppStartup.VersionText) >= 2013 Then
                            ' The test reads the first character of the field as already built, so
                            ' the branches above must run first. For an empty field that character
                            ' is the separator itself. UCase makes the comparison ignore letter
                            ' case.
                            If UCase(Strings.Left(_salaryNoteHundredTwentySixText, 1)) = StringDecoder.ReadString(958) Then
                                If oRow("codeOf").ToString.ToUpper = "E" Then
                                    _salaryNoteHundredTwentySevenText = "" & oRow(StringDecoder.ReadString(56789)) & TextHelper.FieldSeparator()
                                    ' Both dates here go through CDate like the dates above: blank
                                    ' or unparseable text throws and ends the whole report. Only
                                    ' rows that pass the gate above reach this parse.
                                    u = CDate(Trim("" & oRow(StringDecoder.ReadString(56836))))
                                    strNewDate = u.ToString("yyyyMMdd")
                                    _salaryNoteHundredTwentyEightText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strNewDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                                    u = CDate(Trim("" & oRow(StringDecoder.ReadString(56881))))
                                    strNewDate = u.ToString("yyyyMMdd")
                                    _salaryNoteHundredTwentyNineText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strNewDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                                    _salaryNoteHundredThirtyText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(56922))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                                    ' This amount alone keeps four decimals instead of two, so
                                    ' 0.08 is written as "0.0800".
                                    _salaryNoteHundredThirtyOneText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(56971))) & "", 4, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                                    _salaryNoteHundredThirtyTwoText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(57002))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                                    _salaryNoteHundredThirtyThreeText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(57063))) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                                Else
                                    ' C rows inside the gate still get all seven fields empty.
                                    _salaryNoteHundredTwentySevenText = TextHelper.FieldSeparator() & ""
                                    _salaryNoteHundredTwentyEightText = TextHelper.FieldSeparator() & ""
                                    _salaryNoteHundredTwentyNineText = TextHelper.FieldSeparator() & ""
                                    _salaryNoteHundredThirtyText = TextHelper.FieldSeparator() & ""
                                    _salaryNoteHundredThirtyOneText = TextHelper.FieldSeparator() & ""
                                    _salaryNoteHundredThirtyTwoText = TextHelper.FieldSeparator() & ""
                                    _salaryNoteHundredThirtyThreeText = TextHelper.FieldSeparator() & ""
                                End If
                            Else
                                _salaryNoteHundredTwentySevenText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentyEightText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredTwentyNineText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredThirtyText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredThirtyOneText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredThirtyTwoText = TextHelper.FieldSeparator() & ""
                                _salaryNoteHundredThirtyThreeText = TextHelper.FieldSeparator() & ""
                            End If
                        Else
                            _salaryNoteHundredTwentySevenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwentyEightText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredTwentyNineText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtyText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtyOneText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtyTwoText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtyThreeText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtyFourText = ""
                        End If

                        If oRow("codeOf").ToString.ToUpper = "E" Then
                            ' The three columns summed into _salaryNoteHundredOneText are written
                            ' here one by one, each to two decimals.
                            _salaryNoteHundredThirtyFourText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(53869))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredThirtyFiveText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(53926))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredThirtySixText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(53977))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            ' When the nested property equals the StringDecoder text and
                            ' VersionText is at least 2020, _salaryNoteHundredThirtySevenText and
                            ' _salaryNoteHundredFortyOneText are left empty instead of holding
                            ' their amounts. The same property read also sets
                            ' _salaryNoteHundredFortySixText below.
                            If "" & CallByName(CallByName(oRow(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                                _salaryNoteHundredThirtySevenText = TextHelper.FieldSeparator() & ""
                            Else
                                _salaryNoteHundredThirtySevenText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54316))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            End If
                            _salaryNoteHundredThirtyEightText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54363))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredThirtyNineText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54432))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredFortyText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54481))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            If "" & CallByName(CallByName(oRow(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                                _salaryNoteHundredFortyOneText = TextHelper.FieldSeparator() & ""
                            Else
                                _salaryNoteHundredFortyOneText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54544))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            End If
                            _salaryNoteHundredFortyTwoText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54599))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredFortyThreeText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54640))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredFortyFourText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(54929))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            _salaryNoteHundredFortyFiveText = FormatNumber(Val("" & oRow(StringDecoder.ReadString(55833))), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                            ' The field is cleared first and then takes one of three outcomes from
                            ' the nested-property test. With VersionText below 2020, both tests
                            ' fail and it ends as an empty field.
                            _salaryNoteHundredFortySixText = ""
                            If "" & CallByName(CallByName(oRow(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(35730) And CDbl(AppStartup.VersionText) >= 2020 Then
                                _salaryNoteHundredFortySixText = StringDecoder.ReadString(958) & TextHelper.FieldSeparator()
                            ElseIf "" & CallByName(CallByName(oRow(StringDecoder.ReadString(57134)), StringDecoder.ReadString(83865), CallType.Get), StringDecoder.ReadString(83881), CallType.Get) = StringDecoder.ReadString(21832) And CDbl(AppStartup.VersionText) >= 2020 Then
                                _salaryNoteHundredFortySixText = StringDecoder.ReadString(955) & TextHelper.FieldSeparator()
                            Else
                                _salaryNoteHundredFortySixText = TextHelper.FieldSeparator() & ""
                            End If
                            ' For E rows strExtra1 carries a StringDecoder text when VersionText
                            ' is at least 2023 and is empty otherwise. strExtra2 to strExtra8 are
                            ' empty fields that complete the record's trailing columns.
                            If CDbl(AppStartup.VersionText) >= 2010 Then
                                If CDbl(AppStartup.VersionText) >= 2023 Then
                                    strExtra1 = StringDecoder.ReadString(1013) & TextHelper.FieldSeparator()
                                Else
                                    strExtra1 = TextHelper.FieldSeparator() & ""
                                End If
                                strExtra2 = TextHelper.FieldSeparator() & ""
                                strExtra3 = TextHelper.FieldSeparator() & ""
                                strExtra4 = TextHelper.FieldSeparator() & ""
                                strExtra5 = TextHelper.FieldSeparator() & ""
                                strExtra6 = TextHelper.FieldSeparator() & ""
                                strExtra7 = TextHelper.FieldSeparator() & ""
                                strExtra8 = TextHelper.FieldSeparator() & ""
                            End If
                        ElseIf oRow("codeOf").ToString.ToUpper = "C" Then
                            ' C rows get every field from _salaryNoteHundredThirtyFourText to
                            ' _salaryNoteHundredFortySixText empty.
                            _salaryNoteHundredThirtyFourText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtyFiveText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtySixText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtySevenText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtyEightText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredThirtyNineText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFortyText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFortyOneText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFortyTwoText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFortyThreeText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFortyFourText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFortyFiveText = TextHelper.FieldSeparator() & ""
                            _salaryNoteHundredFortySixText = TextHelper.FieldSeparator() & ""
                            ' C rows get all eight extra fields empty whatever the version.
                            If CDbl(AppStartup.VersionText) >= 2010 Then
                                If CDbl(AppStartup.VersionText) >= 2023 Then
                                    strExtra1 = TextHelper.FieldSeparator() & ""
                                Else
                                    strExtra1 = TextHelper.FieldSeparator() & ""
                                End If
                                strExtra2 = TextHelper.FieldSeparator() & ""
                                strExtra3 = TextHelper.FieldSeparator() & ""
                                strExtra4 = TextHelper.FieldSeparator() & ""
                                strExtra5 = TextHelper.FieldSeparator() & ""
                                strExtra6 = TextHelper.FieldSeparator() & ""
                                strExtra7 = TextHelper.FieldSeparator() & ""
                                strExtra8 = TextHelper.FieldSeparator() & ""
                            End If
                        End If

                        ' The record is every field in fixed order, with ReplaceText applied twice
                        ' to the whole joined line, not field by field, to remove two
                        ' StringDecoder texts; those texts are removed from cell values too. A
                        ' line break then ends the record. At 2010 or above the eight extra fields
                        ' close the line.
                        If CDbl(AppStartup.VersionText) >= 2010 Then
                            sb.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue &
                                CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue &
                                AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                                _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText &
                                _salaryNoteHundredText & _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText &
                                _salaryNoteHundredFiveText & _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText &
                                _salaryNoteHundredTenText & _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText &
                                _salaryNoteHundredFifteenText & _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText &
                                _salaryNoteHundredTwentyText & _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText &
                                _salaryNoteHundredTwentyFiveText & _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText &
                                _salaryNoteHundredThirtyText & _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText &
                                _salaryNoteHundredThirtyFiveText & _salaryNoteHundredThirtySixText & _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText &
                                _salaryNoteHundredFortyText & _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText & _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText &
                                _salaryNoteHundredFortyFiveText & _salaryNoteHundredFortySixText &
                                strExtra1 & strExtra2 & strExtra3 & strExtra4 & strExtra5 & strExtra6 & strExtra7 & strExtra8, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        Else
                            sb.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue &
                                CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue &
                                AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                                _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText &
                                _salaryNoteHundredText & _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText &
                                _salaryNoteHundredFiveText & _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText &
                                _salaryNoteHundredTenText & _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText &
                                _salaryNoteHundredFifteenText & _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText &
                                _salaryNoteHundredTwentyText & _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText &
                                _salaryNoteHundredTwentyFiveText & _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText &
                                _salaryNoteHundredThirtyText & _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText &
                                _salaryNoteHundredThirtyFiveText & _salaryNoteHundredThirtySixText & _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText &
                                _salaryNoteHundredFortyText & _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText & _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText &
                                _salaryNoteHundredFortyFiveText & _salaryNoteHundredFortySixText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        End If

                        ' In this branch only E rows get detail lines. After each builder, intSrNo
                        ' is reloaded from LastSerial, so the next line and the next row are
                        ' numbered from LastSerial rather than from the value passed in. ReportTag
                        ' is passed with its trailing separator still attached.
                        If oRow("codeOf").ToString.ToUpper = "E" Then
                            sb.Append(BuildReportLine(intSrNo, Header, ReportTag, AppStartup.StatusText, oRow))
                            intSrNo = LastSerial
                            sb.Append(BuildReportText(intSrNo, Header, ReportTag, AppStartup.StatusText, oRow))
                            intSrNo = LastSerial
                        End If
                    Else
                        ' At 2012 or below, the record stops at _salaryNoteHundredThirtyFourText.
                        ' _salaryNoteNinetyEightText is cleared here, so the sum built above for E
                        ' rows is not written in this branch. _salaryNoteNinetyFiveText to
                        ' _salaryNoteNinetySevenText keep the values set above.
                        _salaryNoteNinetyEightText = TextHelper.FieldSeparator() & ""
                        _salaryNoteNinetyNineText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredOneText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwoText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredThreeText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredFourText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredFiveText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredSixText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredSevenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredEightText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredNineText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredElevenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwelveText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredThirteenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredFourteenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredFifteenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredSixteenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredSeventeenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredEighteenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredNineteenText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwentyText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwentyOneText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwentyTwoText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwentyThreeText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwentyFourText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwentyFiveText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwentySixText = TextHelper.FieldSeparator() & ""
                        If CDbl(AppStartup.VersionText) > 2013 Then
                            _salaryNoteHundredTwentySevenText = StringDecoder.ReadString(955) & TextHelper.FieldSeparator()
                        Else
                            _salaryNoteHundredTwentySevenText = TextHelper.FieldSeparator() & ""
                        End If
                        _salaryNoteHundredTwentyEightText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredTwentyNineText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredThirtyText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredThirtyOneText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredThirtyTwoText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredThirtyThreeText = TextHelper.FieldSeparator() & ""
                        _salaryNoteHundredThirtyFourText = ""
                        ' _salaryNoteHundredThirtyFourText is empty here and adds nothing, so the
                        ' record ends with the separator of the field before it. A line break ends
                        ' the record, so the detail text that follows starts on its own line.
                        sb.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue &
                            CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue &
                            AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                            _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText &
                            _salaryNoteHundredText & _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText &
                            _salaryNoteHundredFiveText & _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText &
                            _salaryNoteHundredTenText & _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText &
                            _salaryNoteHundredFifteenText & _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText &
                            _salaryNoteHundredTwentyText & _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText &
                            _salaryNoteHundredTwentyFiveText & _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText &
                            _salaryNoteHundredThirtyText & _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        ' Unlike the extended branch, both C and E rows get detail lines here. As
                        ' there, the serial is reloaded from LastSerial after each builder, so the
                        ' next record continues from the builders' last number.
                        sb.Append(BuildReportLine(intSrNo, Header, ReportTag, AppStartup.StatusText, oRow))
                        intSrNo = LastSerial
                        sb.Append(BuildReportText(intSrNo, Header, ReportTag, AppStartup.StatusText, oRow))
                        intSrNo = LastSerial
                    End If

                    ' boolCreated is a form-level flag that this method only ever sets to True.
                    ' Every row that gets this far has a code of C or E, so the first one sets it.
                    ' Nothing here clears it.
                    If Not boolCreated Then
                        If oRow("codeOf").ToString.ToUpper <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If
                End If
            Next
            ' When no row matches the filter, the result is an empty string and intSrNo comes back
            ' unchanged.
            BuildReport = sb.ToString
        Catch ex As Exception
            ' Shows the serial of the record being built, or the last one taken from LastSerial,
            ' before the error text. The function then returns Nothing.
            MsgBox(intSrNo)
            MsgBox(ex.Message.ToString)
        End Try
    End Function
End Class
