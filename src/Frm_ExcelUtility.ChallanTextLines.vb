' Turns rows of AppStartup.SummarySheet into text lines for one challan number and collects the
' rows whose column 8 is not positive into the shared Sections array. BuildReportText walks the
' sheet from row 2 downwards. Rows with a non-positive column 8 become Sections entries. Rows with
' a positive column 8 and a column 18 equal to intChallanSlno become one output line each. The
' method reads and updates shared state (_isConsolidated, InitialMatchCount, Sections,
' RowCounter.RecordNumber, LicenseValidator.RetryCount, _excessAmount), so what one call sees
' depends on the calls made before it.
Imports System.Text
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Returns the lines for rows whose column 18 equals intChallanSlno, joined and each ending in
    ''' Environment.NewLine, or an empty string if no row matches. Output numbering continues from
    ''' intLastSlno. On any exception the message is shown and the function ends without a Return,
    ''' so the caller gets Nothing and loses any lines already built, while changes already made to
    ''' Sections and the counters stay in place.
    ''' </summary>
    Private Function BuildReportText(intChallanSlno As Integer, Header As String, intLastSlno As Integer, Optional _salaryRevisionText As String = "", Optional _hasHeader As Boolean = False, Optional blnValidationError As Boolean = False) As String

        Try
            ' Holds the late-bound String array that Split returns, so PartStr(i) and UBound work
            ' on an Object.
            Dim PartStr As Object
            Dim strSinglePart As String
            Dim i As Double
            Dim strTransDate, strLastTransDate As String
            ' Accumulates the finished lines and is the only source of the return value.
            Dim strXmlCode As New StringBuilder
            ' Lets the non-positive branch keep running for the rest of this call once it has set
            ' _isConsolidated itself.
            Dim blnCheckFlag As Boolean = False
            ' The per-challan position of the next line, starting at 1; CStr(1) gives "1" for the
            ' first line written.
            Dim intUpperRange As Double = 1

            ' The first line written is numbered intLastSlno + 1, so intLastSlno = 5 gives 6.
            RowCounter.RecordNumber = intLastSlno + 1
            Dim wbNImp As New Scripting.FileSystemObject()
            ' BottomRowIndex is zero-based, so the inclusive loop reads up to the last row of the
            ' used range. The loop also starts at 2, which skips rows 0 and 1.
            Dim intEndRowIndex As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
            ' The row index lives in the shared LicenseValidator.RetryCount, so it is visible
            ' outside this method and still holds the last row reached after the loop ends or
            ' exits.
            For LicenseValidator.RetryCount = 2 To intEndRowIndex
                ' Val of column 8 text (empty reads as 0) decides the branch. This block runs when
                ' _isConsolidated is False on entry, or once this call has set it. If a previous
                ' call left _isConsolidated True, blnCheckFlag stays False and every non-positive
                ' row is skipped here, so only the first such call fills Sections.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") <= 0 AndAlso (Not _isConsolidated Or blnCheckFlag) Then
                    ' A row blank in both column 0 and column 4 is treated as the end of the data
                    ' and stops the whole scan.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                        Exit For
                    Else
                        _isConsolidated = True
                        blnCheckFlag = True
                        ' Grows Sections by one slot while keeping earlier entries, so the highest
                        ' index is InitialMatchCount. With InitialMatchCount = 0 the array gets
                        ' one element, slot 0 is filled, and the count then becomes 1.
                        ReDim Preserve Sections(CDbl(InitialMatchCount))
                        ' Uses the current RecordNumber without advancing it, so this entry shares
                        ' its number with the next line written for the challan.
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentyThreeText = Header & TextHelper.Generate_Random_Characters()
                        ' The revision text is stored as passed, with no
                        ' Generate_Random_Characters suffix, unlike the fields around it.
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentyFourText = _salaryRevisionText
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentyFiveText = CStr(intUpperRange) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentySevenText = "" & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteTwentyNineText = "" & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtyOneText = "" & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.Generate_Random_Characters()
                        ' Removes three strings from the trimmed column 4 text and then splits
                        ' what remains on a delimiter. The limit -1 keeps every part, and
                        ' CompareMethod.Text matches the delimiter without regard to case.
                        PartStr = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                        strSinglePart = TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText)

                        strSinglePart = ""
                        ' Rejoins the parts with single spaces and trims the ends. Parts
                        ' "A","B","C" become " A B C" and then "A B C". Empty parts from adjacent
                        ' delimiters still leave double spaces inside.
                        For i = 0 To UBound(PartStr)
                            strSinglePart = strSinglePart & Space(1) & PartStr(i)
                        Next
                        strSinglePart = Trim(strSinglePart)

                        ' Applies the same three removals again to the rejoined text before the
                        ' suffix is added.
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(strSinglePart), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.Generate_Random_Characters()
                        ' In this branch the amounts come from columns 11 to 14, 16, 5 and 6.
                        ' FormatNumber gives two decimals, a leading zero, a minus sign rather
                        ' than parentheses and no grouping: "1234.5" gives "1234.50" and ".5"
                        ' gives "0.50". Text that is not numeric throws, which ends the method
                        ' through the Catch.
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtyEightText = "" & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFortyText = "" & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFortyOneText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        ' CDate parses the displayed column 7 text using the current culture, and
                        ' a blank or unparsable cell throws. The date is then formatted with a
                        ' pattern read from StringDecoder.
                        strTransDate = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText).ToString(StringDecoder.ReadString(83842))
                        ' Removes three strings from the formatted date before the suffix is
                        ' added.
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strTransDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Generate_Random_Characters()
                        ' A blank column 15 gives an empty date field here instead of an
                        ' exception.
                        If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText.ToString <> "" Then
                            strLastTransDate = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText).ToString(StringDecoder.ReadString(83842))
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strLastTransDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Generate_Random_Characters()
                        Else
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFortyFourText = "" & TextHelper.Generate_Random_Characters()
                        End If
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFortyFiveText = "" & TextHelper.Generate_Random_Characters()
                        ' Column 9 is formatted with four decimals instead of two.
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFortySevenText = "" & TextHelper.Generate_Random_Characters()
                        ' AppStartup.VersionText is compared as a number. "2013" leaves this field
                        ' blank, while "2012" copies column 8.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFortyEightText = "" & TextHelper.Generate_Random_Characters()
                        Else
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText) & TextHelper.Generate_Random_Characters()
                        End If
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFortyNineText = "" & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyOneText = "" & TextHelper.Generate_Random_Characters()
                        Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyTwoText = "" & TextHelper.Generate_Random_Characters()
                        ' Clears the form-level field, which the challan branch below sets again
                        ' before it uses it.
                        _salaryNoteFiftyThreeText = ""
                        ' DefaultSectionName is the plain trimmed column 0 text, with no suffix.
                        Sections(CDbl(InitialMatchCount)).DefaultSectionName = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) & ""
                        ' For whole-number version values only one of this block and the next
                        ' runs. A value such as 2012.5 satisfies both, and the second block then
                        ' overwrites these fields with blanks.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyThreeText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 21).DisplayText) & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyFiveText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftySixText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftySevenText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyEightText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyNineText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteSixtyText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteSixtyOneText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteSixtyTwoText = "" & TextHelper.Generate_Random_Characters()
                        End If
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyThreeText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SectionTitle = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyFiveText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftySixText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftySevenText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyEightText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteFiftyNineText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteSixtyText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteSixtyOneText = "" & TextHelper.Generate_Random_Characters()
                            Sections(CDbl(InitialMatchCount)).SalaryNoteSixtyTwoText = "" & TextHelper.Generate_Random_Characters()
                        End If
                        ' Advances the count only after the entry is complete, so the next row
                        ' lands in the next slot.
                        InitialMatchCount = InitialMatchCount + 1
                    End If
                End If

                ' Sets the ByVal parameter _hasHeader when a row has a positive column 8 and a
                ' zero column 18.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = 0 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then
                    _hasHeader = True
                End If

                ' Applies the same end-of-data test to rows that did not enter the block above.
                If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                ' Only rows with a positive column 8 can produce an output line. Among them, one
                ' with a blank column 0 stops the scan.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) = "" Then
                        Exit For
                    End If

                    ' Val reads column 18 as a number, so "3" and "3.0" both match intChallanSlno
                    ' = 3. Rows for other challans are passed over and the scan continues.
                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = intChallanSlno Then
                        ' These fields are form-level and are overwritten for each matching row.
                        ' Only their values at the Append below go into the line.
                        _salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.Generate_Random_Characters()
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.Generate_Random_Characters()
                        _salaryNoteTwentyThreeText = Header & TextHelper.Generate_Random_Characters()
                        _salaryNoteTwentyFourText = _salaryRevisionText
                        _salaryNoteTwentyFiveText = CStr(intUpperRange) & TextHelper.Generate_Random_Characters()
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.Generate_Random_Characters()
                        _salaryNoteTwentySevenText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.Generate_Random_Characters()
                        _salaryNoteTwentyNineText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.Generate_Random_Characters()
                        _salaryNoteThirtyOneText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.Generate_Random_Characters()
                        PartStr = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)

                        strSinglePart = ""
                        For i = 0 To UBound(PartStr)
                            strSinglePart = strSinglePart & Space(1) & PartStr(i)
                        Next
                        strSinglePart = Trim(strSinglePart)

                        _salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(strSinglePart), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.Generate_Random_Characters()
                        ' In this branch the columns are one lower than in the Sections branch:
                        ' amounts come from 10 to 13, 15 and 5, the dates from 6 and 14, the
                        ' fallback text from 7 and the last field from 19.
                        _salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        _salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        _salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        _salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        _salaryNoteThirtyEightText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        _salaryNoteFortyText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteFortyOneText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        ' Column 6 must parse as a date, or CDate throws and the method ends
                        ' through the Catch.
                        strTransDate = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText).ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strTransDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Generate_Random_Characters()
                        ' Unlike the Sections branch, column 14 gets no blank check, so an empty
                        ' cell throws here.
                        strLastTransDate = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText).ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strLastTransDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Generate_Random_Characters()
                        _salaryNoteFortyFiveText = "" & TextHelper.Generate_Random_Characters()
                        ' Column 8, which selected this row, is formatted with four decimals.
                        _salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.Generate_Random_Characters()
                        _salaryNoteFortySevenText = "" & TextHelper.Generate_Random_Characters()
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteFortyEightText = "" & TextHelper.Generate_Random_Characters()
                        Else
                            _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.Generate_Random_Characters()
                        End If
                        _salaryNoteFortyNineText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.Generate_Random_Characters()
                        _salaryNoteFiftyOneText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteFiftyTwoText = "" & TextHelper.Generate_Random_Characters()

                        ' Cleared first, then filled by whichever branch of the version test runs.
                        _salaryNoteFiftyThreeText = ""
                        ' Below 2013 the section fields are blanks with suffixes. From 2013 the
                        ' section code is column 0 passed through getSectionCodeFY2013 and the
                        ' title is column 20.
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            _salaryNoteFiftyThreeText = "" & TextHelper.Generate_Random_Characters()
                            SectionTitle = "" & TextHelper.Generate_Random_Characters()
                            _salaryNoteFiftyFiveText = "" & TextHelper.Generate_Random_Characters()
                            _salaryNoteFiftySixText = "" & TextHelper.Generate_Random_Characters()
                            _salaryNoteFiftySevenText = "" & TextHelper.Generate_Random_Characters()
                            _salaryNoteFiftyEightText = "" & TextHelper.Generate_Random_Characters()
                        Else
                            _salaryNoteFiftyThreeText = Trim(getSectionCodeFY2013(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.Generate_Random_Characters()
                            SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.Generate_Random_Characters()
                            _salaryNoteFiftyFiveText = "" & TextHelper.Generate_Random_Characters()
                            _salaryNoteFiftySixText = "" & TextHelper.Generate_Random_Characters()
                            _salaryNoteFiftySevenText = "" & TextHelper.Generate_Random_Characters()
                            _salaryNoteFiftyEightText = "" & TextHelper.Generate_Random_Characters()
                        End If
                        _salaryNoteFiftyNineText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteSixtyText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteSixtyOneText = "" & TextHelper.Generate_Random_Characters()
                        _salaryNoteSixtyTwoText = "" & TextHelper.Generate_Random_Characters()

                        ' Concatenates the 42 fields in a fixed order, removes the same three
                        ' strings from the whole text and adds a line break. The field order here
                        ' is the layout of each line.
                        strXmlCode.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText &
                            _salaryNoteTwentyFiveText & _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _salaryNoteTwentyEightText &
                            _salaryNoteTwentyNineText & _salaryNoteThirtyText & _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText &
                            _salaryNoteThirtyThreeText & _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText & _salaryNoteThirtySixText &
                            _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _salaryNoteFortyText &
                            _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText &
                            _salaryNoteFortyFiveText & _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText &
                            _salaryNoteFortyNineText & _salaryNoteFiftyText & _salaryNoteFiftyOneText & _salaryNoteFiftyTwoText &
                            _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText & _salaryNoteFiftySixText &
                            _salaryNoteFiftySevenText & _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText &
                            _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        ' Both counters advance only when a line is written. After three lines,
                        ' RowCounter.RecordNumber is intLastSlno + 4 and intUpperRange is 4.
                        RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                        ' A counter kept as a Double, so CStr gives "2", "3" and so on, with no
                        ' decimals.
                        intUpperRange = intUpperRange + 1
                        ' Leaves _excessAmount one above the number of lines written, so three
                        ' lines leave 4. If no row matches, the field is not touched.
                        _excessAmount = intUpperRange
                    End If
                End If
            Next
            ' Returns the lines in sheet order. Sections entries are not part of this text.
            Return strXmlCode.ToString
        Catch ex As Exception
            ' Reports the error to the user instead of passing it to the caller.
            MsgBox(ex.Message.ToString)
        End Try
    End Function

End Class
