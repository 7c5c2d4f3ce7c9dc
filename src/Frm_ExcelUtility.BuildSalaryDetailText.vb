' Turns the loaded rows in _rows into one block of text, one employee record line per row plus
' whatever the helper builders add after each line. For each row, values are written into fields
' declared outside this method, each ending with TextHelper.FCh(). They are then joined in a fixed
' order, passed through two ReplaceText calls and ended with a newline. The Tdsby26q argument,
' compared against 2012, 2013 and 2015, decides which groups of fields get row data and which stay
' blank. A running serial starts at ack and passes through each helper call and back through
' LastSerial, so the call order fixes the numbering.
Imports System.Text
Imports Scripting
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

#Region "Common Function"

    ''' <summary>
    ''' Builds the text for rows 1 to RecordIndex and returns it. ack is the serial for the first
    ''' employee line and keeps growing through the loop. tanNo and fvu are only passed on to the
    ''' helper builders. Tdsby26q selects the field layout. If RecordIndex is below 1 the loop body
    ''' never runs and an empty string is returned.
    ''' </summary>
    Private Function BuildSalaryDetailText(ByVal ack As Double, _
                               ByVal tanNo As String, _
                               ByVal fvu As String, _
                               ByVal Tdsby26q As Double) As String

        ' A Double because it is passed on to the helpers as is. Each use as an index into _rows
        ' goes through CInt, so _rows is read from position 1 upward.
        Dim intRow As Double


        ' Collects every record line and every helper output in loop order. Nothing is written
        ' anywhere until the caller receives the returned string.
        Dim mBuilder As New StringBuilder()
        Dim mFs As Object
        mFs = New FileSystemObject
        ' Reused for both the period start and period end dates of each row, so it only holds the
        ' last formatted date.
        Dim strDate As String = ""



        For intRow = 1 To RecordIndex

            ' The current serial is the first field of the line. It changes per row because ack is
            ' reloaded and incremented at the end of each pass.
            FirstValue = ack & TextHelper.FCh()
            ' These constant fields are declared outside this method, so any other method of the
            ' form that reads them sees the values of the last row built.
            SecondValue = StringDecoder.ReadString(987) & TextHelper.FCh()
            ThirdValue = StringDecoder.ReadString(45674) & TextHelper.FCh()
            ' The row position becomes a field of the line and is also handed to the helpers as
            ' ReportTag. It already carries the trailing TextHelper.FCh() when passed on.
            ReportTag = intRow & TextHelper.FCh()
            FourthValue = StringDecoder.ReadString(34644) & TextHelper.FCh()
            ' Left empty but still followed by TextHelper.FCh(), so the field count of the line
            ' does not change.
            NameValue = "" & TextHelper.FCh()
            CodeValue = _rows(CInt(intRow)).Pan & TextHelper.FCh()

            ' The reference number is only used when the trimmed, upper-cased PAN text equals one
            ' of three decoded values. Every other PAN leaves the field empty.
            If UCase(Trim(_rows(CInt(intRow)).Pan)) = StringDecoder.ReadString(34445) Or UCase(Trim(_rows(CInt(intRow)).Pan)) = StringDecoder.ReadString(34487) Or UCase(Trim(_rows(CInt(intRow)).Pan)) = StringDecoder.ReadString(34466) Then
                ' Val reads only a leading number, so a reference such as "ABC" gives 0 and leaves
                ' the field empty, while "123" gives 123 and is kept.
                If Val(Trim(_rows(CInt(intRow)).PanRefNo)) > 0 Then
                    ' The upper-cased reference text is handed to AppStartup.FormatAmountToWidth
                    ' with a width of 10.
                    TitleValue = AppStartup.FormatAmountToWidth(UCase(Trim(_rows(CInt(intRow)).PanRefNo)) & "", 10) & TextHelper.FCh()
                Else
                    TitleValue = "" & TextHelper.FCh()
                End If
            Else
                TitleValue = "" & TextHelper.FCh()
            End If

            ' Name and category are copied as they are, with no trimming or formatting.
            StatusValue = _rows(CInt(intRow)).EmployeeName & TextHelper.FCh()
            AmountValue = _rows(CInt(intRow)).Category & TextHelper.FCh()

            ' CDate raises an error if the trimmed DateFrom text is not a valid date, which stops
            ' the whole build. The date is formatted with a decoded pattern and then passed
            ' through three ReplaceText calls with an empty replacement.
            Dim dtValue As Date = CDate(Trim(_rows(CInt(intRow)).DateFrom))
            strDate = dtValue.ToString(StringDecoder.ReadString(83842))
            CountValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FCh()

            ' The period end date goes through the same conversion as the start date, so both must
            ' hold valid dates.
            dtValue = CDate(Trim(_rows(CInt(intRow)).DateTo))
            strDate = dtValue.ToString(StringDecoder.ReadString(83842))
            QuantityValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FCh()

            ' TotalSalary goes to FormatNumber without Val, so its text has to convert to a number
            ' directly. The arguments give two decimals, a leading zero, no parentheses for
            ' negatives and no digit grouping, for example 12345.6 becomes "12345.60".
            PriceValue = FormatNumber(_rows(CInt(intRow)).TotalSalary & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            TotalValue = "" & TextHelper.FCh()
            ' The count comes from CountFlagsInRow for the same row index, and its result is
            ' appended unformatted.
            TaxValue = CountFlagsInRow(intRow) & TextHelper.FCh()
            ' Each amount goes through Val before formatting, so a blank or non-numeric cell
            ' becomes "0.00" instead of raising an error. For example "4500.257" becomes
            ' "4500.26".
            SpacerValue = FormatNumber(Val(_rows(CInt(intRow)).Section16Total), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            ScoreValue = FormatNumber(Val(_rows(CInt(intRow)).SalaryIncome), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            LabelValue = FormatNumber(Val(_rows(CInt(intRow)).OtherIncome) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            BonusValue = FormatNumber(Val(_rows(CInt(intRow)).GrossTotalIncome) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            MinValue = "" & TextHelper.FCh()
            AverageValue = FormatNumber(Val(_rows(CInt(intRow)).ChapterVIATotal) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            MedianValue = FormatNumber(Val(_rows(CInt(intRow)).TaxableIncome) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            RateValue = FormatNumber(Val(_rows(CInt(intRow)).IncomeTax) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            DiscountValue = FormatNumber(Val(_rows(CInt(intRow)).Surcharge) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            NetValue = FormatNumber(Val(_rows(CInt(intRow)).EducationCess) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            GrossValue = FormatNumber(Val(_rows(CInt(intRow)).Relief89) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            _salaryNoteNinetyFiveText = FormatNumber(Val(_rows(CInt(intRow)).NetTaxPayable) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()


            ' Above 2012 the current employer's TDS is written, otherwise the total TDS. For
            ' example 2013 takes CurrentEmployerTds and 2012 takes TotalTds.
            If Tdsby26q > 2012 Then
                _salaryNoteNinetySixText = FormatNumber(Val(_rows(CInt(intRow)).CurrentEmployerTds) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            Else
                _salaryNoteNinetySixText = FormatNumber(Val(_rows(CInt(intRow)).TotalTds) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
            End If
            ' The previous employer's TDS is written whatever Tdsby26q is.
            _salaryNoteNinetySevenText = FormatNumber(Val(_rows(CInt(intRow)).PreviousEmployerTds) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()


            ' Above 2012 the line gets the longer layout with the TDS, shortfall, rent, interest,
            ' fund and exemption fields. It is then followed by report and summary text.
            If Tdsby26q > 2012 Then
                ' The three TDS amounts are each read with Val and added before formatting. For
                ' example "100", "" and "50.5" give 150.5, written as "150.50".
                _salaryNoteNinetyEightText = FormatNumber(Val(Val(_rows(CInt(intRow)).TdsAmount1) + Val(_rows(CInt(intRow)).TdsAmount2) + Val(_rows(CInt(intRow)).TdsAmount3)) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                ' These two fields stay empty in this layout but keep their separators.
                _salaryNoteNinetyNineText = "" & TextHelper.FCh()
                _salaryNoteHundredText = "" & TextHelper.FCh()
                ' The three shortfall amounts are summed the same way. Each is also written on its
                ' own further along the line.
                _salaryNoteHundredOneText = FormatNumber(Val(Val(_rows(CInt(intRow)).ShortfallAmount1) + Val(_rows(CInt(intRow)).ShortfallAmount2) + Val(_rows(CInt(intRow)).ShortfallAmount3)) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredTwoText = FormatNumber(Val(_rows(CInt(intRow)).HigherRateTax) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredThreeText = FormatNumber(Val(_rows(CInt(intRow)).HigherRateAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredFourText = FormatNumber(Val(_rows(CInt(intRow)).AdjustmentAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                ' The flag text is copied as it is.
                _salaryNoteHundredFiveText = _rows(CInt(intRow)).HigherRateFlag & TextHelper.FCh()

                ' Rent, landlord, interest, lender and superannuation values are only taken from
                ' the row above 2015. Otherwise they are blanked further down.
                If Tdsby26q > 2015 Then
                    _salaryNoteHundredSixText = _rows(CInt(intRow)).RentFlag & TextHelper.FCh()
                    ' When the trimmed RentFlag equals the decoded marker, a fixed decoded value
                    ' replaces the rent amount.
                    If Trim(_rows(CInt(intRow)).RentFlag) = StringDecoder.ReadString(955) Then
                        _salaryNoteHundredSevenText = StringDecoder.ReadString(21330) & TextHelper.FCh()
                    Else
                        ' Val is applied without FormatNumber here, so the number keeps its
                        ' default text form. For example "1500.50" is written as "1500.5".
                        _salaryNoteHundredSevenText = Val(_rows(CInt(intRow)).RentValue) & TextHelper.FCh()
                    End If
                    ' Up to four landlord PAN and name pairs are copied as they are, and empty
                    ' cells give empty fields.
                    _salaryNoteHundredEightText = _rows(CInt(intRow)).LandlordPan1 & TextHelper.FCh()
                    _salaryNoteHundredNineText = _rows(CInt(intRow)).LandlordName1 & TextHelper.FCh()
                    _salaryNoteHundredTenText = _rows(CInt(intRow)).LandlordPan2 & TextHelper.FCh()
                    _salaryNoteHundredElevenText = _rows(CInt(intRow)).LandlordName2 & TextHelper.FCh()
                    _salaryNoteHundredTwelveText = _rows(CInt(intRow)).LandlordPan3 & TextHelper.FCh()
                    _salaryNoteHundredThirteenText = _rows(CInt(intRow)).LandlordName3 & TextHelper.FCh()
                    _salaryNoteHundredFourteenText = _rows(CInt(intRow)).LandlordPan4 & TextHelper.FCh()
                    _salaryNoteHundredFifteenText = _rows(CInt(intRow)).LandlordName4 & TextHelper.FCh()
                    _salaryNoteHundredSixteenText = _rows(CInt(intRow)).InterestFlag & TextHelper.FCh()
                    ' Same marker rule as for rent: a matching InterestFlag writes the fixed
                    ' decoded value, otherwise the unformatted Val of InterestValue.
                    If Trim(_rows(CInt(intRow)).InterestFlag) = StringDecoder.ReadString(955) Then
                        _salaryNoteHundredSeventeenText = StringDecoder.ReadString(21330) & TextHelper.FCh()
                    Else
                        _salaryNoteHundredSeventeenText = Val(_rows(CInt(intRow)).InterestValue) & TextHelper.FCh()
                    End If
                    _salaryNoteHundredEighteenText = _rows(CInt(intRow)).LenderPan1 & TextHelper.FCh()
                    _salaryNoteHundredNineteenText = _rows(CInt(intRow)).LenderName1 & TextHelper.FCh()
                    _salaryNoteHundredTwentyText = _rows(CInt(intRow)).LenderPan2 & TextHelper.FCh()
                    _salaryNoteHundredTwentyOneText = _rows(CInt(intRow)).LenderName2 & TextHelper.FCh()
                    _salaryNoteHundredTwentyTwoText = _rows(CInt(intRow)).LenderPan3 & TextHelper.FCh()
                    _salaryNoteHundredTwentyThreeText = _rows(CInt(intRow)).LenderName3 & TextHelper.FCh()
                    _salaryNoteHundredTwentyFourText = _rows(CInt(intRow)).LenderPan4 & TextHelper.FCh()
                    _salaryNoteHundredTwentyFiveText = _rows(CInt(intRow)).LenderName4 & TextHelper.FCh()
                    ' This flag is what the fund check below reads, through its first character.
                    _salaryNoteHundredTwentySixText = _rows(CInt(intRow)).SuperannuationFlag & TextHelper.FCh()
                Else
                    ' At 2015 or below, all rent, landlord, interest and lender fields are empty.
                    _salaryNoteHundredSixText = "" & TextHelper.FCh()
                    _salaryNoteHundredSevenText = "" & TextHelper.FCh()
                    _salaryNoteHundredEightText = "" & TextHelper.FCh()
                    _salaryNoteHundredNineText = "" & TextHelper.FCh()
                    _salaryNoteHundredTenText = "" & TextHelper.FCh()
                    _salaryNoteHundredElevenText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwelveText = "" & TextHelper.FCh()
                    _salaryNoteHundredThirteenText = "" & TextHelper.FCh()
                    _salaryNoteHundredFourteenText = "" & TextHelper.FCh()
                    _salaryNoteHundredFifteenText = "" & TextHelper.FCh()
                    _salaryNoteHundredSixteenText = "" & TextHelper.FCh()
                    _salaryNoteHundredSeventeenText = "" & TextHelper.FCh()
                    _salaryNoteHundredEighteenText = "" & TextHelper.FCh()
                    _salaryNoteHundredNineteenText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwentyText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwentyOneText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwentyTwoText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwentyThreeText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwentyFourText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwentyFiveText = "" & TextHelper.FCh()
                    ' A decoded default stands in for the superannuation flag, so the fund check
                    ' below still has a value to compare.
                    _salaryNoteHundredTwentySixText = StringDecoder.ReadString(955) & TextHelper.FCh()
                End If

                ' The fund details are only filled when Tdsby26q is at least 2013 and the flag
                ' field starts with the decoded letter.
                If Tdsby26q >= 2013 Then
                    ' Only the first character of the flag field is compared, after upper-casing.
                    ' Since the field ends with TextHelper.FCh(), an empty flag gives that
                    ' character instead.
                    If UCase(Strings.Left(_salaryNoteHundredTwentySixText, 1)) = StringDecoder.ReadString(958) Then
                        _salaryNoteHundredTwentySevenText = _rows(CInt(intRow)).FundName & TextHelper.FCh()
                        ' The fund start and end dates use the same CDate, pattern and
                        ' three-replacement conversion as the employment period, so they must hold
                        ' valid dates when this branch runs.
                        _salaryNoteHundredTwentyEightText = "" & AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Format(CDate(Trim(_rows(CInt(intRow)).FundDateFrom)), StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FCh()
                        _salaryNoteHundredTwentyNineText = "" & AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Format(CDate(Trim(_rows(CInt(intRow)).FundDateTo)), StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FCh()
                        _salaryNoteHundredThirtyText = FormatNumber(Val(_rows(CInt(intRow)).FundRepaidAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                        ' The average rate is the only field kept to four decimals, for example
                        ' "8.5" becomes "8.5000".
                        _salaryNoteHundredThirtyOneText = FormatNumber(Val(_rows(CInt(intRow)).FundAverageRate) & "", 4, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                        _salaryNoteHundredThirtyTwoText = FormatNumber(Val(_rows(CInt(intRow)).FundTaxDeducted) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                        _salaryNoteHundredThirtyThreeText = FormatNumber(Val(_rows(CInt(intRow)).FundGrossIncome) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                        _salaryNoteHundredThirtyFourText = ""
                    Else
                        ' When the flag does not match, the seven fund fields stay empty but keep
                        ' their separators.
                        _salaryNoteHundredTwentySevenText = "" & TextHelper.FCh()
                        _salaryNoteHundredTwentyEightText = "" & TextHelper.FCh()
                        _salaryNoteHundredTwentyNineText = "" & TextHelper.FCh()
                        _salaryNoteHundredThirtyText = "" & TextHelper.FCh()
                        _salaryNoteHundredThirtyOneText = "" & TextHelper.FCh()
                        _salaryNoteHundredThirtyTwoText = "" & TextHelper.FCh()
                        _salaryNoteHundredThirtyThreeText = "" & TextHelper.FCh()
                    End If
                Else
                    ' Below 2013 the fund fields are also blanked.
                    _salaryNoteHundredTwentySevenText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwentyEightText = "" & TextHelper.FCh()
                    _salaryNoteHundredTwentyNineText = "" & TextHelper.FCh()
                    _salaryNoteHundredThirtyText = "" & TextHelper.FCh()
                    _salaryNoteHundredThirtyOneText = "" & TextHelper.FCh()
                    _salaryNoteHundredThirtyTwoText = "" & TextHelper.FCh()
                    _salaryNoteHundredThirtyThreeText = "" & TextHelper.FCh()
                    _salaryNoteHundredThirtyFourText = ""
                End If

                ' The three shortfall amounts are written one by one after the fund block, each
                ' with two decimals.
                _salaryNoteHundredThirtyFourText = FormatNumber(Val(_rows(CInt(intRow)).ShortfallAmount1) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredThirtyFiveText = FormatNumber(Val(_rows(CInt(intRow)).ShortfallAmount2) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredThirtySixText = FormatNumber(Val(_rows(CInt(intRow)).ShortfallAmount3) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                ' Nine exemption amounts follow, each read with Val so that blank cells become
                ' "0.00".
                _salaryNoteHundredThirtySevenText = FormatNumber(Val(_rows(CInt(intRow)).Exemption1) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredThirtyEightText = FormatNumber(Val(_rows(CInt(intRow)).Exemption2) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredThirtyNineText = FormatNumber(Val(_rows(CInt(intRow)).Exemption3) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredFortyText = FormatNumber(Val(_rows(CInt(intRow)).Exemption4) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredFortyOneText = FormatNumber(Val(_rows(CInt(intRow)).Exemption5) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredFortyTwoText = FormatNumber(Val(_rows(CInt(intRow)).Exemption6) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredFortyThreeText = FormatNumber(Val(_rows(CInt(intRow)).Exemption7) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredFortyFourText = FormatNumber(Val(_rows(CInt(intRow)).Exemption8) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredFortyFiveText = FormatNumber(Val(_rows(CInt(intRow)).Exemption9) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.FCh()
                _salaryNoteHundredFortySixText = ""

                ' The join order here is the field order of the output line. The whole line passes
                ' through two ReplaceText calls with an empty replacement before the newline is
                ' added. MaxValue is not assigned in this method, so it carries whatever the field
                ' already holds.
                mBuilder.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue &
                                TitleValue & StatusValue & AmountValue & CountValue & QuantityValue & PriceValue & TotalValue &
                                TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue &
                                AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                                _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText &
                                _salaryNoteNinetyEightText & _salaryNoteNinetyNineText & _salaryNoteHundredText &
                                _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText &
                                _salaryNoteHundredFourText & _salaryNoteHundredFiveText & _salaryNoteHundredSixText &
                                _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText &
                                _salaryNoteHundredTenText & _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText &
                                _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText &
                                _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText &
                                _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText & _salaryNoteHundredTwentyOneText &
                                _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText &
                                _salaryNoteHundredTwentyFiveText & _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText &
                                _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText &
                                _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText &
                                _salaryNoteHundredThirtyFourText & _salaryNoteHundredThirtyFiveText & _salaryNoteHundredThirtySixText &
                                _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText &
                                _salaryNoteHundredFortyText & _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText &
                                _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText & _salaryNoteHundredFortyFiveText,
                                StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)

                ' Each helper call gets ack as reloaded from LastSerial after the previous
                ' call. Swapping or dropping a call changes the numbers every later call
                ' receives.
                mBuilder.Append(BuildReportText(ack, tanNo, ReportTag, fvu, intRow))
                ack = LastSerial
                mBuilder.Append(BuildSummaryText(ack, tanNo, ReportTag, fvu, intRow))
                ack = LastSerial

            Else
                ' The else branch is the layout for Tdsby26q of 2012 or below. The same fields are
                ' written empty so that values from an earlier row or call cannot leak into this
                ' line.
                _salaryNoteNinetyEightText = "" & TextHelper.FCh()
                _salaryNoteNinetyNineText = "" & TextHelper.FCh()
                _salaryNoteHundredText = "" & TextHelper.FCh()
                _salaryNoteHundredOneText = "" & TextHelper.FCh()
                _salaryNoteHundredTwoText = "" & TextHelper.FCh()
                _salaryNoteHundredThreeText = "" & TextHelper.FCh()
                _salaryNoteHundredFourText = "" & TextHelper.FCh()
                _salaryNoteHundredFiveText = "" & TextHelper.FCh()
                _salaryNoteHundredSixText = "" & TextHelper.FCh()
                _salaryNoteHundredSevenText = "" & TextHelper.FCh()
                _salaryNoteHundredEightText = "" & TextHelper.FCh()
                _salaryNoteHundredNineText = "" & TextHelper.FCh()
                _salaryNoteHundredTenText = "" & TextHelper.FCh()
                _salaryNoteHundredElevenText = "" & TextHelper.FCh()
                _salaryNoteHundredTwelveText = "" & TextHelper.FCh()
                _salaryNoteHundredThirteenText = "" & TextHelper.FCh()
                _salaryNoteHundredFourteenText = "" & TextHelper.FCh()
                _salaryNoteHundredFifteenText = "" & TextHelper.FCh()
                _salaryNoteHundredSixteenText = "" & TextHelper.FCh()
                _salaryNoteHundredSeventeenText = "" & TextHelper.FCh()
                _salaryNoteHundredEighteenText = "" & TextHelper.FCh()
                _salaryNoteHundredNineteenText = "" & TextHelper.FCh()
                _salaryNoteHundredTwentyText = "" & TextHelper.FCh()
                _salaryNoteHundredTwentyOneText = "" & TextHelper.FCh()
                _salaryNoteHundredTwentyTwoText = "" & TextHelper.FCh()
                _salaryNoteHundredTwentyThreeText = "" & TextHelper.FCh()
                _salaryNoteHundredTwentyFourText = "" & TextHelper.FCh()
                _salaryNoteHundredTwentyFiveText = "" & TextHelper.FCh()
                _salaryNoteHundredTwentySixText = "" & TextHelper.FCh()

                ' Chooses between a decoded default and an empty value for this field, depending
                ' on whether Tdsby26q is above 2013.
                If Tdsby26q > 2013 Then
                    _salaryNoteHundredTwentySevenText = StringDecoder.ReadString(955) & TextHelper.FCh()
                Else
                    _salaryNoteHundredTwentySevenText = "" & TextHelper.FCh()
                End If

                ' The fund fields stay empty. The last one gets no separator because it ends the
                ' shorter line.
                _salaryNoteHundredTwentyEightText = "" & TextHelper.FCh()
                _salaryNoteHundredTwentyNineText = "" & TextHelper.FCh()
                _salaryNoteHundredThirtyText = "" & TextHelper.FCh()
                _salaryNoteHundredThirtyOneText = "" & TextHelper.FCh()
                _salaryNoteHundredThirtyTwoText = "" & TextHelper.FCh()
                _salaryNoteHundredThirtyThreeText = "" & TextHelper.FCh()
                _salaryNoteHundredThirtyFourText = ""

                ' This shorter line stops after the fund block, without the separate shortfall and
                ' exemption fields. It is cleaned by the same two replacements.
                mBuilder.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue &
                                TitleValue & StatusValue & AmountValue & CountValue & QuantityValue & PriceValue & TotalValue &
                                TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue &
                                AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                                _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText &
                                _salaryNoteNinetyEightText & _salaryNoteNinetyNineText & _salaryNoteHundredText &
                                _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText &
                                _salaryNoteHundredFourText & _salaryNoteHundredFiveText & _salaryNoteHundredSixText &
                                _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText &
                                _salaryNoteHundredTenText & _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText &
                                _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText &
                                _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText &
                                _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText & _salaryNoteHundredTwentyOneText &
                                _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText &
                                _salaryNoteHundredTwentyFiveText & _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText &
                                _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText &
                                _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText &
                                _salaryNoteHundredThirtyFourText,
                                StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)

                ' Report text is appended first, and the serial is then reloaded from LastSerial,
                ' in the same order as the longer layout.
                mBuilder.Append(BuildReportText(ack, tanNo, ReportTag, fvu, intRow))
                ack = LastSerial
                ' Only the return value of BuildDetailLines is used, converted to Double as the
                ' next serial. Its text is not appended here, and the summary text then continues
                ' from that number.
                ack = CDbl(BuildDetailLines(ack, tanNo, ReportTag, fvu, intRow))
                mBuilder.Append(BuildSummaryText(ack, tanNo, ReportTag, fvu, intRow))
                ack = LastSerial
            End If

            ' Once a row with a non-empty RecordKey is found, boolCreated stays True for the rest
            ' of the loop. Since it lives outside this method, a True left from an earlier call is
            ' kept as well.
            If boolCreated = False Then
                If _rows(CInt(intRow)).RecordKey <> "" Then
                    boolCreated = True
                Else
                    boolCreated = False
                End If
            End If

            ' After the reload from LastSerial, the next employee line takes the following
            ' number. For example, if LastSerial ends at 7, the next row's line starts at 8.
            ack += 1
        Next


        ' Returns every record line and helper output in row order, or an empty string when no
        ' rows were processed.
        Return mBuilder.ToString()

    End Function

#End Region


End Class
