' Reads the summary worksheet row by row from its third row and turns rows into records whose
' fields are trimmed or formatted cell values, each followed by TextHelper.FieldSeparator. Rows
' whose column 8 amount is zero, blank or negative are stored field by field in the shared
' Sections array at slot InitialMatchCount. Matching rows are assembled in the form's own
' _salaryNote fields, then joined, cleaned and appended to a StringBuilder as one line. Numbering
' runs through RowCounter.RecordNumber, which is reset from lastLineNumber at the start and ends
' one past the last written record. Sections, InitialMatchCount, _isConsolidated, _excessAmount,
' the row index in LicenseValidator.RetryCount and the form fields all keep their changes after
' the call, even when it fails part way.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Builds one text line per spreadsheet row that has a positive amount and whose column 18
    ''' equals challanSerial, numbering lines from lastLineNumber + 1. Rows with no positive amount go into
    ''' Sections instead. Returns the joined lines, or Nothing if any cell fails to convert.
    ''' </summary>
    Private Function BuildReportText3(challanSerial As Integer, inDateTo As String, lastLineNumber As Integer, _
                                  Optional inDateFrom As String = "", _
                                  Optional istrTANFrom As Boolean = False, _
                                  Optional istrCheckMonthYear As Boolean = False) As String
        ' Holds the address built from columns 25 to 31 for a collected row, rebuilt from empty
        ' for each such row.
        Dim strFullAddress As String
        ' Starts False on every call and turns True once a row has been collected, which keeps
        ' collection going for later zero-amount rows in this call after _isConsolidated has also
        ' become True.
        Dim blnChecked As Boolean
        Dim strSecFormText As String
        ' Despite its name and type, blnShow counts entries: it starts at 1 and rises by one per
        ' written row, and its whole-number value prints without decimals, so CStr of 3.0 gives
        ' "3".
        Dim blnShow As Double

        ' One Try wraps the whole row loop, so an exception in any row also stops every remaining
        ' row.
        Try

            strSecFormText = ""
            ' Receives the array returned by Split, which the rejoin loops then index.
            Dim strSectionCode As Object
            Dim strWords As String
            ' Collects each written line, each ending in Environment.NewLine, and becomes the
            ' return value.
            Dim str As New System.Text.StringBuilder()
            blnShow = 1
            ' Record numbers continue after lastLineNumber earlier records, so the first written row is
            ' numbered lastLineNumber + 1.
            RowCounter.RecordNumber = lastLineNumber + 1
            Dim FSO As New Scripting.FileSystemObject
            Dim intWord As Double
            ' Reading starts at row index 2 and ends at the last row of the data range. The
            ' row index is held in LicenseValidator.RetryCount rather than a local, so after the
            ' loop it holds the row where reading stopped.
            For LicenseValidator.RetryCount = 2 To AppStartup.SummarySheet.GetDataRange.BottomRowIndex

                ' Val reads only a leading number and gives 0 for blank or non-numeric text, and
                ' appending "" turns a Nothing display text into an empty string, so blank, zero,
                ' negative and non-numeric amounts all pass the first test. Collection also needs
                ' _isConsolidated to be False on entry or a row already collected in this call; if
                ' _isConsolidated is True on entry, no row is collected at all.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") <= 0 AndAlso (Not _isConsolidated Or blnChecked) Then
                    ' A row blank in both column 0 and column 4 ends the data. Leaving here comes
                    ' before the row is stored, and it leaves LicenseValidator.RetryCount on that
                    ' row.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim() = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim() = "" Then
                        Exit For
                    End If
                    ' Once set, _isConsolidated stays True after the method returns.
                    _isConsolidated = True
                    blnChecked = True

                    ' ReDim Preserve raises Sections to an upper bound equal to InitialMatchCount
                    ' and keeps earlier entries, so the new slot exists. With InitialMatchCount =
                    ' 3 the array holds indexes 0 to 3, and index 3 is filled.
                    ReDim Preserve Sections(InitialMatchCount)
                    ' A collected row takes the current record number but does not advance it, so
                    ' it carries the same number as the next row written to the output. With
                    ' lastLineNumber = 5 and a collected row before the first written row, both show 6.
                    Sections(InitialMatchCount)._salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.FieldSeparator()
                    ' Fixed text comes from StringDecoder.ReadString with a numeric key. The same
                    ' keys appear in the written-row branch, so both kinds of record carry the
                    ' same constant fields.
                    Sections(InitialMatchCount)._salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteTwentyThreeText = inDateTo & TextHelper.FieldSeparator()
                    ' No separator is appended after inDateFrom, so its text runs straight into
                    ' the next field. With the default empty inDateFrom, the separator after
                    ' inDateTo is followed directly by the entry count.
                    Sections(InitialMatchCount)._salaryNoteTwentyFourText = inDateFrom
                    ' The count written here is the number of rows written so far plus one, so a
                    ' collected row met before any written row shows 1.
                    Sections(InitialMatchCount)._salaryNoteTwentyFiveText = CStr(blnShow) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteTwentySevenText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteTwentyNineText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteThirtyOneText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.FieldSeparator()
                    ' Column 4 is cleaned of three strings, then split on another fixed string
                    ' with case-insensitive comparison and no limit on the number of pieces (-1).
                    strSectionCode = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                    strSecFormText = ""
                    ' This text from column 2 is compared further down against three fixed
                    ' strings, and the result decides whether the address fields are filled.
                    strSecFormText = TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText)
                    strWords = ""
                    ' Rejoining with one space per piece and trimming swaps each separator for a
                    ' single space. An empty piece from two adjacent separators still adds a
                    ' space, so pieces "a", "", "b" become "a  b".
                    For intWord = 0 To UBound(strSectionCode)
                        strWords = strWords & Space(1) & strSectionCode(intWord)
                    Next
                    strWords = Trim(strWords)
                    Sections(InitialMatchCount)._salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(strWords), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.FieldSeparator()
                    ' These FormatNumber arguments give two decimals, a leading zero below one, no
                    ' parentheses for negatives and no digit grouping, so "1234.5" becomes
                    ' "1234.50" and ".5" becomes "0.50". A blank or non-numeric cell makes
                    ' FormatNumber throw, which ends the call through the handler.
                    Sections(InitialMatchCount)._salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteThirtyEightText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteFortyText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteFortyOneText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    ' Column 6 must hold text that CDate can read as a date under the current
                    ' culture, or the call ends through the handler. Three strings are then
                    ' removed from the formatted date.
                    Sections(InitialMatchCount)._salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText).ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                    ' Column 14 is optional for a collected row: an empty cell gives an empty
                    ' field instead of reaching CDate.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText.ToString() <> "" Then
                        Sections(InitialMatchCount)._salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText).ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                    Else
                        Sections(InitialMatchCount)._salaryNoteFortyFourText = "" & TextHelper.FieldSeparator()
                    End If
                    Sections(InitialMatchCount)._salaryNoteFortyFiveText = "" & TextHelper.FieldSeparator()
                    ' The amount uses four decimals instead of two, so 0 is written as "0.0000"; a
                    ' non-numeric cell throws just as it does for the two-decimal fields.
                    Sections(InitialMatchCount)._salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteFortySevenText = "" & TextHelper.FieldSeparator()
                    ' AppStartup.VersionText is compared as a number and selects the record
                    ' layout: column 7 is carried only at 2012 or lower.
                    If AppStartup.VersionText > 2012 Then
                        Sections(InitialMatchCount)._salaryNoteFortyEightText = "" & TextHelper.FieldSeparator()
                    Else
                        Sections(InitialMatchCount)._salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.FieldSeparator()
                    End If
                    Sections(InitialMatchCount)._salaryNoteFortyNineText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteFiftyOneText = "" & TextHelper.FieldSeparator()
                    Sections(InitialMatchCount)._salaryNoteFiftyTwoText = "" & TextHelper.FieldSeparator()
                    _salaryNoteFiftyThreeText = ""
                    ' DefaultSectionName keeps the trimmed column 0 text with no separator after
                    ' it, unlike the record fields around it.
                    Sections(InitialMatchCount).DefaultSectionName = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) & ""
                    If AppStartup.VersionText > 2012 Then
                        ' Above 2012 a collected row takes _salaryNoteFiftyThreeText from
                        ' getSectionCode27 applied to column 0, while a written row uses
                        ' getSectionCodeFY2013 for the same field. The fields up to
                        ' _salaryNoteFiftyEightText come from columns 20 to 24.
                        Sections(InitialMatchCount)._salaryNoteFiftyThreeText = Trim(getSectionCode27(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftyFiveText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 21).DisplayText) & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftySixText = RowCounter.FrmHFStr(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 22).DisplayText)) & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftySevenText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 23).DisplayText) & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftyEightText = RowCounter.FrmHFRemarks(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 24).DisplayText)) & TextHelper.FieldSeparator()
                        ' From 2016 on, the seven address columns 25 through 31 are uppercased,
                        ' trimmed and joined with the same fixed string used to split column 4.
                        If AppStartup.VersionText >= 2016 Then
                            strFullAddress = ""
                            ' The running address is trimmed after each part is added, so spaces
                            ' never build up at either end between steps.
                            strFullAddress = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 25).DisplayText))) & ""
                            strFullAddress = Trim(strFullAddress)
                            strFullAddress = strFullAddress & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 26).DisplayText)))
                            strFullAddress = Trim(strFullAddress)
                            strFullAddress = strFullAddress & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 27).DisplayText)))
                            strFullAddress = Trim(strFullAddress)
                            strFullAddress = strFullAddress & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 28).DisplayText)))
                            strFullAddress = Trim(strFullAddress)
                            strFullAddress = strFullAddress & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 29).DisplayText)))
                            strFullAddress = Trim(strFullAddress)
                            strFullAddress = strFullAddress & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 30).DisplayText)))
                            strFullAddress = Trim(strFullAddress)
                            strFullAddress = strFullAddress & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 31).DisplayText)))
                            strFullAddress = Trim(strFullAddress)
                            ' The four extra fields are filled only when the column 8 amount is
                            ' below 20 and the column 2 text equals one of three fixed strings.
                            ' Collected rows always have an amount of zero or less, so only the
                            ' text test can fail here.
                            If AppStartup.VersionText >= 2016 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText) < 20 And (Trim(strSecFormText) = StringDecoder.ReadString(34445) Or Trim(strSecFormText) = StringDecoder.ReadString(34466) Or Trim(strSecFormText) = StringDecoder.ReadString(34487)) Then
                                Sections(InitialMatchCount)._salaryNoteFiftyNineText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 34).DisplayText))) & TextHelper.FieldSeparator()
                                Sections(InitialMatchCount)._salaryNoteSixtyText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 35).DisplayText))) & TextHelper.FieldSeparator()
                                Sections(InitialMatchCount)._salaryNoteSixtyOneText = strFullAddress & TextHelper.FieldSeparator()
                                Sections(InitialMatchCount)._salaryNoteSixtyTwoText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 36).DisplayText))) & TextHelper.FieldSeparator()
                            Else
                                Sections(InitialMatchCount)._salaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                                Sections(InitialMatchCount)._salaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                                Sections(InitialMatchCount)._salaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                                Sections(InitialMatchCount)._salaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()
                            End If
                        End If
                    End If
                    ' At 2012 or lower, every field from _salaryNoteFiftyThreeText to
                    ' _salaryNoteSixtyTwoText is blank. Above 2012 but below 2016, this method
                    ' does not assign the four fields from _salaryNoteFiftyNineText on.
                    If AppStartup.VersionText < 2013 Then
                        Sections(InitialMatchCount)._salaryNoteFiftyThreeText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount).SectionTitle = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftyFiveText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftySixText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftySevenText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftyEightText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                        Sections(InitialMatchCount)._salaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()
                    End If

                    ' InitialMatchCount names the next free slot, and this method never resets it,
                    ' so Sections grows with every collected row.
                    InitialMatchCount = InitialMatchCount + 1
                End If

                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = 0 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then
                    istrTANFrom = True
                End If

                ' This test runs for every row, including rows with an amount, so a row blank in
                ' both columns 0 and 4 ends the loop wherever it appears.
                If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim() = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim() = "" Then
                    Exit For
                End If

                ' A row with an amount but a blank column 0 also ends reading, even when column 4
                ' holds text.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) = "" Then
                        Exit For
                    End If
                    ' Only rows whose column 18 matches challanSerial are written; other rows with an
                    ' amount are neither written nor collected.
                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = challanSerial Then

                        ' Written rows are built in the form's own fields, not in a Sections
                        ' entry. Each row overwrites the values of the previous one, and the last
                        ' written row's values remain after the call.
                        _salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.FieldSeparator()
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.FieldSeparator()
                        _salaryNoteTwentyThreeText = inDateTo & TextHelper.FieldSeparator()
                        _salaryNoteTwentyFourText = inDateFrom
                        _salaryNoteTwentyFiveText = CStr(blnShow) & TextHelper.FieldSeparator()
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.FieldSeparator()
                        _salaryNoteTwentySevenText = "" & TextHelper.FieldSeparator()
                        _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteTwentyNineText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.FieldSeparator()
                        ' Column 4 goes through the same remove, split and rejoin steps as for
                        ' collected rows.
                        strSectionCode = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                        strWords = ""
                        For intWord = 0 To UBound(strSectionCode)
                            strWords = strWords & Space(1) & strSectionCode(intWord)
                        Next
                        strWords = Trim(strWords)
                        _salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(strWords), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.FieldSeparator()
                        _salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyEightText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteFortyText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFortyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText).ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        ' Unlike the collected-row branch, column 14 is not tested for empty here,
                        ' so a written row needs a readable date in it or CDate throws and the
                        ' handler ends the call.
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText).ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        _salaryNoteFortyFiveText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteFortySevenText = "" & TextHelper.FieldSeparator()
                        If AppStartup.VersionText > 2012 Then
                            _salaryNoteFortyEightText = "" & TextHelper.FieldSeparator()
                        Else
                            _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.FieldSeparator()
                        End If
                        _salaryNoteFortyNineText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteFiftyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFiftyTwoText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFiftyThreeText = ""
                        ' In the later fields, written rows differ from collected rows. Above 2012
                        ' only _salaryNoteFiftyThreeText and SectionTitle are filled, from
                        ' getSectionCodeFY2013 and column 20. _salaryNoteFiftyFiveText through
                        ' _salaryNoteSixtyTwoText stay blank at every VersionText, so no address
                        ' reaches a written line.
                        If AppStartup.VersionText < 2013 Then
                            _salaryNoteFiftyThreeText = "" & TextHelper.FieldSeparator()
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

                        ' All 42 fields are joined in order, with SectionTitle between
                        ' _salaryNoteFiftyThreeText and _salaryNoteFiftyFiveText. The three fixed
                        ' strings are removed from the whole line before the line break is added,
                        ' so the removal cannot touch the break, and each line ends with a field
                        ' separator.
                        str.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText & _salaryNoteTwentyFiveText & _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _
                            _salaryNoteTwentyEightText & _salaryNoteTwentyNineText & _salaryNoteThirtyText & _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText & _salaryNoteThirtyThreeText & _
                            _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText & _salaryNoteThirtySixText & _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _
                            _salaryNoteFortyText & _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText & _salaryNoteFortyFiveText & _
                            _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText & _salaryNoteFortyNineText & _salaryNoteFiftyText & _salaryNoteFiftyOneText & _
                            _salaryNoteFiftyTwoText & _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText & _salaryNoteFiftySixText & _salaryNoteFiftySevenText & _
                            _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText & _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText, _
                            StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        ' The record number and the entry count move together and only for written
                        ' rows. After three written rows with lastLineNumber = 5, RecordNumber is 9 and
                        ' blnShow is 4.
                        RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                        blnShow = blnShow + 1 'This is the count of the total entries
                        ' _excessAmount is set to the count after each written row, so it ends one
                        ' above the number of rows written in this call, and it is left unchanged
                        ' when no row is written.
                        _excessAmount = blnShow

                    End If
                End If
            Next

            ' The text holds only written rows, or is empty if no row matched; collected rows
            ' reach the caller only through Sections.
            Return str.ToString()
        Catch ex As Exception
            ' The exception message is shown in a box, and the function then ends without a
            ' Return. Lines built so far are dropped, but RecordNumber, Sections,
            ' InitialMatchCount, _isConsolidated and the form fields keep every change already
            ' made.
            Dim Msg As String
            Msg = ex.Message.ToString
            MsgBox(Msg)

        End Try

    End Function
End Class
