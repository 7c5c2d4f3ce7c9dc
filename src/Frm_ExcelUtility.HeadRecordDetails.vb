Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Layout
Imports DevExpress.Office
Imports DevExpress.XtraSpreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the detail lines for every row whose head is ReadString(34671) or ReadString(34644).
    ''' iSrNo is a running serial shared with the caller. On return it holds the last serial used,
    ''' including any records added by BuildReportText and BuildReportText3. Other rows are skipped
    ''' and use no serial.
    ''' </summary>
    Private Function BuildReportText2(ByRef iSrNo As Double, ByVal strRAR As String) As String

        ' Collects every emitted line. It is returned only once the loop has finished.
        Dim strSQL As New System.Text.StringBuilder
        Dim fs As New Scripting.FileSystemObject
        ' Holds a From or To date after CDate has parsed it and ReadString(83842) has formatted
        ' it, and before the three ReplaceText passes remove their substrings. The same variable
        ' is reused for both dates of a row.
        Dim strSource As String = ""
        ' strDestn does the same job for the dates of fields 128 and 129. Those dates are parsed
        ' only when field 126 starts with ReadString(958) and the row is of head 34644.
        Dim strDestn As String = ""
        Try
            ' An empty _rows array gives UBound = -1, so the loop body never runs and the result
            ' is an empty string.
            For i As Double = 0 To UBound(_rows)
                ' The head is compared exactly as stored, with no Trim and no change of case. A
                ' head with padding fails both tests, so the row is skipped without taking a
                ' serial. Because Or does not short-circuit, both ReadString calls run for every
                ' row, including rows that match the first one.
                If _rows(i).strTDSHead = StringDecoder.ReadString(34671) Or _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                    ' The serial is raised before the line is composed, so the first line gets the
                    ' incoming iSrNo + 1.
                    iSrNo = iSrNo + 1

                    If iSrNo = 275 Then
                        iSrNo = iSrNo
                    End If

                    ' The first three columns are the serial, a fixed ReadString(987) value and
                    ' the strRAR passed in. These are the same for both heads.
                    FirstValue = iSrNo & TextHelper.Separator()
                    ' Within one call, only the serial in the first column changes from line to
                    ' line. The second column repeats the fixed ReadString(987) text, and the
                    ' third repeats strRAR, which does not change during the call.
                    SecondValue = StringDecoder.ReadString(987) & TextHelper.Separator()
                    ' strRAR is copied into each main line as it is. The same value is also handed
                    ' to BuildReportText and BuildReportText3, so the extra records carry it too.
                    ThirdValue = strRAR & TextHelper.Separator()
                    ' The row index i is only a starting value. Every row that passes the head
                    ' test reaches one of the two branches below, and each branch replaces the
                    ' index with either the Factor counter or strSerialNo.
                    ReportTag = i & TextHelper.Separator()
                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' Factor is shared state and is not reset in this method, so its value
                        ' carries over from call to call. It is incremented before use, so the
                        ' first row of head 34644 gets Factor + 1.
                        Activation.RowCounter.Factor += 1
                        ' ReportTag keeps its trailing separator and is passed that way to
                        ' BuildReportText and BuildReportText3, so the extra records of this row
                        ' share its tag. For example, if Factor is 4 on entry, the next two rows
                        ' of head 34644 get tags 5 and 6, whatever rows of head 34671 lie between
                        ' them.
                        ReportTag = Activation.RowCounter.Factor & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        ' Rows of head 34671 carry their own number from strSerialNo instead of
                        ' the shared Factor counter.
                        ReportTag = _rows(i).strSerialNo & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        ' The fifth column holds the head value that matched. It is read again
                        ' from ReadString rather than copied from the row, but the text is the
                        ' same because the match above is exact.
                        FourthValue = StringDecoder.ReadString(34671) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        FourthValue = StringDecoder.ReadString(34644) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(29797) Then
                        FourthValue = StringDecoder.ReadString(29797) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(67057) Then
                        FourthValue = "" & TextHelper.Separator()
                    End If
                    ' NameValue is empty for both heads. strName goes into StatusValue further
                    ' down, not into this column.
                    NameValue = "" & TextHelper.Separator()
                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' Only head 34644 carries strPan. The other head leaves this column empty.
                        CodeValue = _rows(i).strPan & TextHelper.Separator()
                    Else
                        CodeValue = "" & TextHelper.Separator()
                    End If

                    ' TitleValue stays empty unless three things hold: the row is of head 34644,
                    ' its trimmed and upper-cased strPan equals one of three fixed ReadString
                    ' values, and strPanRefNo reads as a positive number.
                    If _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        TitleValue = "" & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' This test trims and upper-cases strPan, but CodeValue above writes
                        ' strPan untouched. A padded or lower-case value can therefore pass here
                        ' while the code column keeps it exactly as stored.
                        If UCase(Trim(_rows(i).strPan)) = StringDecoder.ReadString(34445) Or UCase(Trim(_rows(i).strPan)) = StringDecoder.ReadString(34487) Or UCase(Trim(_rows(i).strPan)) = StringDecoder.ReadString(34466) Then
                            ' Val reads only the leading numeric part. "0", a blank and a value
                            ' that starts with a letter all give 0 and leave the column empty.
                            ' "00123" gives 123 and passes.
                            If Val(Trim(_rows(i).strPanRefNo)) > 0 Then
                                ' The text passed on is the trimmed, upper-cased strPanRefNo, not
                                ' the Val result, so "00123" reaches FormatAmountToWidth with its
                                ' leading zeros and a width of 10.
                                TitleValue = AppStartup.FormatAmountToWidth(UCase(Trim(_rows(i).strPanRefNo)) & "", 10) & TextHelper.Separator()
                            Else
                                TitleValue = "" & TextHelper.Separator()
                            End If
                        Else
                            TitleValue = "" & TextHelper.Separator()
                        End If
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' strName goes through StripDisallowedChars, as do the text fields 108 to
                        ' 125 and flag 116 below. strPan, strCategory, strNote105Text,
                        ' strNote127Text and flags 106 and 126 are written without it.
                        StatusValue = StripDisallowedChars(_rows(i).strName) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        StatusValue = "" & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' strCategory is written as stored, with no trim or formatting. Head 34671
                        ' leaves this column empty.
                        AmountValue = _rows(i).strCategory & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        AmountValue = "" & TextHelper.Separator()
                    End If

                    ' Clearing strSource here means that a row of head 34671, which skips the date
                    ' block, leaves it empty instead of holding the previous row's To date.
                    strSource = ""
                    ' This runs before the head-specific branch below and is skipped for head
                    ' 34671, whose dates are not used. Rows of head 34644 need From and To dates
                    ' that CDate can parse. A blank or bad date throws, and the Catch then
                    ' discards the whole text built so far.
                    If _rows(i).strTDSHead <> StringDecoder.ReadString(34671) Then
                        ' Trim removes surrounding spaces before CDate. CDate reads the text by
                        ' the current culture's date rules, so the same stored date text can parse
                        ' differently, or fail, on machines with different regional settings.
                        strSource = CDate(Trim(_rows(i).strFromDate)).ToString(StringDecoder.ReadString(83842)).ToString
                        ' The calls run from the inside out. ReadString(356) is removed first,
                        ' then ReadString(17030), then ReadString(21327), each from the result of
                        ' the step before. The same three-step chain is used on the dates of
                        ' fields 128 and 129.
                        CountValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strSource, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Separator()
                        strSource = ""
                        strSource = CDate(Trim(_rows(i).strToDate)).ToString(StringDecoder.ReadString(83842))
                        QuantityValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strSource, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' For head 34644 this parses and formats both dates a second time and
                        ' produces the same CountValue and QuantityValue as the block above. A
                        ' change to the date format or to the removal chain must be made in both
                        ' places.
                        strSource = CDate(Trim(_rows(i).strFromDate)).ToString(StringDecoder.ReadString(83842))
                        CountValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strSource, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Separator()
                        strSource = CDate(Trim(_rows(i).strToDate)).ToString(StringDecoder.ReadString(83842))
                        QuantityValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strSource, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        ' For head 34671 the date fields are left empty.
                        CountValue = "" & TextHelper.Separator()
                        QuantityValue = "" & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' As in the other amounts, Val turns a blank strPriceAmount into 0.00,
                        ' and "12abc" into 12.00.
                        PriceValue = FormatNumber(Val(_rows(i).strPriceAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        PriceValue = "" & TextHelper.Separator()
                    End If
                    ' TotalValue is an empty column for both heads. It keeps its place so that the
                    ' columns after it stay in position.
                    TotalValue = "" & TextHelper.Separator()

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' The tax column holds whatever CountFlagsInRow returns for row index i,
                        ' written without numeric formatting. Head 34671 leaves it empty.
                        TaxValue = CountFlagsInRow(i) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        TaxValue = "" & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' FormatNumber writes 2 decimals with a leading zero, no parentheses for
                        ' negative values and no digit grouping. 1234.5 is written as "1234.50",
                        ' 0.5 as "0.50" and -12 as "-12.00". A blank strSpacerAmount becomes
                        ' "0.00", not an empty column.
                        SpacerValue = FormatNumber(Val(_rows(i).strSpacerAmount), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        SpacerValue = "" & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' The score column uses the same two-decimal format as the spacer column.
                        ' The non-numeric tail of a value such as "45kg" is dropped by Val, which
                        ' gives "45.00".
                        ScoreValue = FormatNumber(Val(_rows(i).strScoreAmount), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        ScoreValue = "" & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' The same opting test, on ReadString(35730) from 2020 onward, also blanks
                        ' fields 137 and 141 and sets field 146. Keep all four places in step if
                        ' it changes.
                        If _rows(i).strOptingFlag.Trim.ToUpper = StringDecoder.ReadString(35730) And AppStartup.VersionText >= 2020 Then
                            ' When the opting test holds, the label column carries the fixed
                            ' ReadString(1013) text in place of an amount, and strLabelAmount is
                            ' ignored for that row.
                            LabelValue = StringDecoder.ReadString(1013) & TextHelper.Separator()
                        Else
                            ' Otherwise strLabelAmount is formatted to two decimals. The test
                            ' above also needs VersionText of 2020 or more, so rows of earlier
                            ' years always take this branch, whatever their opting flag says.
                            LabelValue = FormatNumber(Val(_rows(i).strLabelAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        End If
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        LabelValue = "" & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Or _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        ' The bonus column is filled for both heads. For head 34671 from 2013 it
                        ' is written twice, because the Min column below takes the same amount.
                        BonusValue = FormatNumber(Val(_rows(i).strBonusAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' For head 34644 the Min column is empty, while the bonus column above is
                        ' filled. Head 34671 uses the Min column as described below.
                        MinValue = "" & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        ' For head 34671, the Min column takes strBonusAmount from 2013 onward and
                        ' strMinAmount before that.
                        If AppStartup.VersionText > 2012 Then
                            ' For example, with VersionText at 2014 and strBonusAmount "300", both
                            ' the bonus column and this column read "300.00", whatever
                            ' strMinAmount holds.
                            MinValue = FormatNumber(Val(_rows(i).strBonusAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        Else
                            ' For 2012 and earlier, strMinAmount fills this column, so the bonus
                            ' and Min columns can hold different amounts.
                            MinValue = FormatNumber(Val(_rows(i).strMinAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        End If
                    End If

                    ' MaxValue is assigned only for head 34671, where it is empty. A row of head
                    ' 34644 gets no value here, so its line carries whatever the class-level
                    ' MaxValue already holds.
                    If _rows(i).strTDSHead <> StringDecoder.ReadString(34644) Then
                        If _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                            MaxValue = "" & TextHelper.Separator()
                        End If
                    End If

                    If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                        ' Head 34644 fills the six amounts from Average to Gross. Each is read
                        ' with Val and written with two decimals, so a blank source becomes "0.00"
                        ' rather than an empty column.
                        AverageValue = FormatNumber(Val(_rows(i).strAverageAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        MedianValue = FormatNumber(Val(_rows(i).strMedianAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        RateValue = FormatNumber(Val(_rows(i).strRateAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        DiscountValue = FormatNumber(Val(_rows(i).strDiscountAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        NetValue = FormatNumber(Val(_rows(i).strNetAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        GrossValue = FormatNumber(Val(_rows(i).strGrossAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        ' Field 95 follows the same Val and two-decimal rule, from
                        ' strNote95Amount.
                        _salaryNoteNinetyFiveText = FormatNumber(Val(_rows(i).strNote95Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        ' The source of field 96 switches with the year: strNote96Amount after
                        ' 2012, strNote96OldAmount up to 2012.
                        If AppStartup.VersionText > 2012 Then
                            ' VersionText 2013 and later read strNote96Amount. For example, 2012
                            ' still reads strNote96OldAmount.
                            _salaryNoteNinetySixText = FormatNumber(Val(_rows(i).strNote96Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        Else
                            _salaryNoteNinetySixText = FormatNumber(Val(_rows(i).strNote96OldAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        End If
                        ' Field 97 is a single amount in the same two-decimal format. Field 98
                        ' below sums three parts.
                        _salaryNoteNinetySevenText = FormatNumber(Val(_rows(i).strNote97Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                        ' Field 98 is the sum of three parts, each read through Val. For example,
                        ' "100", "" and "50.5" give 150.5, written as "150.50".
                        _salaryNoteNinetyEightText = FormatNumber(Val(Val(_rows(i).strNote98Amount1) + Val(_rows(i).strNote98Amount2) + Val(_rows(i).strNote98Amount3)) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                    ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                        ' Head 34671 writes empty values in the same ten positions, from Average
                        ' through field 98. Its line then keeps the same number of columns as a
                        ' line of head 34644.
                        AverageValue = "" & TextHelper.Separator()
                        MedianValue = "" & TextHelper.Separator()
                        RateValue = "" & TextHelper.Separator()
                        DiscountValue = "" & TextHelper.Separator()
                        NetValue = "" & TextHelper.Separator()
                        GrossValue = "" & TextHelper.Separator()
                        _salaryNoteNinetyFiveText = "" & TextHelper.Separator()
                        _salaryNoteNinetySixText = "" & TextHelper.Separator()
                        _salaryNoteNinetySevenText = "" & TextHelper.Separator()
                        _salaryNoteNinetyEightText = "" & TextHelper.Separator()
                    End If
                    ' Fields 99 and 100 are always empty in this layout.
                    _salaryNoteNinetyNineText = "" & TextHelper.Separator()
                    _salaryNoteHundredText = "" & TextHelper.Separator()

                    ' Only years after 2012 emit fields 101 onward. The Else branch below
                    ' produces the older layout.
                    If AppStartup.VersionText > 2012 Then
                        ' Fields 101 to 105 are filled for head 34644 and empty for head 34671.
                        ' This happens only in this newer layout. The older layout below blanks
                        ' them all.
                        If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                            ' Field 101 is the sum of three parts. The same parts are written
                            ' again, one by one, as fields 134 to 136. For example, 1000 + 250 + 0
                            ' is written as "1250.00" here and as "1000.00", "250.00" and "0.00"
                            ' there.
                            _salaryNoteHundredOneText = FormatNumber(Val(Val(_rows(i).strNote101Amount1) + Val(_rows(i).strNote101Amount2) + Val(_rows(i).strNote101Amount3)) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            ' Fields 102 to 104 are single amounts with two decimals. Unlike
                            ' fields 101 and 98, they are not sums.
                            _salaryNoteHundredTwoText = FormatNumber(Val(_rows(i).strNote102Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredThreeText = FormatNumber(Val(_rows(i).strNote103Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredFourText = FormatNumber(Val(_rows(i).strNote104Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            ' strNote105Text is written as stored. Unlike the text fields from 108
                            ' on, it is not passed through StripDisallowedChars.
                            _salaryNoteHundredFiveText = _rows(i).strNote105Text & TextHelper.Separator()
                        ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                            ' Head 34671 leaves fields 101 to 105 empty, each still followed by
                            ' its separator.
                            _salaryNoteHundredOneText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwoText = "" & TextHelper.Separator()
                            _salaryNoteHundredThreeText = "" & TextHelper.Separator()
                            _salaryNoteHundredFourText = "" & TextHelper.Separator()
                            _salaryNoteHundredFiveText = "" & TextHelper.Separator()
                        End If

                        ' Fields 106 to 126 come from the row only for years after 2015. Earlier
                        ' years blank them, except field 126, which is fixed for head 34644.
                        If AppStartup.VersionText > 2015 Then
                            If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                                ' strNote106Flag is written as stored, but the test below trims it
                                ' first. A padded flag can therefore pass the test while the
                                ' column keeps its padding.
                                _salaryNoteHundredSixText = _rows(i).strNote106Flag & TextHelper.Separator()
                                ' When flag 106 is ReadString(955), field 107 takes the fixed
                                ' ReadString(21330) instead of the number. Field 117 follows the
                                ' same rule on flag 116 below.
                                If Trim(_rows(i).strNote106Flag) = StringDecoder.ReadString(955) Then
                                    _salaryNoteHundredSevenText = StringDecoder.ReadString(21330) & TextHelper.Separator()
                                Else
                                    ' Val turns a blank or non-numeric Note107Value into 0. Unlike
                                    ' the amount columns it is not formatted to two decimals.
                                    _salaryNoteHundredSevenText = Val(_rows(i).Note107Value) & TextHelper.Separator()
                                End If
                                ' Fields 108 to 115 are text fields. Each goes through
                                ' StripDisallowedChars before its separator is added.
                                _salaryNoteHundredEightText = StripDisallowedChars(_rows(i).strNote108Text) & TextHelper.Separator()
                                _salaryNoteHundredNineText = StripDisallowedChars(_rows(i).strNote109Text) & TextHelper.Separator()
                                _salaryNoteHundredTenText = StripDisallowedChars(_rows(i).strNote110Text) & TextHelper.Separator()
                                _salaryNoteHundredElevenText = StripDisallowedChars(_rows(i).strNote111Text) & TextHelper.Separator()
                                _salaryNoteHundredTwelveText = StripDisallowedChars(_rows(i).strNote112Text) & TextHelper.Separator()
                                _salaryNoteHundredThirteenText = StripDisallowedChars(_rows(i).strNote113Text) & TextHelper.Separator()
                                _salaryNoteHundredFourteenText = StripDisallowedChars(_rows(i).strNote114Text) & TextHelper.Separator()
                                _salaryNoteHundredFifteenText = StripDisallowedChars(_rows(i).strNote115Text) & TextHelper.Separator()
                                ' Unlike flag 106, flag 116 is written after StripDisallowedChars.
                                ' The test on the next line still checks the raw flag, trimmed.
                                _salaryNoteHundredSixteenText = StripDisallowedChars(_rows(i).strNote116Flag) & TextHelper.Separator()
                                If Trim(_rows(i).strNote116Flag) = StringDecoder.ReadString(955) Then
                                    _salaryNoteHundredSeventeenText = StringDecoder.ReadString(21330) & TextHelper.Separator()
                                Else
                                    ' Note117Value is read with Val and written without
                                    ' formatting, as for field 107. "12.50" is written as "12.5",
                                    ' and a blank becomes "0".
                                    _salaryNoteHundredSeventeenText = Val(_rows(i).Note117Value) & TextHelper.Separator()
                                End If
                                ' Fields 118 to 125 are cleaned text, handled like fields 108 to
                                ' 115.
                                _salaryNoteHundredEighteenText = StripDisallowedChars(_rows(i).strNote118Text) & TextHelper.Separator()
                                _salaryNoteHundredNineteenText = StripDisallowedChars(_rows(i).strNote119Text) & TextHelper.Separator()
                                _salaryNoteHundredTwentyText = StripDisallowedChars(_rows(i).strNote120Text) & TextHelper.Separator()
                                _salaryNoteHundredTwentyOneText = StripDisallowedChars(_rows(i).strNote121Text) & TextHelper.Separator()
                                _salaryNoteHundredTwentyTwoText = StripDisallowedChars(_rows(i).strNote122Text) & TextHelper.Separator()
                                _salaryNoteHundredTwentyThreeText = StripDisallowedChars(_rows(i).strNote123Text) & TextHelper.Separator()
                                _salaryNoteHundredTwentyFourText = StripDisallowedChars(_rows(i).strNote124Text) & TextHelper.Separator()
                                _salaryNoteHundredTwentyFiveText = StripDisallowedChars(_rows(i).strNote125Text) & TextHelper.Separator()
                                ' strNote126Flag is written as stored. Its first character,
                                ' upper-cased but not trimmed, later decides whether fields 127 to
                                ' 133 are filled, so a leading space counts as that first
                                ' character.
                                _salaryNoteHundredTwentySixText = _rows(i).strNote126Flag & TextHelper.Separator()
                            ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                                ' Head 34671 fills fields 106 to 126 with empty values only, each
                                ' still followed by its separator.
                                _salaryNoteHundredSixText = "" & TextHelper.Separator()
                                _salaryNoteHundredSevenText = "" & TextHelper.Separator()
                                _salaryNoteHundredEightText = "" & TextHelper.Separator()
                                _salaryNoteHundredNineText = "" & TextHelper.Separator()
                                _salaryNoteHundredTenText = "" & TextHelper.Separator()
                                _salaryNoteHundredElevenText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwelveText = "" & TextHelper.Separator()
                                _salaryNoteHundredThirteenText = "" & TextHelper.Separator()
                                _salaryNoteHundredFourteenText = "" & TextHelper.Separator()
                                _salaryNoteHundredFifteenText = "" & TextHelper.Separator()
                                _salaryNoteHundredSixteenText = "" & TextHelper.Separator()
                                _salaryNoteHundredSeventeenText = "" & TextHelper.Separator()
                                _salaryNoteHundredEighteenText = "" & TextHelper.Separator()
                                _salaryNoteHundredNineteenText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentyText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentyOneText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentyTwoText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentyThreeText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentyFourText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentyFiveText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentySixText = "" & TextHelper.Separator()
                            End If
                        Else
                            ' For VersionText from 2013 to 2015, fields 106 to 125 are empty for
                            ' both heads. Only field 126 is decided separately below.
                            _salaryNoteHundredSixText = "" & TextHelper.Separator()
                            _salaryNoteHundredSevenText = "" & TextHelper.Separator()
                            _salaryNoteHundredEightText = "" & TextHelper.Separator()
                            _salaryNoteHundredNineText = "" & TextHelper.Separator()
                            _salaryNoteHundredTenText = "" & TextHelper.Separator()
                            _salaryNoteHundredElevenText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwelveText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirteenText = "" & TextHelper.Separator()
                            _salaryNoteHundredFourteenText = "" & TextHelper.Separator()
                            _salaryNoteHundredFifteenText = "" & TextHelper.Separator()
                            _salaryNoteHundredSixteenText = "" & TextHelper.Separator()
                            _salaryNoteHundredSeventeenText = "" & TextHelper.Separator()
                            _salaryNoteHundredEighteenText = "" & TextHelper.Separator()
                            _salaryNoteHundredNineteenText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwentyText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwentyOneText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwentyTwoText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwentyThreeText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwentyFourText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwentyFiveText = "" & TextHelper.Separator()
                            ' In this branch, head 34644 gets ReadString(955) as field 126 and
                            ' head 34671 gets an empty field. That value then feeds the
                            ' first-character test that controls fields 127 to 133.
                            If AppStartup.VersionText > 2012 Then
                                If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                                    _salaryNoteHundredTwentySixText = StringDecoder.ReadString(955) & TextHelper.Separator()
                                Else
                                    _salaryNoteHundredTwentySixText = "" & TextHelper.Separator()
                                End If
                            Else
                                _salaryNoteHundredTwentySixText = "" & TextHelper.Separator()
                            End If
                        End If

                        If AppStartup.VersionText >= 2013 Then
                            ' Fields 127 to 133 depend on the first character of the 126 field
                            ' built above, separator included. If 126 is empty that first
                            ' character is the separator. These fields are class-level, so moving
                            ' this block above the 126 assignment would test the previous row's
                            ' value.
                            If UCase(Microsoft.VisualBasic.Left(_salaryNoteHundredTwentySixText, 1)) = StringDecoder.ReadString(958) Then
                                ' Even when the first character matches, only head 34644 fills
                                ' fields 127 to 133. Head 34671 gets seven empty columns.
                                If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                                    ' strNote127Text is written as stored, without
                                    ' StripDisallowedChars.
                                    _salaryNoteHundredTwentySevenText = _rows(i).strNote127Text & TextHelper.Separator()
                                    ' When field 126 starts with ReadString(958), the dates for
                                    ' 128 and 129 must parse. A blank date throws here.
                                    strDestn = CDate(Trim(_rows(i).strNote128Date)).ToString(StringDecoder.ReadString(83842))
                                    ' Fields 128 and 129 use the same date format and the same
                                    ' three removals as the From and To dates, so any change to
                                    ' that chain must be made here too.
                                    _salaryNoteHundredTwentyEightText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDestn, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Separator()
                                    strDestn = CDate(Trim(_rows(i).strNote129Date)).ToString(StringDecoder.ReadString(83842))
                                    _salaryNoteHundredTwentyNineText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDestn, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Separator()
                                    ' Fields 130, 132 and 133 use two decimals. Only field 131
                                    ' uses four.
                                    _salaryNoteHundredThirtyText = FormatNumber(Val(_rows(i).strNote130Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                                    ' The rate keeps four decimals where the amounts keep two. For
                                    ' example, "7.5" becomes "7.5000".
                                    _salaryNoteHundredThirtyOneText = FormatNumber(Val(_rows(i).strNote131Rate) & "", 4, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                                    _salaryNoteHundredThirtyTwoText = FormatNumber(Val(_rows(i).strNote132Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                                    _salaryNoteHundredThirtyThreeText = FormatNumber(Val(_rows(i).strNote133Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                                Else
                                    ' Rows not of head 34644 get empty columns in positions 127 to
                                    ' 133.
                                    _salaryNoteHundredTwentySevenText = "" & TextHelper.Separator()
                                    _salaryNoteHundredTwentyEightText = "" & TextHelper.Separator()
                                    _salaryNoteHundredTwentyNineText = "" & TextHelper.Separator()
                                    _salaryNoteHundredThirtyText = "" & TextHelper.Separator()
                                    _salaryNoteHundredThirtyOneText = "" & TextHelper.Separator()
                                    _salaryNoteHundredThirtyTwoText = "" & TextHelper.Separator()
                                    _salaryNoteHundredThirtyThreeText = "" & TextHelper.Separator()
                                End If
                            Else
                                ' A row whose field 126 does not start with ReadString(958) gets
                                ' seven empty columns here. The column count does not depend on
                                ' that test.
                                _salaryNoteHundredTwentySevenText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentyEightText = "" & TextHelper.Separator()
                                _salaryNoteHundredTwentyNineText = "" & TextHelper.Separator()
                                _salaryNoteHundredThirtyText = "" & TextHelper.Separator()
                                _salaryNoteHundredThirtyOneText = "" & TextHelper.Separator()
                                _salaryNoteHundredThirtyTwoText = "" & TextHelper.Separator()
                                _salaryNoteHundredThirtyThreeText = "" & TextHelper.Separator()
                            End If
                        Else
                            _salaryNoteHundredTwentySevenText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwentyEightText = "" & TextHelper.Separator()
                            _salaryNoteHundredTwentyNineText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtyText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtyOneText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtyTwoText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtyThreeText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtyFourText = ""
                        End If

                        ' Fields 134 to 146 are filled only for head 34644. Head 34671 gets empty
                        ' columns in the same positions, so the column count matches.
                        If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                            ' Field 134 starts again from strNote101Amount1, so the three parts
                            ' summed into field 101 appear once more here, one per column.
                            _salaryNoteHundredThirtyFourText = FormatNumber(Val(_rows(i).strNote101Amount1) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredThirtyFiveText = FormatNumber(Val(_rows(i).strNote101Amount2) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredThirtySixText = FormatNumber(Val(_rows(i).strNote101Amount3) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            ' strOptingFlag must not be Nothing for rows of head 34644, because
                            ' .Trim on Nothing throws and aborts the build.
                            If _rows(i).strOptingFlag.Trim.ToUpper = StringDecoder.ReadString(35730) And AppStartup.VersionText >= 2020 Then
                                ' From 2020, a row whose opting flag is ReadString(35730) gets an
                                ' empty field 137 in place of strNote137Amount.
                                _salaryNoteHundredThirtySevenText = "" & TextHelper.Separator()
                            Else
                                _salaryNoteHundredThirtySevenText = FormatNumber(Val(_rows(i).strNote137Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            End If
                            ' Fields 138 to 140 are plain two-decimal amounts. The opting flag
                            ' does not affect them.
                            _salaryNoteHundredThirtyEightText = FormatNumber(Val(_rows(i).strNote138Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredThirtyNineText = FormatNumber(Val(_rows(i).strNote139Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredFortyText = FormatNumber(Val(_rows(i).strNote140Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            If _rows(i).strOptingFlag.Trim.ToUpper = StringDecoder.ReadString(35730) And AppStartup.VersionText >= 2020 Then
                                ' Field 141 follows the same opting rule as field 137 and the
                                ' label column.
                                _salaryNoteHundredFortyOneText = "" & TextHelper.Separator()
                            Else
                                _salaryNoteHundredFortyOneText = FormatNumber(Val(_rows(i).strNote141Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            End If
                            ' Fields 142 to 145 are plain two-decimal amounts, written for every
                            ' row of head 34644.
                            _salaryNoteHundredFortyTwoText = FormatNumber(Val(_rows(i).strNote142Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredFortyThreeText = FormatNumber(Val(_rows(i).strNote143Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredFortyFourText = FormatNumber(Val(_rows(i).strNote144Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            _salaryNoteHundredFortyFiveText = FormatNumber(Val(_rows(i).strNote145Amount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Separator()
                            ' Field 146 is set only from 2020 onward. It is ReadString(958) when
                            ' the opting flag is ReadString(35730), ReadString(955) when the flag
                            ' is ReadString(21832), and empty otherwise.
                            _salaryNoteHundredFortySixText = ""
                            ' The flag is trimmed and upper-cased before each comparison, so
                            ' padding in the stored flag does not change the result.
                            If _rows(i).strOptingFlag.Trim.ToUpper = StringDecoder.ReadString(35730) And AppStartup.VersionText >= 2020 Then
                                _salaryNoteHundredFortySixText = StringDecoder.ReadString(958) & TextHelper.Separator()
                            ElseIf _rows(i).strOptingFlag.Trim.ToUpper = StringDecoder.ReadString(21832) And AppStartup.VersionText >= 2020 Then
                                _salaryNoteHundredFortySixText = StringDecoder.ReadString(955) & TextHelper.Separator()
                            Else
                                ' Before 2020, or for any other flag value, field 146 is empty.
                                ' Because field 146 ends the newer layout, that line then ends
                                ' with a bare separator.
                                _salaryNoteHundredFortySixText = "" & TextHelper.Separator()
                            End If
                        ElseIf _rows(i).strTDSHead = StringDecoder.ReadString(34671) Then
                            ' Head 34671 gets empty columns from 134 to 146, so both heads produce
                            ' lines of the same width in the newer layout.
                            _salaryNoteHundredThirtyFourText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtyFiveText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtySixText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtySevenText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtyEightText = "" & TextHelper.Separator()
                            _salaryNoteHundredThirtyNineText = "" & TextHelper.Separator()
                            _salaryNoteHundredFortyText = "" & TextHelper.Separator()
                            _salaryNoteHundredFortyOneText = "" & TextHelper.Separator()
                            _salaryNoteHundredFortyTwoText = "" & TextHelper.Separator()
                            _salaryNoteHundredFortyThreeText = "" & TextHelper.Separator()
                            _salaryNoteHundredFortyFourText = "" & TextHelper.Separator()
                            _salaryNoteHundredFortyFiveText = "" & TextHelper.Separator()
                            _salaryNoteHundredFortySixText = "" & TextHelper.Separator()
                        End If

                        ' Column order is the order of this concatenation, and every field carries
                        ' its own trailing separator. Inserting or dropping a field shifts every
                        ' later column. The two ReplaceText calls strip their substrings from the
                        ' whole assembled line, including name and text fields, before the line
                        ' break is added.
                        strSQL.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue &
                            CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue &
                            MaxValue & AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                            _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText &
                            _salaryNoteHundredText & _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText & _salaryNoteHundredFiveText &
                            _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText & _salaryNoteHundredTenText &
                            _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText &
                            _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText &
                            _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText & _salaryNoteHundredTwentyFiveText &
                            _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText &
                            _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText & _salaryNoteHundredThirtyFiveText &
                            _salaryNoteHundredThirtySixText & _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText & _salaryNoteHundredFortyText &
                            _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText & _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText & _salaryNoteHundredFortyFiveText &
                            _salaryNoteHundredFortySixText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & System.Environment.NewLine)

                        ' In the newer layout, only rows of head 34644 are followed by extra
                        ' records. A row of head 34671 contributes just its main line.
                        If _rows(i).strTDSHead = StringDecoder.ReadString(34644) Then
                            ' The extra detail records go right after the main line,
                            ' BuildReportText first and then BuildReportText3. iSrNo is not kept
                            ' after each call. It is reloaded from LastSerial, so numbering
                            ' continues from whatever LastSerial holds when the call returns.
                            strSQL.Append(BuildReportText(iSrNo, strRAR, ReportTag, AppStartup.StatusText, i))
                            ' Because iSrNo is ByRef, each reload from LastSerial also updates the
                            ' caller's variable at once, not only when the loop ends.
                            iSrNo = LastSerial
                            strSQL.Append(BuildReportText3(iSrNo, strRAR, ReportTag, AppStartup.StatusText, i))
                            ' The next qualifying row then takes LastSerial + 1 at the top of the
                            ' loop. For example, if LastSerial is 12 here, the next main line is
                            ' numbered 13.
                            iSrNo = LastSerial
                        End If
                    Else
                        ' The older layout blanks field 98 and everything after it, overwriting
                        ' the sum computed above. It ends at field 134, which has no trailing
                        ' separator.
                        _salaryNoteNinetyEightText = "" & TextHelper.Separator()
                        ' The older layout sets fields 99 to 126 to empty for both heads. This
                        ' overwrites whatever the shared fields held from an earlier row or from
                        ' the code above.
                        _salaryNoteNinetyNineText = "" & TextHelper.Separator()
                        _salaryNoteHundredText = "" & TextHelper.Separator()
                        _salaryNoteHundredOneText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwoText = "" & TextHelper.Separator()
                        _salaryNoteHundredThreeText = "" & TextHelper.Separator()
                        _salaryNoteHundredFourText = "" & TextHelper.Separator()
                        _salaryNoteHundredFiveText = "" & TextHelper.Separator()
                        _salaryNoteHundredSixText = "" & TextHelper.Separator()
                        _salaryNoteHundredSevenText = "" & TextHelper.Separator()
                        _salaryNoteHundredEightText = "" & TextHelper.Separator()
                        _salaryNoteHundredNineText = "" & TextHelper.Separator()
                        _salaryNoteHundredTenText = "" & TextHelper.Separator()
                        _salaryNoteHundredElevenText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwelveText = "" & TextHelper.Separator()
                        _salaryNoteHundredThirteenText = "" & TextHelper.Separator()
                        _salaryNoteHundredFourteenText = "" & TextHelper.Separator()
                        _salaryNoteHundredFifteenText = "" & TextHelper.Separator()
                        _salaryNoteHundredSixteenText = "" & TextHelper.Separator()
                        _salaryNoteHundredSeventeenText = "" & TextHelper.Separator()
                        _salaryNoteHundredEighteenText = "" & TextHelper.Separator()
                        _salaryNoteHundredNineteenText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwentyText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwentyOneText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwentyTwoText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwentyThreeText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwentyFourText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwentyFiveText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwentySixText = "" & TextHelper.Separator()
                        If AppStartup.VersionText > 2013 Then
                            _salaryNoteHundredTwentySevenText = StringDecoder.ReadString(955) & TextHelper.Separator()
                        Else
                            _salaryNoteHundredTwentySevenText = "" & TextHelper.Separator()
                        End If
                        ' Fields 128 to 133 are empty in the older layout. Each still carries its
                        ' separator.
                        _salaryNoteHundredTwentyEightText = "" & TextHelper.Separator()
                        _salaryNoteHundredTwentyNineText = "" & TextHelper.Separator()
                        _salaryNoteHundredThirtyText = "" & TextHelper.Separator()
                        _salaryNoteHundredThirtyOneText = "" & TextHelper.Separator()
                        _salaryNoteHundredThirtyTwoText = "" & TextHelper.Separator()
                        _salaryNoteHundredThirtyThreeText = "" & TextHelper.Separator()
                        ' Field 134 is empty and has no separator, so the older line ends right
                        ' after the separator of field 133.
                        _salaryNoteHundredThirtyFourText = ""

                        ' The older line stops at field 134. Fields 135 to 146 are not part of it,
                        ' so it has fewer columns than a line built for years after 2012.
                        strSQL.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue &
                            CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue &
                            MaxValue & AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                            _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText &
                            _salaryNoteHundredText & _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText & _salaryNoteHundredFiveText &
                            _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText & _salaryNoteHundredTenText &
                            _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText &
                            _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText &
                            _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText & _salaryNoteHundredTwentyFiveText &
                            _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText &
                            _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & System.Environment.NewLine)
                        ' Up to 2012 both heads get the extra detail records. From 2013 only head
                        ' 34644 gets them.
                        strSQL.Append(BuildReportText(iSrNo, strRAR, ReportTag, AppStartup.StatusText, i))
                        ' As in the newer layout, numbering continues from LastSerial after each
                        ' helper. The next main line or extra record starts from that value.
                        iSrNo = LastSerial
                        strSQL.Append(BuildReportText3(iSrNo, strRAR, ReportTag, AppStartup.StatusText, i))
                        iSrNo = LastSerial
                    End If

                    ' boolCreated is latched. Once True, the check is skipped for the rest of the
                    ' run and the flag stays True.
                    If Not boolCreated Then
                        If _rows(i).strTDSHead <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If

                End If
            Next

            ' The result is assigned only here. An exception anywhere in the loop leaves the
            ' function returning Nothing, not the partial text.
            BuildReportText2 = strSQL.ToString


        Catch ex As Exception
            ' The first box shows the serial reached when the failure occurred, so the offending
            ' row can be located. The second box shows the error message.
            MsgBox(iSrNo)
            ' After the two message boxes the loop is over, and rows after the failing one are not
            ' processed. Changes made so far remain: the caller's iSrNo holds the serial of the
            ' failing row, and Factor keeps every increment made before the failure.
            MsgBox(ex.Message.ToString)
        End Try
    End Function

End Class
