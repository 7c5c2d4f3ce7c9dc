' Turns the rows of AppStartup.SummarySheet into lines of field-separated text, one line per
' selected row, and returns them as a single string. BuildExcelReport walks the sheet from row
' index 2 and picks one of two routes by the numeric value of column 8. Rows with a non-positive
' value are stored in a newly grown slot of the shared Sections array and then joined. Positive
' rows whose column 18 equals Quarter are built in the form's _salaryNote fields instead. Both
' routes draw from the same CID and G counters, so emitted lines are numbered consecutively in
' sheet order. The method leaves InitialMatchCount, _excessAmount, _isTemplateLoaded and
' LicenseValidator.RetryCount changed for later code, and any exception ends the whole build with
' a message box.
Imports ExcelTestVB.Frm_Setting
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form


    ''' <summary>
    ''' HasMismatch is ByRef and is only ever set to True here, never cleared, so a caller must
    ''' reset it before the call. OnlyMismatch = True turns off the non-positive route entirely,
    ''' leaving only the Quarter-matched lines. CID and G (seeded from FY) are the starting numbers
    ''' for the first two fields of each emitted line.
    ''' </summary>
    Private Function BuildExcelReport(FY As Double, Quarter As Double, Optional ByVal PAN As String = "", Optional ByVal TAN As String = "", Optional CID As Double = 0, Optional ByRef HasMismatch As Boolean = False, Optional ByVal OnlyMismatch As Boolean = False) As String

        ' Any failure inside the loop lands in the single Catch below and abandons the rows
        ' already built. Examples are an unparsable date for CDate, a non-numeric VersionText for
        ' CDbl, or an overflowing FY_Str.
        Try
            Dim StrArr As Object
            Dim StrArr2 As String
            Dim Str As String
            ' Val stops at the first non-numeric character, so "12-34" gives 1234 but "AB-12"
            ' gives 0. A value beyond Integer range throws on the implicit conversion. FY_Str is
            ' only shown in the wait message.
            Dim FY_Str As Integer = Val(Replace(TAN, "-", ""))
            Dim strRevise As New System.Text.StringBuilder


            Dim G As Double
            Dim fso As New Scripting.FileSystemObject
            Dim StrRecord As String
            Dim ii As Double
            Dim TotalRow As Integer
            Dim BreakFor As Boolean


            G = 1
            InitialMatchCount = 0

            ' G overwrites the 1 assigned above and becomes the running sequence number. With FY =
            ' 1 the first emitted line carries 1, the next 2, and so on across both routes.
            G = FY

            ' Rows are read up to and including this bottom index, unless an earlier blank-row
            ' check exits the loop.
            TotalRow = AppStartup.SummarySheet.GetDataRange().BottomRowIndex

            ' The loop counter is the RetryCount member of LicenseValidator rather than a local.
            ' Any other code reading it sees the current row during the loop and, afterwards, the
            ' row where the loop stopped.
            For LicenseValidator.RetryCount = 2 To TotalRow


                Str = AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText

                ' A missing display text becomes "", and Val("") is 0, so a blank column 8 sends
                ' the row down the non-positive route.
                If Str Is Nothing Then
                    Str = ""
                End If

                Dim strDate As DateTime
                Dim DtYear As String
                Dim StrYear As String


                ' BreakFor starts False and is set True only inside this block. So when
                ' OnlyMismatch is True the block never runs; when it is False, every non-positive
                ' row is emitted.
                If Val(Str) <= 0 AndAlso (Not OnlyMismatch Or BreakFor) Then

                    ' The first row with both column 0 and column 4 blank ends the whole scan, so
                    ' filled rows after a gap are never read.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                        Exit For
                    End If


                    _isTemplateLoaded = True

                    BreakFor = True
                    ' Each emitted row grows Sections by one while keeping earlier entries.
                    ' Because InitialMatchCount was reset to 0, the array is rebuilt from index 0
                    ' on every call.
                    ReDim Preserve Sections(InitialMatchCount)
                    ' The wait message shows the CID about to be written, so it advances by one
                    ' per emitted line.
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(86221) & FY_Str & StringDecoder.ReadString(86244) & CID)
                    Sections(InitialMatchCount).SalaryNoteTwentyOneText = CID & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteTwentyThreeText = PAN & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteTwentyFourText = TAN
                    Sections(InitialMatchCount).SalaryNoteTwentyFiveText = G & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteTwentySevenText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteTwentyNineText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteThirtyOneText = "" & TextHelper.FieldSeparator()
                    ' Column 3 goes through PreAddZero with width 10, a different helper from the
                    ' FormatAmountToWidth used on the positive route.
                    Sections(InitialMatchCount).SalaryNoteThirtyTwoText = PreAddZero(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.FieldSeparator()
                    ' The three decoded substrings are removed from column 4 one after another;
                    ' each later removal works on the result of the one before.
                    Sections(InitialMatchCount).SalaryNoteThirtyThreeText = Replace(Replace(Replace(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.FieldSeparator()
                    ' The same decoded format string is applied to columns 10, 11, 12, 13, 15 and
                    ' 5 on this route. The positive route uses FormatNumber for those columns
                    ' instead.
                    Sections(InitialMatchCount).SalaryNoteThirtyFourText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteThirtyFiveText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteThirtySixText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteThirtySevenText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteThirtyEightText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteThirtyNineText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteFortyText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteFortyOneText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteFortyTwoText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText) & TextHelper.FieldSeparator()
                    ' Column 6 is required here: an empty or unparsable cell makes CDate throw,
                    ' which ends the method through the Catch.
                    strDate = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText)
                    DtYear = strDate.ToString(StringDecoder.ReadString(83842))
                    Sections(InitialMatchCount).SalaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(DtYear, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                    ' On this route column 14 is optional and a blank cell yields an empty field.
                    ' The positive route always parses it.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText.ToString <> "" Then
                        strDate = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText)
                        StrYear = strDate.ToString(StringDecoder.ReadString(83842))
                        Sections(InitialMatchCount).SalaryNoteFortyFourText = Replace(Replace(Replace(StrYear, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                    Else
                        Sections(InitialMatchCount).SalaryNoteFortyFourText = "" & TextHelper.FieldSeparator()
                    End If
                    Sections(InitialMatchCount).SalaryNoteFortyFiveText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteFortySixText = String.Format(StringDecoder.ReadString(86284), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteFortySevenText = "" & TextHelper.FieldSeparator()

                    ' VersionText is parsed again for every row. Above 2012, field 48 is left
                    ' blank; otherwise it takes column 7.
                    If CDbl(AppStartup.VersionText) > 2012 Then
                        Sections(InitialMatchCount).SalaryNoteFortyEightText = "" & TextHelper.FieldSeparator()
                    Else
                        Sections(InitialMatchCount).SalaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.FieldSeparator()
                    End If
                    Sections(InitialMatchCount).SalaryNoteFortyNineText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteFiftyOneText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount).SalaryNoteFiftyTwoText = "" & TextHelper.FieldSeparator()
                    ' This clears the form-level field, not the Sections entry. The positive route
                    ' overwrites it anyway before using it.
                    _salaryNoteFiftyThreeText = ""

                    ' DefaultSectionName has no separator and is not part of the joined line
                    ' below; it is kept only in Sections.
                    Sections(InitialMatchCount).DefaultSectionName = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) & ""

                    ' For whole-number versions, 2012 and below get column 7 in field 48 and blank
                    ' section fields. 2013 and above get a blank field 48 plus the section code
                    ' from column 0 and the title from column 20.
                    If CDbl(AppStartup.VersionText) < 2013 Then
                        Sections(InitialMatchCount).SalaryNoteFiftyThreeText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SectionTitle = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftyFiveText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftySixText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftySevenText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftyEightText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()


                    Else
                        Sections(InitialMatchCount).SalaryNoteFiftyThreeText = Trim(getSectionCodeFY2013(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftyFiveText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftySixText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftySevenText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftyEightText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SalaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()

                    End If

                    ' Each piece already carries its trailing separator, so the order of
                    ' concatenation here is exactly the field order of the output line.
                    StrRecord = Sections(InitialMatchCount).SalaryNoteTwentyOneText & Sections(InitialMatchCount).SalaryNoteTwentyTwoText & Sections(InitialMatchCount).SalaryNoteTwentyThreeText &
                        Sections(InitialMatchCount).SalaryNoteTwentyFourText & Sections(InitialMatchCount).SalaryNoteTwentyFiveText & Sections(InitialMatchCount).SalaryNoteTwentySixText &
                        Sections(InitialMatchCount).SalaryNoteTwentySevenText & Sections(InitialMatchCount).SalaryNoteTwentyEightText & Sections(InitialMatchCount).SalaryNoteTwentyNineText &
                        Sections(InitialMatchCount).SalaryNoteThirtyText & Sections(InitialMatchCount).SalaryNoteThirtyOneText & Sections(InitialMatchCount).SalaryNoteThirtyTwoText &
                        Sections(InitialMatchCount).SalaryNoteThirtyThreeText & Sections(InitialMatchCount).SalaryNoteThirtyFourText & Sections(InitialMatchCount).SalaryNoteThirtyFiveText
                    StrRecord = StrRecord & Sections(InitialMatchCount).SalaryNoteThirtySixText & Sections(InitialMatchCount).SalaryNoteThirtySevenText & Sections(InitialMatchCount).SalaryNoteThirtyEightText &
                        Sections(InitialMatchCount).SalaryNoteThirtyNineText & Sections(InitialMatchCount).SalaryNoteFortyText & Sections(InitialMatchCount).SalaryNoteFortyOneText &
                        Sections(InitialMatchCount).SalaryNoteFortyTwoText & Sections(InitialMatchCount).SalaryNoteFortyThreeText & Sections(InitialMatchCount).SalaryNoteFortyFourText &
                        Sections(InitialMatchCount).SalaryNoteFortyFiveText & Sections(InitialMatchCount).SalaryNoteFortySixText & Sections(InitialMatchCount).SalaryNoteFortySevenText &
                        Sections(InitialMatchCount).SalaryNoteFortyEightText & Sections(InitialMatchCount).SalaryNoteFortyNineText & Sections(InitialMatchCount).SalaryNoteFiftyText
                    StrRecord = StrRecord & Sections(InitialMatchCount).SalaryNoteFiftyOneText & Sections(InitialMatchCount).SalaryNoteFiftyTwoText & Sections(InitialMatchCount).SalaryNoteFiftyThreeText &
                        Sections(InitialMatchCount).SectionTitle & Sections(InitialMatchCount).SalaryNoteFiftyFiveText & Sections(InitialMatchCount).SalaryNoteFiftySixText &
                        Sections(InitialMatchCount).SalaryNoteFiftySevenText & Sections(InitialMatchCount).SalaryNoteFiftyEightText & Sections(InitialMatchCount).SalaryNoteFiftyNineText &
                        Sections(InitialMatchCount).SalaryNoteSixtyText & Sections(InitialMatchCount).SalaryNoteSixtyOneText & Sections(InitialMatchCount).SalaryNoteSixtyTwoText & Environment.NewLine

                    ' Unlike the positive route, this joined line is appended without a final pass
                    ' removing the three decoded substrings.
                    strRevise.Append(StrRecord)

                    ' Advancing CID and G here means a later positive-route line continues the
                    ' same numbering. For example, with CID = 5, one line here leaves the next
                    ' line at 6.
                    CID += 1
                    G += 1
                    InitialMatchCount += 1

                End If

                ' Any row with a positive column 8 but a zero or blank column 18 flags a mismatch,
                ' whether or not a line is emitted for it.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = 0 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then
                    HasMismatch = True
                End If


                ' Repeats the blank-row stop for rows that skipped the first route, because that
                ' route's own check only runs for non-positive rows.
                If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                ' This gate is the exact complement of the first route's Val(Str) <= 0, so a row
                ' can produce at most one line.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then


                    ' A positive row with a blank column 0 stops the whole scan, not just this
                    ' row.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) = "" Then
                        Exit For
                    End If


                    ' Val of column 18 is compared with Quarter as a number, so "3" and "3.0" both
                    ' match Quarter = 3. Positive rows in other quarters emit nothing and leave
                    ' CID and G unchanged.
                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = Quarter Then

                        _salaryNoteTwentyOneText = CID & TextHelper.FieldSeparator()
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.FieldSeparator()
                        _salaryNoteTwentyThreeText = PAN & TextHelper.FieldSeparator()
                        _salaryNoteTwentyFourText = TAN
                        _salaryNoteTwentyFiveText = G & TextHelper.FieldSeparator()
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.FieldSeparator()
                        _salaryNoteTwentySevenText = "" & TextHelper.FieldSeparator()
                        _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteTwentyNineText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.FieldSeparator()
                        ' Split uses no piece limit and a case-insensitive match. The pieces are
                        ' rejoined with single spaces: "A<sep>B" becomes " A B" and then "A B"
                        ' after Trim, while two separators in a row leave a double space.
                        StrArr = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                        StrArr2 = ""
                        For ii = 0 To UBound(StrArr)
                            StrArr2 = StrArr2 & Space(1) & StrArr(ii)
                        Next
                        StrArr2 = Trim(StrArr2)

                        ' The three removals run again on the rejoined text, since joining can
                        ' form a new occurrence from parts that were separate.
                        _salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(StrArr2), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.FieldSeparator()
                        ' FormatNumber gives two decimals, a leading zero, no parentheses and no
                        ' digit grouping: "1234.5" becomes "1234.50" and ".5" becomes "0.50". A
                        ' non-numeric cell throws.
                        _salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyEightText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteFortyText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFortyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        strDate = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText)
                        DtYear = strDate.ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(DtYear, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        ' Here column 14 is parsed unconditionally, so a blank cell throws and the
                        ' whole build is abandoned.
                        strDate = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText)
                        StrYear = strDate.ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(StrYear, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        _salaryNoteFortyFiveText = "" & TextHelper.FieldSeparator()
                        ' Column 8 is written with four decimals, so "12.5" becomes "12.5000".
                        _salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteFortySevenText = "" & TextHelper.FieldSeparator()

                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteFortyEightText = "" & TextHelper.FieldSeparator()
                        Else
                            _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.FieldSeparator()
                        End If
                        _salaryNoteFortyNineText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteFiftyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFiftyTwoText = "" & TextHelper.FieldSeparator()
                        ' Always overwritten in one of the two branches below before the line is
                        ' joined.
                        _salaryNoteFiftyThreeText = ""

                        ' Only fields 53 to 58 depend on the version here; 59 to 62 are set blank
                        ' after the branch in both cases.
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            _salaryNoteFiftyThreeText = "" & TextHelper.FieldSeparator()
                            ' SectionTitle is a form member shared with the Sections entries'
                            ' field of the same name, and it takes the same position in the line.
                            SectionTitle = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftyFiveText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftySixText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftySevenText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftyEightText = "" & TextHelper.FieldSeparator()


                        Else
                            _salaryNoteFiftyThreeText = Trim(getSectionCodeFY2013(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.FieldSeparator()
                            SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.FieldSeparator()
                            _salaryNoteFiftyFiveText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftySixText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftySevenText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftyEightText = "" & TextHelper.FieldSeparator()

                        End If

                        _salaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                        _salaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                        _salaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()

                        ' The finished line passes once more through the three removals, so those
                        ' substrings cannot survive anywhere in it, including in PAN, TAN or the
                        ' formatted numbers.
                        strRevise.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(
                            _salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText & _salaryNoteTwentyFiveText &
                            _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _salaryNoteTwentyEightText & _salaryNoteTwentyNineText & _salaryNoteThirtyText &
                            _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText & _salaryNoteThirtyThreeText & _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText &
                            _salaryNoteThirtySixText & _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _salaryNoteFortyText &
                            _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText & _salaryNoteFortyFiveText &
                            _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText & _salaryNoteFortyNineText & _salaryNoteFiftyText &
                            _salaryNoteFiftyOneText & _salaryNoteFiftyTwoText & _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText &
                            _salaryNoteFiftySixText & _salaryNoteFiftySevenText & _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText &
                            _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText,
                            StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)


                        CID += 1
                        G += 1
                        ' _excessAmount holds G after the increment, that is, the next unused
                        ' number. With FY = 1 and two lines emitted, it ends at 3. First-route
                        ' lines after the last positive-route line do not update it.
                        _excessAmount = G

                    End If

                End If

            Next


            ' With no emitted rows this returns an empty string. Each line, including the last,
            ' ends with Environment.NewLine.
            Return strRevise.ToString
        Catch ex As Exception

            ' After the message the function reaches End Function without a Return, so the caller
            ' gets Nothing. HasMismatch may already have been set True by rows read before the
            ' failure.
            MsgBox(ex.Message.ToString)
        End Try

    End Function

End Class
