Imports System.Xml.XPath
Imports System.Text
Imports MySql.Data.MySqlClient
Imports Scripting
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System.Data.OleDb
Imports DevExpress.Spreadsheet.Functions
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds one text line per deductee row of AppStartup.SummarySheet. Rows with no positive
    ''' amount become error entries stored in Sections; rows whose column 18 rate equals rateVal
    ''' become regular entries held in form fields. Returns Nothing when any step throws, after the
    ''' message box is shown.
    ''' </summary>
    Private Function BuildReport(gstinNo As Double, rateVal As Double, Optional Header As String = "", Optional _salaryRevisionText As String = "", Optional stateCode As Double = 0, Optional ByRef _hasHeader As Boolean = False, Optional ByVal _isConsolidated As Boolean = False) As String
        ' Stays Nothing until the single assignment after the loop, so an exception on any row
        ' leaves it unset.
        Dim gstnReport As String = Nothing
        ' Holds the whole number parsed from the revision text just below.
        Dim receivedChksum As Integer
        ' Counter shown in the wait message. It gets its real starting value from stateCode before
        ' the loop, and only error entries advance it.
        Dim i_CellNo As Integer
        ' Serial written into field twenty-five of each entry. It is a Double but only ever holds
        ' whole values here, so CStr gives text such as "1" or "2" with no decimal part.
        Dim m_vno As Double
        ' Local to each call, so it starts False every time and cannot carry over from an earlier
        ' call.
        Dim errOccured As Boolean = False
        ' Everything from the revision-text parse to the final ToString sits inside this Try. A
        ' failing CDate, FormatNumber, CDbl or CInt on any row ends the whole scan at that row.
        Try

            ' Replace with a start of 1 and the default count removes every occurrence of the
            ' decoded text. Val then reads the leading number and CInt rounds it to even, so
            ' "12.5" becomes 12 and "13.5" becomes 14. A value beyond the Integer range throws and
            ' is caught below.
            receivedChksum = CInt(Val(Replace(_salaryRevisionText, StringDecoder.ReadString(206), "", 1)))

            i_CellNo = 0

            ' Receives the String array that Split returns. Typing it as Object lets UBound and
            ' the indexed reads in the join loops work on it through late binding.
            Dim ArrTemp As Object
            ' Scratch text with two roles: first the joined columns 25 to 31, then, on the error
            ' path, the whole line. The error path copies it into field sixty-one before the join
            ' overwrites it, so that order must stay.
            Dim str As String
            ' Holds the raw column 2 text of the current row for the three-code test. Each path
            ' assigns it before that test reads it, so a value left from an earlier row is never
            ' compared.
            Dim cellName As String = ""
            ' Built from the split parts of column 4, with one space placed before each part.
            Dim cellValue As String
            ' Collects the lines of both kinds of entry in the order their rows appear on the
            ' sheet. Nothing leaves the method until the loop has finished.
            Dim stringBld As New StringBuilder
            ' The serial restarts at 1 on every call, while stateCode continues from the value the
            ' caller passes.
            m_vno = 1
            Dim oFileSys As New FileSystemObject
            ' BottomRowIndex is the zero-based index of the last used row, and the loop runs up to
            ' and including it; with data in rows 0 to 9 it is 9, so rows 2 to 9 are scanned. With
            ' fewer than three used rows the loop body never runs and an empty string is returned.
            Dim totalRows As Integer = AppStartup.SummarySheet.GetDataRange().BottomRowIndex
            ' The wait message counter starts from stateCode and advances only for error entries.
            i_CellNo = CInt(stateCode)
            ' Shared by both date columns and both kinds of entry. Each use assigns it again
            ' before reading, so no date carries over from one field to the next.
            Dim dateValue As Date
            Dim dateText As String
            ' Rows 0 and 1 are never read. The loop counter is LicenseValidator.RetryCount, so its
            ' final row index remains there after the method returns.
            For LicenseValidator.RetryCount = 2 To totalRows

                ' Appending "" makes the text non-null before Val; Val gives 0 for blank or
                ' non-numeric text, so such rows take this branch.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") <= 0 Then
                    ' In consolidated mode errOccured starts False and is set only inside this
                    ' branch, so the branch never runs and no error entries are written; outside
                    ' consolidated mode every row with a zero, negative or non-numeric amount in
                    ' column 8 is written as an error entry.
                    If _isConsolidated = False Or errOccured = True Then
                        ' A row blank in both columns 0 and 4 ends the scan, so rows after the
                        ' first such row are never read.
                        If (AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim() = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim() = "") Then
                            Exit For
                        Else
                            ' Set True by the first error entry and never set back to False in
                            ' this method, so once set it stays True after the call returns.
                            _isTemplateLoaded = True
                            errOccured = True
                            ' The message shows the counter before it is incremented, and regular
                            ' rows move stateCode but not this counter. Starting at 5, an error
                            ' row shows 5 with field 5; a regular row then takes field 6; the next
                            ' error row shows 6 but gets field 7.
                            AppStartup.ShowWaitMessage(StringDecoder.ReadString(86303) & CStr(i_CellNo))
                            i_CellNo += 1
                            ' Grows Sections by one slot per error entry, copying the array each
                            ' time; InitialMatchCount must index the new last slot and is advanced
                            ' only after the line is built.
                            ReDim Preserve Sections(InitialMatchCount)
                            ' stateCode and m_vno are shared by both kinds of entry, so numbering
                            ' runs in sheet order across them. Starting at stateCode 5 and m_vno
                            ' 1, an error row gets 5 and 1 and the next regular row gets 6 and 2.
                            Sections(InitialMatchCount)._salaryNoteTwentyOneText = CStr(stateCode) & TextHelper.RegGstIn()
                            ' Uses the same decoded text as regular entries, so field twenty-two
                            ' is identical on every line of both kinds.
                            Sections(InitialMatchCount)._salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.RegGstIn()
                            ' Header is copied unchanged into every entry of both kinds; only
                            ' regular lines later have the three removals applied to it.
                            Sections(InitialMatchCount)._salaryNoteTwentyThreeText = Header & TextHelper.RegGstIn()
                            ' Appended as given, with no TextHelper.RegGstIn() suffix; this holds
                            ' for regular entries too.
                            Sections(InitialMatchCount)._salaryNoteTwentyFourText = _salaryRevisionText
                            Sections(InitialMatchCount)._salaryNoteTwentyFiveText = CStr(m_vno) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.RegGstIn()
                            ' An empty value still takes the TextHelper.RegGstIn() suffix, so each
                            ' blank keeps its place and every line has the same field positions
                            ' whatever the row holds.
                            Sections(InitialMatchCount)._salaryNoteTwentySevenText = "" & TextHelper.RegGstIn()
                            ' Column 1 here, and column 2 below, are only trimmed; otherwise they
                            ' are copied as the cell's display text shows them.
                            Sections(InitialMatchCount)._salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteTwentyNineText = "" & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteThirtyOneText = "" & TextHelper.RegGstIn()
                            ' Column 3 goes through AppStartup.FormatAmountToWidth with a width of
                            ' 10 before the suffix is added; regular entries use the same call and
                            ' width.
                            Sections(InitialMatchCount)._salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.RegGstIn()
                            ' Column 4 is stripped of three substrings, split on the separator
                            ' with a case-insensitive match, then rejoined with single spaces
                            ' below, so parts P1 and P2 become "P1 P2". Split of an empty string
                            ' gives one empty part, so the inner loop always runs at least once.
                            ArrTemp = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), , CompareMethod.Text)
                            cellName = ""
                            ' Compared later against three codes to decide whether the detail
                            ' fields are filled.
                            cellName = TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText)
                            cellValue = ""
                            ' Each pass puts one space before a part, so the text starts with a
                            ' space that the Trim below removes. An empty part still adds its
                            ' space.
                            For JJ As Double = 0 To UBound(ArrTemp, 1)
                                cellValue = cellValue & Space(1) & ArrTemp(JJ)
                            Next
                            ' Only the two ends are trimmed. Parts "A", "" and "B", produced by
                            ' two separators in a row, become "A  B" with two spaces inside.
                            cellValue = Trim(cellValue)
                            ' The same three removals that ran before the split run again over the
                            ' rejoined text before the suffix is added.
                            Sections(InitialMatchCount)._salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(cellValue), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.RegGstIn()
                            ' FormatNumber with 2 decimals, a leading zero, no parentheses and no
                            ' grouping turns 1234.5 into "1234.50"; text that is not numeric
                            ' throws and aborts the whole report.
                            Sections(InitialMatchCount)._salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                            ' Columns 11, 12, 13, 15 and then 5 use the same two-decimal format as
                            ' column 10. FormatNumber converts the text with the current culture,
                            ' so a shown "1,234.5" becomes "1234.50" where that culture groups
                            ' digits with commas.
                            Sections(InitialMatchCount)._salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteThirtyEightText = "" & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteFortyText = "" & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteFortyOneText = "" & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                            ' CDate parses the displayed text by the current culture's date rules.
                            ' A blank or unreadable column 6 throws here, which ends the scan and
                            ' returns Nothing for the whole report.
                            dateValue = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText)
                            ' The date is rendered with a decoded format string, then the same
                            ' three decoded substrings are removed from the result. Both date
                            ' columns in both kinds of entry use this same format and these same
                            ' removals.
                            dateText = dateValue.ToString(StringDecoder.ReadString(83842))
                            Sections(InitialMatchCount)._salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(dateText, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.RegGstIn()
                            ' A blank column 14 gives an empty field here instead of a date
                            ' conversion.
                            If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText.ToString() <> "" Then
                                dateValue = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText)
                                dateText = dateValue.ToString(StringDecoder.ReadString(83842))
                                Sections(InitialMatchCount)._salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(dateText, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.RegGstIn()
                            Else
                                Sections(InitialMatchCount)._salaryNoteFortyFourText = "" & TextHelper.RegGstIn()
                            End If
                            Sections(InitialMatchCount)._salaryNoteFortyFiveText = "" & TextHelper.RegGstIn()
                            ' Four decimals for column 8, against two for the other amounts, so 0
                            ' becomes "0.0000".
                            Sections(InitialMatchCount)._salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteFortySevenText = "" & TextHelper.RegGstIn()
                            ' AppStartup.VersionText must parse as a number; CDbl throws
                            ' otherwise. Years after 2012 leave the column 7 field blank.
                            If CDbl(AppStartup.VersionText) > 2012 Then
                                Sections(InitialMatchCount)._salaryNoteFortyEightText = "" & TextHelper.RegGstIn()
                            Else
                                Sections(InitialMatchCount)._salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.RegGstIn()
                            End If
                            Sections(InitialMatchCount)._salaryNoteFortyNineText = "" & TextHelper.RegGstIn()
                            ' Column 19 is copied trimmed into field fifty. Columns 9, 16 and 17
                            ' are not read anywhere in this method.
                            Sections(InitialMatchCount)._salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteFiftyOneText = "" & TextHelper.RegGstIn()
                            Sections(InitialMatchCount)._salaryNoteFiftyTwoText = "" & TextHelper.RegGstIn()
                            ' This clears the form-level field, not the one on the new Sections
                            ' entry. The entry's own field is always set by one of the two version
                            ' checks below, because every numeric version is either above 2012 or
                            ' below 2013.
                            _salaryNoteFiftyThreeText = ""
                            ' Kept on the section but carries no delimiter and is not part of the
                            ' joined line.
                            Sections(InitialMatchCount).DefaultSectionName = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) & ""
                            ' For versions above 2012, columns 0 and 20 to 24 fill fields
                            ' fifty-three to fifty-eight. Column 0 passes through getSectionCode27
                            ' before trimming, while its plain trimmed text was stored just above
                            ' as DefaultSectionName.
                            If CDbl(AppStartup.VersionText) > 2012 Then
                                Sections(InitialMatchCount)._salaryNoteFiftyThreeText = Trim(getSectionCode27(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.RegGstIn()
                                Sections(InitialMatchCount).SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteFiftyFiveText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 21).DisplayText) & TextHelper.RegGstIn()
                                ' Column 22 passes through RowCounter.NormalizeText and column 24
                                ' through RowCounter.NormalizeCode, both after trimming. Regular
                                ' entries apply the same two calls to the same columns.
                                Sections(InitialMatchCount)._salaryNoteFiftySixText = RowCounter.NormalizeText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 22).DisplayText)) & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteFiftySevenText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 23).DisplayText) & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteFiftyEightText = RowCounter.NormalizeCode(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 24).DisplayText)) & TextHelper.RegGstIn()
                                ' Columns 25 to 31 are uppercased, trimmed and joined in that
                                ' order with the separator.
                                If CDbl(AppStartup.VersionText) >= 2016 Then
                                    str = ""
                                    ' Each part is uppercased and trimmed, and the running text is
                                    ' trimmed again after every append. That trim reaches only the
                                    ' two ends of the text and leaves the separators between parts
                                    ' alone.
                                    str = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 25).DisplayText))) & ""
                                    str = Trim(str)
                                    str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 26).DisplayText)))
                                    str = Trim(str)
                                    str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 27).DisplayText)))
                                    str = Trim(str)
                                    str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 28).DisplayText)))
                                    str = Trim(str)
                                    str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 29).DisplayText)))
                                    str = Trim(str)
                                    str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 30).DisplayText)))
                                    str = Trim(str)
                                    str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 31).DisplayText)))
                                    str = Trim(str)
                                    ' In error entries column 8 is at most zero, so the below-20
                                    ' test always holds there and only the column 2 code decides;
                                    ' the repeated year test is always true inside the enclosing
                                    ' block.
                                    If CDbl(AppStartup.VersionText) >= 2016 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText) < 20 And (Trim(cellName) = StringDecoder.ReadString(34445) Or Trim(cellName) = StringDecoder.ReadString(34466) Or Trim(cellName) = StringDecoder.ReadString(34487)) Then
                                        ' Field fifty-nine takes column 34, sixty takes column 35,
                                        ' sixty-one takes the joined columns 25 to 31 and
                                        ' sixty-two takes column 36. Columns 32 and 33 are never
                                        ' read.
                                        Sections(InitialMatchCount)._salaryNoteFiftyNineText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 34).DisplayText))) & TextHelper.RegGstIn()
                                        Sections(InitialMatchCount)._salaryNoteSixtyText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 35).DisplayText))) & TextHelper.RegGstIn()
                                        Sections(InitialMatchCount)._salaryNoteSixtyOneText = str & TextHelper.RegGstIn()
                                        Sections(InitialMatchCount)._salaryNoteSixtyTwoText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 36).DisplayText))) & TextHelper.RegGstIn()
                                    Else
                                        ' When the test fails, all four fields are written empty
                                        ' with their suffixes, so the line keeps its field count.
                                        Sections(InitialMatchCount)._salaryNoteFiftyNineText = "" & TextHelper.RegGstIn()
                                        Sections(InitialMatchCount)._salaryNoteSixtyText = "" & TextHelper.RegGstIn()
                                        Sections(InitialMatchCount)._salaryNoteSixtyOneText = "" & TextHelper.RegGstIn()
                                        Sections(InitialMatchCount)._salaryNoteSixtyTwoText = "" & TextHelper.RegGstIn()
                                    End If
                                Else
                                    ' Reached for versions above 2012 but below 2016, where these
                                    ' four fields are always empty.
                                    Sections(InitialMatchCount)._salaryNoteFiftyNineText = "" & TextHelper.RegGstIn()
                                    Sections(InitialMatchCount)._salaryNoteSixtyText = "" & TextHelper.RegGstIn()
                                    Sections(InitialMatchCount)._salaryNoteSixtyOneText = "" & TextHelper.RegGstIn()
                                    Sections(InitialMatchCount)._salaryNoteSixtyTwoText = "" & TextHelper.RegGstIn()
                                End If
                            End If
                            ' Overwrites all ten later fields with blanks for years before 2013.
                            If CDbl(AppStartup.VersionText) < 2013 Then
                                ' For a version of 2012 or below, the block above does not run, so
                                ' this is the only place these ten fields are set on the new
                                ' entry.
                                Sections(InitialMatchCount)._salaryNoteFiftyThreeText = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount).SectionTitle = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteFiftyFiveText = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteFiftySixText = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteFiftySevenText = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteFiftyEightText = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteFiftyNineText = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteSixtyText = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteSixtyOneText = "" & TextHelper.RegGstIn()
                                Sections(InitialMatchCount)._salaryNoteSixtyTwoText = "" & TextHelper.RegGstIn()
                            End If
                            ' Field order here must match the order used for regular entries, with
                            ' SectionTitle between the fifty-three and fifty-five fields. Unlike
                            ' regular entries, this joined line is not passed through the three
                            ' removals as a whole.
                            str = Sections(InitialMatchCount)._salaryNoteTwentyOneText + Sections(InitialMatchCount)._salaryNoteTwentyTwoText + Sections(InitialMatchCount)._salaryNoteTwentyThreeText + Sections(InitialMatchCount)._salaryNoteTwentyFourText + Sections(InitialMatchCount)._salaryNoteTwentyFiveText + Sections(InitialMatchCount)._salaryNoteTwentySixText + Sections(InitialMatchCount)._salaryNoteTwentySevenText + Sections(InitialMatchCount)._salaryNoteTwentyEightText + Sections(InitialMatchCount)._salaryNoteTwentyNineText + Sections(InitialMatchCount)._salaryNoteThirtyText + Sections(InitialMatchCount)._salaryNoteThirtyOneText + Sections(InitialMatchCount)._salaryNoteThirtyTwoText + Sections(InitialMatchCount)._salaryNoteThirtyThreeText + Sections(InitialMatchCount)._salaryNoteThirtyFourText + Sections(InitialMatchCount)._salaryNoteThirtyFiveText
                            ' Continues from field thirty-six to field fifty, in the same order as
                            ' the regular line.
                            str = str + Sections(InitialMatchCount)._salaryNoteThirtySixText + Sections(InitialMatchCount)._salaryNoteThirtySevenText + Sections(InitialMatchCount)._salaryNoteThirtyEightText + Sections(InitialMatchCount)._salaryNoteThirtyNineText + Sections(InitialMatchCount)._salaryNoteFortyText + Sections(InitialMatchCount)._salaryNoteFortyOneText + Sections(InitialMatchCount)._salaryNoteFortyTwoText + Sections(InitialMatchCount)._salaryNoteFortyThreeText + Sections(InitialMatchCount)._salaryNoteFortyFourText + Sections(InitialMatchCount)._salaryNoteFortyFiveText + Sections(InitialMatchCount)._salaryNoteFortySixText + Sections(InitialMatchCount)._salaryNoteFortySevenText + Sections(InitialMatchCount)._salaryNoteFortyEightText + Sections(InitialMatchCount)._salaryNoteFortyNineText + Sections(InitialMatchCount)._salaryNoteFiftyText
                            ' Field fifty-two is followed by fifty-three, then SectionTitle, then
                            ' fifty-five to sixty-two, and a line break ends the entry.
                            str = str + Sections(InitialMatchCount)._salaryNoteFiftyOneText + Sections(InitialMatchCount)._salaryNoteFiftyTwoText + Sections(InitialMatchCount)._salaryNoteFiftyThreeText + Sections(InitialMatchCount).SectionTitle + Sections(InitialMatchCount)._salaryNoteFiftyFiveText + Sections(InitialMatchCount)._salaryNoteFiftySixText + Sections(InitialMatchCount)._salaryNoteFiftySevenText + Sections(InitialMatchCount)._salaryNoteFiftyEightText + Sections(InitialMatchCount)._salaryNoteFiftyNineText + Sections(InitialMatchCount)._salaryNoteSixtyText + Sections(InitialMatchCount)._salaryNoteSixtyOneText + Sections(InitialMatchCount)._salaryNoteSixtyTwoText + Environment.NewLine
                            ' Error lines and regular lines share one builder, so the report mixes
                            ' them in row order.
                            stringBld.Append(str)
                            ' stateCode is passed by value, so this increment and the one on the
                            ' regular path change only the local copy; the caller's value is the
                            ' same after the call.
                            stateCode += 1
                            m_vno += 1
                            ' Advanced after the line is built, so the next ReDim adds a fresh
                            ' slot. Neither Sections nor InitialMatchCount is reset here, so
                            ' repeated calls keep appending. Starting at 3, two error entries fill
                            ' slots 3 and 4 and leave it at 5.
                            InitialMatchCount += 1
                        End If
                    End If
                End If


                ' Sets _hasHeader when a row has a positive amount and a zero rate; it is never
                ' reset to False here, so the caller's starting value is kept when no row
                ' qualifies.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = 0 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then _hasHeader = True

                ' Checked again because rows with a positive amount, and every row in consolidated
                ' mode, skip the earlier check. A row blank in columns 0 and 4 ends the scan
                ' whichever path reached it.
                If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim() = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim() = "" Then
                    Exit For
                End If
                ' Val reads the shown text and stops at the first character it cannot use, so
                ' "1,234.00" gives 1 and a value with a leading currency sign gives 0. This test
                ' and the error test exclude each other, so a row yields at most one entry.
                If (Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "")) > 0 Then
                    ' A positive amount with a blank column 0 stops the whole scan rather than
                    ' skipping the row.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) = "" Then Exit For
                    ' Val reads the leading number, so "10" and "10.00" both equal a rateVal of
                    ' 10; rows with any other rate are skipped and do not advance the counters.
                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = rateVal Then
                        ' Regular entries are built in form-level fields rather than in Sections.
                        ' Each matching row overwrites them, so after the call they hold the last
                        ' regular row's values, if there was any.
                        _salaryNoteTwentyOneText = CStr(stateCode) & TextHelper.RegGstIn()
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.RegGstIn()
                        _salaryNoteTwentyThreeText = Header & TextHelper.RegGstIn()
                        _salaryNoteTwentyFourText = _salaryRevisionText
                        _salaryNoteTwentyFiveText = CStr(m_vno) & TextHelper.RegGstIn()
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.RegGstIn()
                        _salaryNoteTwentySevenText = "" & TextHelper.RegGstIn()
                        _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.RegGstIn()
                        _salaryNoteTwentyNineText = "" & TextHelper.RegGstIn()
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.RegGstIn()
                        _salaryNoteThirtyOneText = "" & TextHelper.RegGstIn()
                        _salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.RegGstIn()
                        ' Column 4 is cleaned, split and rejoined exactly as for error entries,
                        ' and cellName takes column 2 for the code test further down.
                        ArrTemp = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), , CompareMethod.Text)
                        cellName = ""
                        cellName = TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText)
                        cellValue = ""
                        For JJ As Double = 0 To UBound(ArrTemp, 1)
                            cellValue = cellValue & Space(1) & ArrTemp(JJ)
                        Next
                        cellValue = Trim(cellValue)
                        _salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(cellValue), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.RegGstIn()
                        ' Same two-decimal formatting as for error entries. A non-numeric amount
                        ' in any of these columns throws, and the Catch discards the report.
                        _salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                        _salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                        _salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                        _salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                        _salaryNoteThirtyEightText = "" & TextHelper.RegGstIn()
                        _salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                        _salaryNoteFortyText = "" & TextHelper.RegGstIn()
                        _salaryNoteFortyOneText = "" & TextHelper.RegGstIn()
                        _salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                        ' As for error entries, column 6 must hold a readable date; neither path
                        ' checks it for blanks.
                        dateValue = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText)
                        dateText = dateValue.ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(dateText, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.RegGstIn()
                        ' Column 14 is converted with no blank check here, unlike error entries,
                        ' so a blank or non-date cell throws and the Catch discards the whole
                        ' report.
                        dateValue = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText)
                        dateText = dateValue.ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(dateText, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.RegGstIn()
                        _salaryNoteFortyFiveText = "" & TextHelper.RegGstIn()
                        ' Column 8 is positive on this path, so 12.5 is written as "12.5000".
                        _salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.RegGstIn()
                        _salaryNoteFortySevenText = "" & TextHelper.RegGstIn()
                        ' Same version rule as for error entries: above 2012, column 7 is left out
                        ' and the field is blank.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteFortyEightText = "" & TextHelper.RegGstIn()
                        Else
                            _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.RegGstIn()
                        End If
                        _salaryNoteFortyNineText = "" & TextHelper.RegGstIn()
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.RegGstIn()
                        _salaryNoteFiftyOneText = "" & TextHelper.RegGstIn()
                        _salaryNoteFiftyTwoText = "" & TextHelper.RegGstIn()
                        _salaryNoteFiftyThreeText = ""
                        ' Error entries use two separate checks where this uses If/Else, but both
                        ' give the same result: any version below 2013 blanks the six fields on
                        ' either path.
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            _salaryNoteFiftyThreeText = "" & TextHelper.RegGstIn()
                            ' SectionTitle here is the form-level field. It is placed between
                            ' fields fifty-three and fifty-five in the joined line.
                            SectionTitle = "" & TextHelper.RegGstIn()
                            _salaryNoteFiftyFiveText = "" & TextHelper.RegGstIn()
                            _salaryNoteFiftySixText = "" & TextHelper.RegGstIn()
                            _salaryNoteFiftySevenText = "" & TextHelper.RegGstIn()
                            _salaryNoteFiftyEightText = "" & TextHelper.RegGstIn()
                        Else
                            ' Columns 0 and 20 to 24 go through the same calls as for error
                            ' entries.
                            _salaryNoteFiftyThreeText = Trim(getSectionCode27(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.RegGstIn()
                            SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.RegGstIn()
                            _salaryNoteFiftyFiveText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 21).DisplayText) & TextHelper.RegGstIn()
                            _salaryNoteFiftySixText = RowCounter.NormalizeText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 22).DisplayText)) & TextHelper.RegGstIn()
                            _salaryNoteFiftySevenText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 23).DisplayText) & TextHelper.RegGstIn()
                            _salaryNoteFiftyEightText = RowCounter.NormalizeCode(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 24).DisplayText)) & TextHelper.RegGstIn()
                        End If
                        ' Before 2016 the four fields below are written empty.
                        If CDbl(AppStartup.VersionText) >= 2016 Then
                            str = ""
                            str = ""
                            ' Columns 25 to 31 are joined the same way as for error entries, and
                            ' the result is kept in str for field sixty-one.
                            str = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 25).DisplayText))) & ""
                            str = Trim(str)
                            str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 26).DisplayText)))
                            str = Trim(str)
                            str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 27).DisplayText)))
                            str = Trim(str)
                            str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 28).DisplayText)))
                            str = Trim(str)
                            str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 29).DisplayText)))
                            str = Trim(str)
                            str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 30).DisplayText)))
                            str = Trim(str)
                            str = str & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 31).DisplayText)))
                            str = Trim(str)
                            ' On this path column 8 is already above zero. The detail fields are
                            ' filled only for an amount strictly between 0 and 20 with one of the
                            ' three column 2 codes: an amount of 15 qualifies, while 20 or 25 does
                            ' not.
                            If CDbl(AppStartup.VersionText) >= 2016 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText) < 20 And (Trim(cellName) = StringDecoder.ReadString(34445) Or Trim(cellName) = StringDecoder.ReadString(34466) Or Trim(cellName) = StringDecoder.ReadString(34487)) Then
                                _salaryNoteFiftyNineText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 34).DisplayText))) & TextHelper.RegGstIn()
                                _salaryNoteSixtyText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 35).DisplayText))) & TextHelper.RegGstIn()
                                _salaryNoteSixtyOneText = str & TextHelper.RegGstIn()
                                _salaryNoteSixtyTwoText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 36).DisplayText))) & TextHelper.RegGstIn()
                            Else
                                _salaryNoteFiftyNineText = "" & TextHelper.RegGstIn()
                                _salaryNoteSixtyText = "" & TextHelper.RegGstIn()
                                _salaryNoteSixtyOneText = "" & TextHelper.RegGstIn()
                                _salaryNoteSixtyTwoText = "" & TextHelper.RegGstIn()
                            End If
                        Else
                            ' Any version below 2016 lands here and gets four empty fields.
                            _salaryNoteFiftyNineText = "" & TextHelper.RegGstIn()
                            _salaryNoteSixtyText = "" & TextHelper.RegGstIn()
                            _salaryNoteSixtyOneText = "" & TextHelper.RegGstIn()
                            _salaryNoteSixtyTwoText = "" & TextHelper.RegGstIn()
                        End If

                        ' The three removals run over the whole joined line, including Header and
                        ' the revision text.
                        stringBld.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText + _salaryNoteTwentyTwoText + _salaryNoteTwentyThreeText + _salaryNoteTwentyFourText + _salaryNoteTwentyFiveText + _salaryNoteTwentySixText + _salaryNoteTwentySevenText + _salaryNoteTwentyEightText + _salaryNoteTwentyNineText + _salaryNoteThirtyText + _salaryNoteThirtyOneText + _salaryNoteThirtyTwoText + _salaryNoteThirtyThreeText + _salaryNoteThirtyFourText +
                            _salaryNoteThirtyFiveText + _salaryNoteThirtySixText + _salaryNoteThirtySevenText + _salaryNoteThirtyEightText + _salaryNoteThirtyNineText + _salaryNoteFortyText + _salaryNoteFortyOneText + _salaryNoteFortyTwoText + _salaryNoteFortyThreeText + _salaryNoteFortyFourText + _salaryNoteFortyFiveText + _salaryNoteFortySixText + _salaryNoteFortySevenText + _salaryNoteFortyEightText +
                            _salaryNoteFortyNineText + _salaryNoteFiftyText + _salaryNoteFiftyOneText + _salaryNoteFiftyTwoText + _salaryNoteFiftyThreeText + SectionTitle + _salaryNoteFiftyFiveText + _salaryNoteFiftySixText + _salaryNoteFiftySevenText + _salaryNoteFiftyEightText + _salaryNoteFiftyNineText + _salaryNoteSixtyText + _salaryNoteSixtyOneText + _salaryNoteSixtyTwoText,
                            StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)

                        ' Counts regular entries written for years after 2012 when rateVal is two
                        ' below AppStartup.TaxRate; with a TaxRate of 20 that is a rateVal of 18.
                        If CDbl(AppStartup.VersionText) > 2012 And rateVal = AppStartup.TaxRate - 2 Then
                            ' RowCounter.ErrorFlag is never reset by this method, so it keeps
                            ' counting across calls.
                            RowCounter.ErrorFlag += 1
                        End If
                        ' As on the error path, these increments stay local: stateCode is passed
                        ' by value and m_vno is a local variable, so the caller sees neither.
                        stateCode += 1
                        m_vno += 1
                        ' Holds the next serial number, not the last one used: after three entries
                        ' starting from 1 it holds 4. Only regular entries update it.
                        _excessAmount = m_vno
                    End If
                End If
            Next
            ' The text is produced only after the loop ends, so an exception on any row discards
            ' every line, while the Sections entries and counters already changed stay changed.
            gstnReport = stringBld.ToString()

        Catch ex As Exception
            ' Only the exception's message is shown and nothing is rethrown. The caller learns of
            ' the failure only from the Nothing result.
            MsgBox(ex.Message.ToString)
        End Try
        ' An empty string when no row qualified, Nothing after an exception.
        Return gstnReport
    End Function
End Class
