Option Explicit On
Imports WatiN.Core
Imports WatiN.Core.Interfaces
Imports WatiN.Core.Native
Imports WatiN.Core.Native.InternetExplorer
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Web
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility

#Region "BuildExcelReport"
    ''' <summary>
    ''' Builds one delimited line for each row whose Type1 matches ReadString(34671) or
    ''' ReadString(34644). After each 34644 line it appends the text from BuildReportText and
    ''' BuildDetailLines. lngCnt is the running record number: it is read on entry and left at the
    ''' last number used, so calls can be chained. On any exception a message is shown and the
    ''' function returns Nothing, not partial text. lngCnt and RowCounter.Factor keep the values
    ''' they had already reached.
    ''' </summary>
    Private Function BuildExcelReport(ByRef lngCnt As Double, ByVal Header As String) As String
        ' All record lines and their follow-on text build up here in row order, and each record
        ' line ends with Environment.NewLine. Nothing is handed back until the loop has finished.
        Dim sbuilder As New System.Text.StringBuilder()
        Dim fso As New Scripting.FileSystemObject
        ' strFileNM holds the formatted FromDate or ToDate text, and strPath the formatted
        ' Note128Date or Note129Date text, between the ToString call and the three strip passes.
        ' Each is reassigned before it is read, so neither carries a value from one row to the
        ' next.
        Dim strFileNM, strPath As String
        ' i is a Double, so the For loop steps by 1.0 through whole numbers. It indexes _rows,
        ' becomes the default ReportTag and is handed to CountFlagsInRow and both follow-on
        ' builders. For three rows the loop runs i = 0, 1, 2, since UBound returns the last index,
        ' 2.
        Dim i As Double
        strFileNM = ""
        strPath = ""
        ' One Try covers the whole loop and the final ToString. A throw from any row lands in the
        ' single Catch below, whether it comes from a CDate or CDbl conversion or from
        ' BuildReportText, BuildDetailLines or CountFlagsInRow.
        Try

            ' An empty array gives UBound -1, so the loop does not run and an empty string is
            ' returned. If _rows is Nothing, UBound throws and the Catch path returns Nothing.
            For i = 0 To UBound(_rows)
                ' Rows of any other Type1 produce no output and do not advance lngCnt, so they
                ' leave no gap in the numbering.
                If _rows(i).Type1 = StringDecoder.ReadString(34671) Or _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                    ' The number is taken before any field is built, so a row that later throws
                    ' has already consumed it.
                    lngCnt = lngCnt + 1
                    ' lngCnt is a Double but holds whole counts, so 7 is written as "7" followed
                    ' by the delimiter.
                    FirstValue = lngCnt & TextHelper.Delimiter()
                    ' Every record repeats the fixed ReadString(987) value and the Header passed
                    ' in.
                    SecondValue = StringDecoder.ReadString(987) & TextHelper.Delimiter()
                    ' Header is written as the third column of every record line and is passed
                    ' unchanged to BuildReportText and BuildDetailLines, so all text from one call
                    ' shares it.
                    ThirdValue = Header & TextHelper.Delimiter()
                    ' The zero-based row index is the starting tag, for example "3" plus the
                    ' delimiter for the fourth row. The type test that follows replaces it for
                    ' 34644 and 34671 rows.
                    ReportTag = i & TextHelper.Delimiter()
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' Factor lives outside this form and is never reset here, so 34644 records
                        ' keep counting up across rows and across calls. The same number reaches
                        ' the report and detail builders through ReportTag.
                        Activation.RowCounter.Factor = Activation.RowCounter.Factor + 1
                        ' For example, with Factor at 4 before this row, Factor becomes 5 and the
                        ' tag reads "5" plus the delimiter. The next 34644 row, in this call or a
                        ' later one, gets 6.
                        ReportTag = Activation.RowCounter.Factor & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        ' 34671 records carry the row's own SerialNo instead of a generated
                        ' number.
                        ReportTag = _rows(i).SerialNo & TextHelper.Delimiter()
                    End If
                    ' This column repeats the type value that matched, so each record line names
                    ' its own kind.
                    If _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        FourthValue = StringDecoder.ReadString(34671) & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        FourthValue = StringDecoder.ReadString(34644) & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(29797) Then
                        FourthValue = StringDecoder.ReadString(29797) & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(67057) Then
                        FourthValue = "" & TextHelper.Delimiter()
                    End If
                    ' This column is left empty on every record of either type, but its delimiter
                    ' keeps the later columns in place.
                    NameValue = "" & TextHelper.Delimiter()
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' Code is copied untrimmed for 34644 rows. The Title test below compares
                        ' the trimmed, upper-cased form, so spacing in Code can differ between
                        ' what is written and what is tested.
                        CodeValue = _rows(i).Code & TextHelper.Delimiter()
                    Else
                        CodeValue = "" & TextHelper.Delimiter()
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        TitleValue = "" & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' A Title value appears only on a 34644 row whose Code, after Trim and
                        ' UCase, equals one of three ReadString values. Leading or trailing spaces
                        ' and letter case in Code do not change the match, and any other Code
                        ' gives an empty column.
                        If UCase(Trim(_rows(i).Code)) = StringDecoder.ReadString(34445) Or UCase(Trim(_rows(i).Code)) = StringDecoder.ReadString(34487) Or UCase(Trim(_rows(i).Code)) = StringDecoder.ReadString(34466) Then
                            ' Val reads only the leading number of RefNo. "0", blank text or a
                            ' negative value give an empty Title, while text such as "12A" reads
                            ' as 12 and passes.
                            If Val(Trim(_rows(i).RefNo)) > 0 Then
                                ' The trimmed, upper-cased RefNo text, not the Val result, goes to
                                ' FormatAmountToWidth with width 10, so "12A" is passed on as
                                ' "12A".
                                TitleValue = AppStartup.FormatAmountToWidth(UCase(Trim(_rows(i).RefNo)) & "", 10) & TextHelper.Delimiter()
                            Else
                                TitleValue = "" & TextHelper.Delimiter()
                            End If
                        Else
                            TitleValue = "" & TextHelper.Delimiter()
                        End If
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' Status is trimmed with an instance method call, so a Status of Nothing
                        ' throws here and sends the build to the Catch path.
                        StatusValue = _rows(i).Status.Trim() & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        StatusValue = "" & TextHelper.Delimiter()
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' Amount is written as stored, without the two-decimal formatting used for
                        ' the other amounts.
                        AmountValue = _rows(i).Amount & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        AmountValue = "" & TextHelper.Delimiter()
                    End If
                    ' These dates are parsed only for 34644 rows; 34671 rows get blank fields
                    ' below, so their FromDate and ToDate are not converted. CDate
                    ' follows the current culture, so the same text can parse differently under
                    ' other date settings.
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' An empty or non-date FromDate makes CDate throw, which ends the build
                        ' through the Catch. Every 34644 row therefore needs a FromDate and a
                        ' ToDate that parse.
                        strFileNM = CDate(Trim(_rows(i).FromDate)).ToString(StringDecoder.ReadString(83842))
                        ' After formatting with the ReadString(83842) pattern, three strings are
                        ' stripped from the result in turn, and the field keeps only what is left.
                        CountValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strFileNM, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Delimiter()
                        ' ToDate goes through the same pattern and the same three strip passes
                        ' into QuantityValue, so both period columns have one shape.
                        strFileNM = CDate(Trim(_rows(i).ToDate)).ToString(StringDecoder.ReadString(83842))
                        QuantityValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strFileNM, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Delimiter()
                    End If
                    ' For 34644 rows the two period columns come from the same FromDate and ToDate
                    ' steps as above. 34671 rows get a blank pair here, so after this block both
                    ' fields are set for either type.
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        strFileNM = CDate(Trim(_rows(i).FromDate)).ToString(StringDecoder.ReadString(83842))
                        CountValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strFileNM, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Delimiter()
                        strFileNM = CDate(Trim(_rows(i).ToDate)).ToString(StringDecoder.ReadString(83842))
                        QuantityValue = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strFileNM, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        CountValue = "" & TextHelper.Delimiter()
                        QuantityValue = "" & TextHelper.Delimiter()
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' As in the amounts below, Val turns blank or non-numeric text into 0.00.
                        PriceValue = FormatNumber(Val(_rows(i).Price) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        PriceValue = "" & TextHelper.Delimiter()
                    End If
                    ' The fourteenth column is blank on every record.
                    TotalValue = "" & TextHelper.Delimiter()
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' CountFlagsInRow receives the row index, and its result is written in
                        ' default form with no two-decimal formatting. 34671 rows get an empty
                        ' column instead.
                        TaxValue = CountFlagsInRow(i) & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        TaxValue = "" & TextHelper.Delimiter()
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' Two decimals, leading zero kept, minus sign rather than parentheses, no
                        ' digit grouping; the decimal separator follows the current culture. For
                        ' example, 1234.5 gives "1234.50", 0.5 gives "0.50" and -3 gives "-3.00".
                        ' Val reads only up to the first character it cannot parse, so "1,234"
                        ' becomes 1 and "abc" becomes 0.00.
                        SpacerValue = FormatNumber(Val(_rows(i).SpacerAmount), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        SpacerValue = "" & TextHelper.Delimiter()
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' FormatNumber rounds to the requested places, so a ScoreAmount of 10.126
                        ' is written as "10.13".
                        ScoreValue = FormatNumber(Val(_rows(i).ScoreAmount), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        ScoreValue = "" & TextHelper.Delimiter()
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        LabelValue = FormatNumber(Val(_rows(i).LabelAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        LabelValue = "" & TextHelper.Delimiter()
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Or _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        ' The bonus field is filled for both types. Above 2012 the same
                        ' BonusAmount also feeds MinValue for 34671 rows.
                        BonusValue = FormatNumber(Val(_rows(i).BonusAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' MinValue is always empty on 34644 records; only 34671 records carry a
                        ' value here.
                        MinValue = "" & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        ' VersionText is converted with CDbl at every test, so it must hold a
                        ' number; text that does not convert throws and ends the build. Above
                        ' 2012, 34671 rows take BonusAmount here, and 2012 and earlier take
                        ' MinAmount.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            MinValue = FormatNumber(Val(_rows(i).BonusAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        Else
                            MinValue = FormatNumber(Val(_rows(i).MinAmount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        End If
                    End If
                    If _rows(i).Type1 <> StringDecoder.ReadString(34644) Then
                        If _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                            MaxValue = "" & TextHelper.Delimiter()
                        End If
                    End If
                    If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                        ' From Average through Note97, each 34644 amount passes through Val and
                        ' two-decimal FormatNumber. A blank source therefore writes "0.00", never
                        ' an empty column, while 34671 rows get empty columns.
                        AverageValue = FormatNumber(Val(_rows(i).Average) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        MedianValue = FormatNumber(Val(_rows(i).Median) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        RateValue = FormatNumber(Val(_rows(i).Rate) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        DiscountValue = FormatNumber(Val(_rows(i).Discount) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        NetValue = FormatNumber(Val(_rows(i).Net) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        GrossValue = FormatNumber(Val(_rows(i).Gross) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        _salaryNoteNinetyFiveText = FormatNumber(Val(_rows(i).Note95) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        ' Years above 2012 read Note96; earlier years read Note96Old.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteNinetySixText = FormatNumber(Val(_rows(i).Note96) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        Else
                            _salaryNoteNinetySixText = FormatNumber(Val(_rows(i).Note96Old) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        End If
                        _salaryNoteNinetySevenText = FormatNumber(Val(_rows(i).Note97) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        ' NinetyEight is empty on 34644 records as well as on 34671 records.
                        _salaryNoteNinetyEightText = "" & TextHelper.Delimiter()
                    ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                        ' 34671 records blank all ten columns from Average to NinetyEight, so the
                        ' line keeps the same column count as a 34644 record.
                        AverageValue = "" & TextHelper.Delimiter()
                        MedianValue = "" & TextHelper.Delimiter()
                        RateValue = "" & TextHelper.Delimiter()
                        DiscountValue = "" & TextHelper.Delimiter()
                        NetValue = "" & TextHelper.Delimiter()
                        GrossValue = "" & TextHelper.Delimiter()
                        _salaryNoteNinetyFiveText = "" & TextHelper.Delimiter()
                        _salaryNoteNinetySixText = "" & TextHelper.Delimiter()
                        _salaryNoteNinetySevenText = "" & TextHelper.Delimiter()
                        _salaryNoteNinetyEightText = "" & TextHelper.Delimiter()
                    End If
                    ' NinetyNine and Hundred are empty for both types in every year.
                    _salaryNoteNinetyNineText = "" & TextHelper.Delimiter()
                    _salaryNoteHundredText = "" & TextHelper.Delimiter()
                    ' Above 2012 the HundredOne to HundredFortySix fields are filled and 34644
                    ' rows get their follow-on lines. Above 2015 the copied Note106 to Note126
                    ' values are added as well. 2012 and earlier go to the Else branch further
                    ' down. Both branches join the same list of fields, so the column order is the
                    ' same for every year.
                    If CDbl(AppStartup.VersionText) > 2012 Then
                        ' Within the later-year branch, 34644 records fill HundredOne to
                        ' HundredFive, and 34671 records get those five columns empty.
                        If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                            ' The three parts are each read with Val and summed. For example,
                            ' "100", "50.5" and an empty part give 150.5, written as "150.50".
                            _salaryNoteHundredOneText = FormatNumber(Val(Val(_rows(i).Part1) + Val(_rows(i).Part2) + Val(_rows(i).Part3)) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                            ' Note102 to Note104 use the same Val and two-decimal formatting as
                            ' the earlier amounts, so blank text writes "0.00".
                            _salaryNoteHundredTwoText = FormatNumber(Val(_rows(i).Note102) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                            _salaryNoteHundredThreeText = FormatNumber(Val(_rows(i).Note103) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                            _salaryNoteHundredFourText = FormatNumber(Val(_rows(i).Note104) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                            ' Note105 and the later Note fields are copied as text, without number
                            ' formatting.
                            _salaryNoteHundredFiveText = _rows(i).Note105 & TextHelper.Delimiter()
                        ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                            _salaryNoteHundredOneText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwoText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThreeText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFourText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFiveText = "" & TextHelper.Delimiter()
                        End If
                        ' The test is strict, so a VersionText of exactly 2015 takes the Else
                        ' branch. There the Note106 to Note126 columns are blank except
                        ' HundredTwentySix on 34644 records.
                        If CDbl(AppStartup.VersionText) > 2015 Then
                            If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                                ' Note106 is written as stored, spaces included, while the test
                                ' below compares its trimmed text. A value with surrounding spaces
                                ' is therefore written with them and still matches after trimming.
                                _salaryNoteHundredSixText = _rows(i).Note106 & TextHelper.Delimiter()
                                ' When Note106, trimmed, equals ReadString(955), this field gets
                                ' the fixed ReadString(21330) instead of the row's value. The same
                                ' rule pairs Note116 with Note117 below.
                                If Trim(_rows(i).Note106) = StringDecoder.ReadString(955) Then
                                    _salaryNoteHundredSevenText = StringDecoder.ReadString(21330) & TextHelper.Delimiter()
                                Else
                                    ' The Val result is written in default form, not to two
                                    ' decimals: "12.50" gives "12.5" and non-numeric text gives
                                    ' "0".
                                    _salaryNoteHundredSevenText = Val(_rows(i).Note107) & TextHelper.Delimiter()
                                End If
                                _salaryNoteHundredEightText = _rows(i).Note108 & TextHelper.Delimiter()
                                _salaryNoteHundredNineText = _rows(i).Note109 & TextHelper.Delimiter()
                                _salaryNoteHundredTenText = _rows(i).Note110 & TextHelper.Delimiter()
                                _salaryNoteHundredElevenText = _rows(i).Note111 & TextHelper.Delimiter()
                                _salaryNoteHundredTwelveText = _rows(i).Note112 & TextHelper.Delimiter()
                                _salaryNoteHundredThirteenText = _rows(i).Note113 & TextHelper.Delimiter()
                                _salaryNoteHundredFourteenText = _rows(i).Note114 & TextHelper.Delimiter()
                                _salaryNoteHundredFifteenText = _rows(i).Note115 & TextHelper.Delimiter()
                                _salaryNoteHundredSixteenText = _rows(i).Note116 & TextHelper.Delimiter()
                                If Trim(_rows(i).Note116) = StringDecoder.ReadString(955) Then
                                    _salaryNoteHundredSeventeenText = StringDecoder.ReadString(21330) & TextHelper.Delimiter()
                                Else
                                    _salaryNoteHundredSeventeenText = Val(_rows(i).Note117) & TextHelper.Delimiter()
                                End If
                                _salaryNoteHundredEighteenText = _rows(i).Note118 & TextHelper.Delimiter()
                                _salaryNoteHundredNineteenText = _rows(i).Note119 & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyText = _rows(i).Note120 & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyOneText = _rows(i).Note121 & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyTwoText = _rows(i).Note122 & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyThreeText = _rows(i).Note123 & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyFourText = _rows(i).Note124 & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyFiveText = _rows(i).Note125 & TextHelper.Delimiter()
                                _salaryNoteHundredTwentySixText = _rows(i).Note126 & TextHelper.Delimiter()
                            ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                                ' 34671 records get all twenty-one columns from HundredSix to
                                ' HundredTwentySix empty.
                                _salaryNoteHundredSixText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredSevenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredEightText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredNineText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredElevenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwelveText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredThirteenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredFourteenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredFifteenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredSixteenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredSeventeenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredEighteenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredNineteenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyOneText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyTwoText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyThreeText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyFourText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyFiveText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentySixText = "" & TextHelper.Delimiter()
                            End If
                        Else
                            ' For years above 2012 up to 2015 these columns stay in the line but
                            ' are blank.
                            _salaryNoteHundredSixText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredSevenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredEightText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredNineText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredElevenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwelveText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirteenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFourteenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFifteenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredSixteenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredSeventeenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredEighteenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredNineteenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwentyText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwentyOneText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwentyTwoText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwentyThreeText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwentyFourText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwentyFiveText = "" & TextHelper.Delimiter()
                            If CDbl(AppStartup.VersionText) > 2012 Then
                                If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                                    ' For years above 2012 up to 2015, a 34644 record's
                                    ' HundredTwentySix field is the fixed ReadString(955) value
                                    ' instead of Note126.
                                    _salaryNoteHundredTwentySixText = StringDecoder.ReadString(955) & TextHelper.Delimiter()
                                Else
                                    ' Other types, which here means 34671 records, get an empty
                                    ' HundredTwentySix.
                                    _salaryNoteHundredTwentySixText = "" & TextHelper.Delimiter()
                                End If
                            Else
                                _salaryNoteHundredTwentySixText = "" & TextHelper.Delimiter()
                            End If
                        End If
                        ' The test below reads the HundredTwentySix text set just above, so this
                        ' block must stay after every branch that assigns that field. Moved
                        ' earlier, it would test a value left over from a previous row.
                        If CDbl(AppStartup.VersionText) >= 2013 Then
                            ' The upper-cased first character of the HundredTwentySix field
                            ' decides whether HundredTwentySeven to HundredThirtyThree are filled.
                            ' Any other first character, or a 34671 record, leaves them blank.
                            If UCase(VB.Left(_salaryNoteHundredTwentySixText, 1)) = StringDecoder.ReadString(958) Then
                                ' Above 2015 the deciding character is the first character of
                                ' Note126 as stored. For years above 2012 up to 2015 it comes from
                                ' the fixed ReadString(955) value written on 34644 records.
                                If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                                    ' Note127 is copied as text with no formatting.
                                    _salaryNoteHundredTwentySevenText = _rows(i).Note127 & TextHelper.Delimiter()
                                    ' Note128Date and Note129Date go through the same parse,
                                    ' format and strip steps as the period dates, so they must
                                    ' convert with CDate whenever this branch runs.
                                    strPath = CDate(Trim(_rows(i).Note128Date)).ToString(StringDecoder.ReadString(83842))
                                    ' The three strip passes run on the text the pattern produced,
                                    ' so these two date columns have the same shape as the
                                    ' period-date columns.
                                    _salaryNoteHundredTwentyEightText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strPath, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Delimiter()
                                    strPath = CDate(Trim(_rows(i).Note129Date)).ToString(StringDecoder.ReadString(83842))
                                    _salaryNoteHundredTwentyNineText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strPath, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Delimiter()
                                    _salaryNoteHundredThirtyText = FormatNumber(Val(_rows(i).Note130) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                                    ' This value keeps four decimals, so 0.125 gives "0.1250"; all
                                    ' the other amounts use two.
                                    _salaryNoteHundredThirtyOneText = FormatNumber(Val(_rows(i).Note131) & "", 4, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                                    _salaryNoteHundredThirtyTwoText = FormatNumber(Val(_rows(i).Note132) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                                    _salaryNoteHundredThirtyThreeText = FormatNumber(Val(_rows(i).Note133) & "", 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                                Else
                                    ' A 34671 record that reaches this point still gets the seven
                                    ' columns empty.
                                    _salaryNoteHundredTwentySevenText = "" & TextHelper.Delimiter()
                                    _salaryNoteHundredTwentyEightText = "" & TextHelper.Delimiter()
                                    _salaryNoteHundredTwentyNineText = "" & TextHelper.Delimiter()
                                    _salaryNoteHundredThirtyText = "" & TextHelper.Delimiter()
                                    _salaryNoteHundredThirtyOneText = "" & TextHelper.Delimiter()
                                    _salaryNoteHundredThirtyTwoText = "" & TextHelper.Delimiter()
                                    _salaryNoteHundredThirtyThreeText = "" & TextHelper.Delimiter()
                                End If
                            Else
                                ' A non-matching first character leaves all seven columns empty,
                                ' whatever the type.
                                _salaryNoteHundredTwentySevenText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyEightText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredTwentyNineText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredThirtyText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredThirtyOneText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredThirtyTwoText = "" & TextHelper.Delimiter()
                                _salaryNoteHundredThirtyThreeText = "" & TextHelper.Delimiter()
                            End If
                        Else
                            ' VersionText is read as a Double, so only a value above 2012 but
                            ' below 2013, such as 2012.5, reaches this branch.
                            _salaryNoteHundredTwentySevenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwentyEightText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredTwentyNineText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyOneText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyTwoText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyThreeText = "" & TextHelper.Delimiter()
                            ' ThirtyFour is set here without a delimiter. The type split that
                            ' follows assigns it again, with its delimiter, for both types, so the
                            ' joined line always has it delimited.
                            _salaryNoteHundredThirtyFourText = ""
                        End If
                        ' These columns are blank for both types, but each still carries its
                        ' delimiter, so the columns after them keep their positions.
                        If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                            _salaryNoteHundredThirtyFourText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyFiveText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtySixText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtySevenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyEightText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyNineText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyOneText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyTwoText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyThreeText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyFourText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyFiveText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortySixText = "" & TextHelper.Delimiter()
                        ElseIf _rows(i).Type1 = StringDecoder.ReadString(34671) Then
                            _salaryNoteHundredThirtyFourText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyFiveText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtySixText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtySevenText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyEightText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredThirtyNineText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyOneText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyTwoText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyThreeText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyFourText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortyFiveText = "" & TextHelper.Delimiter()
                            _salaryNoteHundredFortySixText = "" & TextHelper.Delimiter()
                        End If
                        ' The order of this concatenation is the record layout, so moving, adding
                        ' or dropping a field shifts every later column. ReadString(83859) and
                        ' ReadString(83862) are then removed from the whole joined text, including
                        ' from inside field values, before the line break is added.
                        sbuilder.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue &
                            CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue &
                            AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                            _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText & _salaryNoteHundredText &
                            _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText & _salaryNoteHundredFiveText &
                            _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText & _salaryNoteHundredTenText &
                            _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText &
                            _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText &
                            _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText & _salaryNoteHundredTwentyFiveText &
                            _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText &
                            _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText & _salaryNoteHundredThirtyFiveText &
                            _salaryNoteHundredThirtySixText & _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText & _salaryNoteHundredFortyText &
                            _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText & _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText & _salaryNoteHundredFortyFiveText &
                            _salaryNoteHundredFortySixText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        ' The report text and detail lines go directly after their parent 34644
                        ' line. lngCnt is refreshed from LastSerial after each call, so
                        ' BuildDetailLines starts from where BuildReportText left it, and the next
                        ' record starts from the value LastSerial holds after the detail lines.
                        If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                            ' ReportTag goes on with its trailing delimiter, exactly as it appears
                            ' in the record line, together with the row index i.
                            sbuilder.Append(BuildReportText(lngCnt, Header, ReportTag, AppStartup.StatusText, i))
                            lngCnt = LastSerial
                            sbuilder.Append(BuildDetailLines(lngCnt, Header, ReportTag, AppStartup.StatusText, i))
                            lngCnt = LastSerial
                        End If
                    Else
                        ' With VersionText at 2012 or below, the columns from NinetyEight through
                        ' HundredFortySix are written empty for both types. The line keeps the
                        ' full column count, and only the earlier columns carry data.
                        _salaryNoteNinetyEightText = "" & TextHelper.Delimiter()
                        _salaryNoteNinetyNineText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredOneText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwoText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThreeText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFourText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFiveText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredSixText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredSevenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredEightText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredNineText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredElevenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwelveText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirteenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFourteenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFifteenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredSixteenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredSeventeenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredEighteenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredNineteenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwentyText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwentyOneText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwentyTwoText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwentyThreeText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwentyFourText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwentyFiveText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwentySixText = "" & TextHelper.Delimiter()
                        If CDbl(AppStartup.VersionText) > 2013 Then
                            _salaryNoteHundredTwentySevenText = StringDecoder.ReadString(955) & TextHelper.Delimiter()
                        Else
                            _salaryNoteHundredTwentySevenText = "" & TextHelper.Delimiter()
                        End If
                        _salaryNoteHundredTwentyEightText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredTwentyNineText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtyText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtyOneText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtyTwoText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtyThreeText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtyFourText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtyFiveText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtySixText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtySevenText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtyEightText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredThirtyNineText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFortyText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFortyOneText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFortyTwoText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFortyThreeText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFortyFourText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFortyFiveText = "" & TextHelper.Delimiter()
                        _salaryNoteHundredFortySixText = "" & TextHelper.Delimiter()
                        ' This join lists the same fields in the same order as the later-year
                        ' join, so both branches write lines of equal width. A change to either
                        ' list needs the same change in the other.
                        sbuilder.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(FirstValue & SecondValue & ThirdValue & ReportTag & FourthValue & NameValue & CodeValue & TitleValue & StatusValue & AmountValue &
                            CountValue & QuantityValue & PriceValue & TotalValue & TaxValue & SpacerValue & ScoreValue & LabelValue & BonusValue & MinValue & MaxValue &
                            AverageValue & MedianValue & RateValue & DiscountValue & NetValue & GrossValue &
                            _salaryNoteNinetyFiveText & _salaryNoteNinetySixText & _salaryNoteNinetySevenText & _salaryNoteNinetyEightText & _salaryNoteNinetyNineText & _salaryNoteHundredText &
                            _salaryNoteHundredOneText & _salaryNoteHundredTwoText & _salaryNoteHundredThreeText & _salaryNoteHundredFourText & _salaryNoteHundredFiveText &
                            _salaryNoteHundredSixText & _salaryNoteHundredSevenText & _salaryNoteHundredEightText & _salaryNoteHundredNineText & _salaryNoteHundredTenText &
                            _salaryNoteHundredElevenText & _salaryNoteHundredTwelveText & _salaryNoteHundredThirteenText & _salaryNoteHundredFourteenText & _salaryNoteHundredFifteenText &
                            _salaryNoteHundredSixteenText & _salaryNoteHundredSeventeenText & _salaryNoteHundredEighteenText & _salaryNoteHundredNineteenText & _salaryNoteHundredTwentyText &
                            _salaryNoteHundredTwentyOneText & _salaryNoteHundredTwentyTwoText & _salaryNoteHundredTwentyThreeText & _salaryNoteHundredTwentyFourText & _salaryNoteHundredTwentyFiveText &
                            _salaryNoteHundredTwentySixText & _salaryNoteHundredTwentySevenText & _salaryNoteHundredTwentyEightText & _salaryNoteHundredTwentyNineText & _salaryNoteHundredThirtyText &
                            _salaryNoteHundredThirtyOneText & _salaryNoteHundredThirtyTwoText & _salaryNoteHundredThirtyThreeText & _salaryNoteHundredThirtyFourText & _salaryNoteHundredThirtyFiveText &
                            _salaryNoteHundredThirtySixText & _salaryNoteHundredThirtySevenText & _salaryNoteHundredThirtyEightText & _salaryNoteHundredThirtyNineText & _salaryNoteHundredFortyText &
                            _salaryNoteHundredFortyOneText & _salaryNoteHundredFortyTwoText & _salaryNoteHundredFortyThreeText & _salaryNoteHundredFortyFourText & _salaryNoteHundredFortyFiveText &
                            _salaryNoteHundredFortySixText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        ' These are the same follow-on lines as in the later-year branch, so 34644
                        ' records get report and detail text in every year.
                        If _rows(i).Type1 = StringDecoder.ReadString(34644) Then
                            sbuilder.Append(BuildReportText(lngCnt, Header, ReportTag, AppStartup.StatusText, i))
                            lngCnt = LastSerial
                            sbuilder.Append(BuildDetailLines(lngCnt, Header, ReportTag, AppStartup.StatusText, i))
                            lngCnt = LastSerial
                        End If
                    End If
                    ' Once boolCreated is True this method never sets it back, so it stays True
                    ' for every later row.
                    If Not boolCreated Then
                        ' The flag turns True at the first appended record whose Type1 is not
                        ' empty; this False branch leaves it False.
                        If _rows(i).Type1 <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If
                End If

            Next i

            ' Reached only when every row was processed without a throw. Rows with no 34644 or
            ' 34671 type add nothing, so such input also returns an empty string here.
            Return sbuilder.ToString()
        Catch exp As Exception
            ' The message box blocks until it is dismissed. The function then returns Nothing, so
            ' the caller must check for Nothing rather than an empty string.
            MsgBox(exp.Message.ToString)
        End Try

    End Function
#End Region


End Class
