' Builds the text of one challan's record lines from the rows of AppStartup.SummarySheet, scanning
' from the second row down and stopping early at blank rows. Rows whose column 9 is not positive
' are copied field by field into the shared Sections array, counted by InitialMatchCount. Rows
' with a positive column 9 whose column 19 equals FID are written into the form's _salaryNote
' fields, joined in a fixed order and appended to the returned text. RowCounter.RecordNumber
' starts one past RowPos, advances once per appended record and is handed on to BuildSheetReport
' for a closing section. RowCounter.ErrorFlag, _excessAmount and _isTemplateLoaded keep their
' values after the call returns.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' FID selects which rows are emitted as records, chnNo and chnDt are copied into every record,
    ''' and RowPos is the record number already used before this challan. approve is ByVal, so
    ''' setting it inside the loop only changes what is passed to BuildSheetReport. The result is
    ''' the concatenated record text, or Nothing if any step throws.
    ''' </summary>
    Private Function BuildReport(ByVal FID As Integer, ByVal chnNo As String, ByVal RowPos As Integer, Optional ByVal chnDt As String = "", Optional ByVal approve As Boolean = False, Optional ByVal prchallan As Boolean = False) As String
        Try

            Dim NewsBuilder As New System.Text.StringBuilder
            Dim crrec As Double
            Dim T As Integer

            ' T is only used in the wait message. It is the challan date with its slashes removed,
            ' read as a number: "05/06/2020" becomes "05062020", which Val reads as 5062020. An
            ' empty chnDt gives 0.
            T = CInt(Val(Replace(chnDt, "/", "")))

            ' crrec is the sequence number written into each record. It starts at 1 and rises by
            ' one per appended record, so the third matching row is written as 3.
            crrec = 1
            ' InitialMatchCount is a form field, so resetting it here makes this call rebuild
            ' Sections from index 0. Entries left over from an earlier, longer call stay beyond
            ' the new count.
            InitialMatchCount = 0

            ' The first record written by this call is numbered one past RowPos. With RowPos 40,
            ' the first record is 41.
            RowCounter.RecordNumber = RowPos + 1


            Dim FS As New Scripting.FileSystemObject
            Dim row As Integer

            Dim RowCnt As Integer
            ' The loop runs up to the sheet's bottom data row. Blank rows can still end it
            ' earlier.
            RowCnt = AppStartup.SummarySheet.GetDataRange.BottomRowIndex

            Dim nameParts As Object
            Dim DedDetail As String
            Dim partIdx As Double
            Dim PanText As String
            Dim dtTDSDate As Date
            Dim DedDate As String
            Dim ChqDate As String

            Dim bpch As Boolean

            ' Every exit from this loop leaves the rows below unread. The text built so far is
            ' kept, and the closing section after the loop is still considered.
            For row = 2 To RowCnt

                ' This branch needs a column-9 value that Val reads as zero, negative or
                ' non-numeric. bpch starts False and is set only inside this branch, so when
                ' prchallan is True the condition stays False for every row.
                If Val(AppStartup.SummarySheet.Cells(row, 9).DisplayText & "") <= 0 AndAlso (prchallan = False Or bpch = True) Then
                    ' A blank column 0 ends the whole scan here, before the approve and record
                    ' checks below run for this row.
                    If AppStartup.SummarySheet.Cells(row, 0).DisplayText.Trim = "" Then
                        Exit For
                    Else
                        ' _isTemplateLoaded is set here and never cleared by this method. A True
                        ' left over from an earlier call therefore also counts in the closing test
                        ' after the loop.
                        _isTemplateLoaded = True
                        bpch = True
                        ' ReDim Preserve grows Sections by one slot for each stored row and keeps
                        ' the earlier entries. The new slot's index equals InitialMatchCount
                        ' before it is incremented.
                        ReDim Preserve Sections(CInt(InitialMatchCount))
                        ' Unlike the record branch, this branch does not advance RecordNumber or
                        ' crrec. Every stored section therefore carries the record number and
                        ' sequence number that the next emitted record will also get.
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentyOneText = RowCounter.RecordNumber & TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentyTwoText = StringDecoder.ReadString(961) + TextHelper.NewLine
                        ' The stored challan number has no line break, while the emitted record at
                        ' the matching step adds one. Code that joins Sections fields must allow
                        ' for this.
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentyThreeText = chnNo
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentyFourText = chnDt
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentyFiveText = crrec & TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentySixText = StringDecoder.ReadString(29881) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentySevenText = "" + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(row, 1).DisplayText) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteTwentyNineText = "" + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(row, 2).DisplayText) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtyOneText = "" + TextHelper.NewLine
                        ' Column 3 is padded through FormatAmountToWidth to width 10 here. The
                        ' record branch pads the same column with PreAddZero instead.
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(row, 3).DisplayText), 10) + TextHelper.NewLine

                        ' Before the split, the three bracket markers are removed from the
                        ' column-4 text. The text is then split on a decoded delimiter with
                        ' case-insensitive matching and a limit of -1, which allows any number of
                        ' parts.
                        nameParts = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(row, 4).DisplayText), "[DELETETHIS]", ""), "[NODISPLAY]", ""), "[NOMENU]", ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                        PanText = TextHelper.ToText(AppStartup.SummarySheet.Cells(row, 2).DisplayText)
                        DedDetail = ""
                        ' The parts are joined again with a single space in front of each part,
                        ' and the trailing Trim removes the leading space. For example, the parts
                        ' "A" and "B" become "A B".
                        For partIdx = 0 To UBound(nameParts)
                            DedDetail = DedDetail & Space(1) & nameParts(partIdx)
                        Next
                        DedDetail = Trim(DedDetail)
                        ' The markers are stripped a second time after the rejoin. The stored text
                        ' also gets its trailing line break here.
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(DedDetail), "[DELETETHIS]", ""), "[NODISPLAY]", ""), "[NOMENU]", "") & TextHelper.NewLine

                        ' FormatNumber gives two decimals, a leading zero and no digit grouping,
                        ' so "1234.5" becomes "1234.50". Unlike the record branch, a blank cell is
                        ' passed straight to FormatNumber.
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 14).DisplayText), 2, TriState.True, TriState.False, TriState.False) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtyEightText = "" + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 16).DisplayText), 2, TriState.True, TriState.False, TriState.False) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteFortyText = "" + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteFortyOneText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) + TextHelper.NewLine

                        ' Column 7 must hold text that CDate accepts. Any other value throws, and
                        ' the Catch below then ends the whole call.
                        dtTDSDate = CDate(AppStartup.SummarySheet.Cells(row, 7).DisplayText)
                        DedDate = dtTDSDate.ToString("dd/MM/yyyy")
                        ' The date is first normalised to dd/MM/yyyy. ReplaceText is then applied
                        ' three times with "/" and an empty replacement before the line break is
                        ' added.
                        Sections(CInt(InitialMatchCount)).SalaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(DedDate, "/", ""), "/", ""), "/", "") & TextHelper.NewLine

                        ' Column 15 is optional. When it is blank, the field becomes an empty line
                        ' instead of being parsed as a date.
                        If AppStartup.SummarySheet.Cells(row, 15).DisplayText.ToString <> "" Then
                            dtTDSDate = CDate(AppStartup.SummarySheet.Cells(row, 15).DisplayText)
                            ChqDate = dtTDSDate.ToString("dd/MM/yyyy")
                            Sections(CInt(InitialMatchCount)).SalaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(ChqDate, "/", ""), "/", ""), "/", "") & TextHelper.NewLine
                        Else
                            Sections(CInt(InitialMatchCount)).SalaryNoteFortyFourText = "" + TextHelper.NewLine
                        End If

                        Sections(CInt(InitialMatchCount)).SalaryNoteFortyFiveText = "" + TextHelper.NewLine
                        ' Column 9 is shown with four decimals here, while the record branch
                        ' formats it with a decoded format string.
                        Sections(CInt(InitialMatchCount)).SalaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 9).DisplayText), 4, TriState.True, TriState.False, TriState.False) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteFortySevenText = "" + TextHelper.NewLine

                        ' VersionText must parse as a number or CDbl throws. Above 2012, column 8
                        ' is left out of this field.
                        If CDbl(AppStartup.VersionText) > 2012 Then

                            Sections(CInt(InitialMatchCount)).SalaryNoteFortyEightText = "" + TextHelper.NewLine

                        Else
                            Sections(CInt(InitialMatchCount)).SalaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(row, 8).DisplayText) + TextHelper.NewLine

                        End If
                        Sections(CInt(InitialMatchCount)).SalaryNoteFortyNineText = "" + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(row, 20).DisplayText) + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteFiftyOneText = "" + TextHelper.NewLine
                        Sections(CInt(InitialMatchCount)).SalaryNoteFiftyTwoText = "" + TextHelper.NewLine

                        ' The form-level field 53 is cleared while a stored section is being
                        ' built, so the record assembly cannot reuse a value left from an earlier
                        ' record.
                        _salaryNoteFiftyThreeText = ""
                        ' DefaultSectionName keeps the trimmed column-0 key with no line break.
                        Sections(CInt(InitialMatchCount)).DefaultSectionName = Trim(AppStartup.SummarySheet.Cells(row, 0).DisplayText) + ""

                        ' These two tests are not an If/Else pair. A VersionText strictly between
                        ' 2012 and 2013, such as 2012.5, meets neither test, and the ten trailing
                        ' fields of this section are then not assigned.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftyThreeText = Trim(AppStartup.SummarySheet.Cells(row, 0).DisplayText) + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SectionTitle = Trim(AppStartup.SummarySheet.Cells(row, 21).DisplayText) + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftyFiveText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftySixText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftySevenText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftyEightText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftyNineText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteSixtyText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteSixtyOneText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteSixtyTwoText = "" + TextHelper.NewLine
                        End If
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftyThreeText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SectionTitle = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftyFiveText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftySixText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftySevenText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftyEightText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteFiftyNineText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteSixtyText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteSixtyOneText = "" + TextHelper.NewLine
                            Sections(CInt(InitialMatchCount)).SalaryNoteSixtyTwoText = "" + TextHelper.NewLine
                        End If
                        ' The count is advanced only after every field is filled, so the next
                        ' stored row takes the next slot.
                        InitialMatchCount = InitialMatchCount + 1

                    End If
                End If

                ' Each row can set approve, and once it is True no later row resets it. The flag
                ' takes effect only when it is passed to BuildSheetReport after the loop.
                If Val(AppStartup.SummarySheet.Cells(row, 18).DisplayText & "") = 0 And Val(AppStartup.SummarySheet.Cells(row, 8).DisplayText & "") > 0 Then
                    approve = True
                End If

                ' A row with both column 0 and column 4 blank ends the scan, even when earlier
                ' rows were only stored as sections.
                If AppStartup.SummarySheet.Cells(row, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(row, 4).DisplayText.Trim = "" Then
                    Exit For
                Else
                    ' Only rows with a positive column 9 can become records. Among those, only
                    ' rows whose column 19 reads as FID are emitted, and the rest are skipped
                    ' without stopping the loop.
                    If Val(AppStartup.SummarySheet.Cells(row, 9).DisplayText & "") > 0 Then
                        If Trim(AppStartup.SummarySheet.Cells(row, 0).DisplayText) = "" Then
                            Exit For
                        ElseIf Val(AppStartup.SummarySheet.Cells(row, 19).DisplayText & "") = FID Then

                            ' The wait message shows the numeric challan date T and the record
                            ' number about to be written.
                            AppStartup.ShowWaitMessage(StringDecoder.ReadString(86221) & T & StringDecoder.ReadString(86244) & RowCounter.RecordNumber)

                            ' From here on, the record is assembled in form-level fields rather
                            ' than in a Sections slot. Each field ends with a line break, except
                            ' where noted.
                            _salaryNoteTwentyOneText = RowCounter.RecordNumber & TextHelper.NewLine
                            _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) + TextHelper.NewLine
                            _salaryNoteTwentyThreeText = chnNo + TextHelper.NewLine
                            ' The challan date has no line break of its own, so it shares one
                            ' output line with the sequence number in the next field.
                            _salaryNoteTwentyFourText = chnDt
                            _salaryNoteTwentyFiveText = crrec & TextHelper.NewLine
                            _salaryNoteTwentySixText = StringDecoder.ReadString(29881) + TextHelper.NewLine
                            _salaryNoteTwentySevenText = "" + TextHelper.NewLine
                            _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(row, 1).DisplayText) + TextHelper.NewLine
                            _salaryNoteTwentyNineText = "" + TextHelper.NewLine
                            _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(row, 2).DisplayText) + TextHelper.NewLine
                            _salaryNoteThirtyOneText = "" + TextHelper.NewLine
                            ' Column 3 goes through PreAddZero with width 10, which differs from
                            ' the stored-section branch.
                            _salaryNoteThirtyTwoText = PreAddZero(Trim(AppStartup.SummarySheet.Cells(row, 3).DisplayText), 10) + TextHelper.NewLine
                            PanText = TextHelper.ToText(AppStartup.SummarySheet.Cells(row, 2).DisplayText)
                            ' Here column 4 is not split. The three markers are removed with
                            ' case-sensitive Replace calls, each with a count of -1 so that every
                            ' occurrence is replaced.
                            _salaryNoteThirtyThreeText = Replace(Replace(Replace(Trim(AppStartup.SummarySheet.Cells(row, 4).DisplayText), "[DELETETHIS]", "", 1, -1, CompareMethod.Binary), "[NODISPLAY]", "", 1, -1, CompareMethod.Binary), "[NOMENU]", "", 1, -1, CompareMethod.Binary) + TextHelper.NewLine

                            ' Amounts are formatted with FormatNumber, as in the stored-section
                            ' branch, so the same cell reads the same in both places. A blank cell
                            ' stays an empty field instead of reaching FormatNumber.
                            _salaryNoteThirtyFourText = If(Trim(AppStartup.SummarySheet.Cells(row, 11).DisplayText) = "", "", FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False)) + TextHelper.NewLine
                            _salaryNoteThirtyFiveText = If(Trim(AppStartup.SummarySheet.Cells(row, 12).DisplayText) = "", "", FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False)) + TextHelper.NewLine
                            _salaryNoteThirtySixText = If(Trim(AppStartup.SummarySheet.Cells(row, 13).DisplayText) = "", "", FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False)) + TextHelper.NewLine
                            _salaryNoteThirtySevenText = If(Trim(AppStartup.SummarySheet.Cells(row, 14).DisplayText) = "", "", FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 14).DisplayText), 2, TriState.True, TriState.False, TriState.False)) + TextHelper.NewLine
                            _salaryNoteThirtyEightText = "" + TextHelper.NewLine
                            _salaryNoteThirtyNineText = If(Trim(AppStartup.SummarySheet.Cells(row, 16).DisplayText) = "", "", FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 16).DisplayText), 2, TriState.True, TriState.False, TriState.False)) + TextHelper.NewLine
                            _salaryNoteFortyText = "" + TextHelper.NewLine
                            _salaryNoteFortyOneText = If(Trim(AppStartup.SummarySheet.Cells(row, 5).DisplayText) = "", "", FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False)) + TextHelper.NewLine
                            _salaryNoteFortyTwoText = If(Trim(AppStartup.SummarySheet.Cells(row, 6).DisplayText) = "", "", FormatNumber(Trim(AppStartup.SummarySheet.Cells(row, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False)) + TextHelper.NewLine

                            ' As in the stored branch, a column-7 value that CDate cannot read
                            ' makes this throw and ends the call.
                            dtTDSDate = CDate(AppStartup.SummarySheet.Cells(row, 7).DisplayText)
                            DedDate = dtTDSDate.ToString("dd/MM/yyyy")
                            Me._salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(DedDate, "/", ""), "/", ""), "/", "") & TextHelper.NewLine

                            If AppStartup.SummarySheet.Cells(row, 15).DisplayText.ToString <> "" Then
                                dtTDSDate = CDate(AppStartup.SummarySheet.Cells(row, 15).DisplayText)
                                ChqDate = dtTDSDate.ToString("dd/MM/yyyy")
                                ' VB Replace with a count of -1 removes every "/", so a cheque
                                ' date of 5 June 2020 becomes "05062020".
                                _salaryNoteFortyFourText = Replace(Replace(Replace(ChqDate, "/", "", 1, -1, CompareMethod.Binary), "/", "", 1, -1, CompareMethod.Binary), "/", "", 1, -1, CompareMethod.Binary) + TextHelper.NewLine
                            Else
                                _salaryNoteFortyFourText = "" + TextHelper.NewLine
                            End If

                            _salaryNoteFortyFiveText = "" + TextHelper.NewLine
                            ' Column 9 is passed as raw display text to a decoded composite format
                            ' string, not through FormatNumber.
                            _salaryNoteFortySixText = String.Format(StringDecoder.ReadString(86284), AppStartup.SummarySheet.Cells(row, 9).DisplayText) + TextHelper.NewLine
                            ' Column 10 is included only in emitted records. The stored-section
                            ' branch leaves this field empty.
                            _salaryNoteFortySevenText = TextHelper.ToText(AppStartup.SummarySheet.Cells(row, 10).DisplayText) + TextHelper.NewLine

                            ' Column 8 is written only when VersionText is 2012 or lower.
                            If CDbl(AppStartup.VersionText) > 2012 Then

                                _salaryNoteFortyEightText = "" + TextHelper.NewLine

                            Else

                                _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(row, 8).DisplayText) + TextHelper.NewLine

                            End If

                            _salaryNoteFortyNineText = "" + TextHelper.NewLine
                            _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(row, 20).DisplayText) + TextHelper.NewLine


                            _salaryNoteFiftyOneText = "" + TextHelper.NewLine
                            _salaryNoteFiftyTwoText = "" + TextHelper.NewLine

                            _salaryNoteFiftyThreeText = ""

                            ' An If/Else is used here, so every VersionText sets all ten trailing
                            ' fields one way or the other.
                            If CDbl(AppStartup.VersionText) < 2013 Then
                                _salaryNoteFiftyThreeText = "" + TextHelper.NewLine
                                SectionTitle = "" + TextHelper.NewLine
                                _salaryNoteFiftyFiveText = "" + TextHelper.NewLine
                                _salaryNoteFiftySixText = "" + TextHelper.NewLine
                                _salaryNoteFiftySevenText = "" + TextHelper.NewLine
                                _salaryNoteFiftyEightText = "" + TextHelper.NewLine
                                _salaryNoteFiftyNineText = "" + TextHelper.NewLine
                                _salaryNoteSixtyText = "" + TextHelper.NewLine
                                _salaryNoteSixtyOneText = "" + TextHelper.NewLine
                                _salaryNoteSixtyTwoText = "" + TextHelper.NewLine
                            Else
                                _salaryNoteFiftyThreeText = Trim(AppStartup.SummarySheet.Cells(row, 0).DisplayText) + TextHelper.NewLine
                                SectionTitle = Trim(AppStartup.SummarySheet.Cells(row, 21).DisplayText) + TextHelper.NewLine
                                _salaryNoteFiftyFiveText = "" + TextHelper.NewLine
                                _salaryNoteFiftySixText = "" + TextHelper.NewLine
                                _salaryNoteFiftySevenText = "" + TextHelper.NewLine
                                _salaryNoteFiftyEightText = "" + TextHelper.NewLine
                                _salaryNoteFiftyNineText = "" + TextHelper.NewLine
                                _salaryNoteSixtyText = "" + TextHelper.NewLine
                                _salaryNoteSixtyOneText = "" + TextHelper.NewLine
                                _salaryNoteSixtyTwoText = "" + TextHelper.NewLine
                            End If

                            ' The fields are joined from 21 to 62, with SectionTitle in the 54th
                            ' position. The markers are stripped once more from the whole record,
                            ' and an Environment.NewLine separates this record from the next.
                            NewsBuilder.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText +
                                             _salaryNoteTwentyTwoText +
                                             _salaryNoteTwentyThreeText +
                                             _salaryNoteTwentyFourText +
                                             _salaryNoteTwentyFiveText +
                                             _salaryNoteTwentySixText +
                                             _salaryNoteTwentySevenText +
                                             _salaryNoteTwentyEightText +
                                             _salaryNoteTwentyNineText +
                                             _salaryNoteThirtyText +
                                             _salaryNoteThirtyOneText +
                                             _salaryNoteThirtyTwoText +
                                             _salaryNoteThirtyThreeText +
                                             _salaryNoteThirtyFourText +
                                             _salaryNoteThirtyFiveText +
                                             _salaryNoteThirtySixText +
                                             _salaryNoteThirtySevenText +
                                             _salaryNoteThirtyEightText +
                                             _salaryNoteThirtyNineText +
                                             _salaryNoteFortyText +
                                             _salaryNoteFortyOneText +
                                             _salaryNoteFortyTwoText +
                                             _salaryNoteFortyThreeText +
                                             _salaryNoteFortyFourText +
                                             _salaryNoteFortyFiveText +
                                             _salaryNoteFortySixText +
                                             _salaryNoteFortySevenText +
                                             _salaryNoteFortyEightText +
                                             _salaryNoteFortyNineText +
                                             _salaryNoteFiftyText +
                                             _salaryNoteFiftyOneText +
                                             _salaryNoteFiftyTwoText +
                                             _salaryNoteFiftyThreeText +
                                             SectionTitle +
                                             _salaryNoteFiftyFiveText +
                                             _salaryNoteFiftySixText +
                                             _salaryNoteFiftySevenText +
                                             _salaryNoteFiftyEightText +
                                             _salaryNoteFiftyNineText +
                                             _salaryNoteSixtyText +
                                             _salaryNoteSixtyOneText +
                                             _salaryNoteSixtyTwoText, "[DELETETHIS]", ""), "[NODISPLAY]", ""), "[NOMENU]", "") & Environment.NewLine)
                            ' And evaluates both sides, so VersionText is parsed even when FID
                            ' does not match. ErrorFlag counts the records written for FID equal
                            ' to TaxRate minus 2, and it is never reset inside this method.
                            If CDbl(AppStartup.VersionText) > 2012 And FID = AppStartup.TaxRate - 2 Then
                                RowCounter.ErrorFlag = RowCounter.ErrorFlag + 1
                            End If
                            ' RecordNumber is shared with the caller and with BuildSheetReport, so
                            ' it must advance once per appended record to keep the numbering
                            ' continuous.
                            RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                            crrec = crrec + 1                               ' sequance number record

                            ' After n records in this call, _excessAmount holds n + 1. For
                            ' example, three matched rows leave crrec and _excessAmount at 4.
                            _excessAmount = crrec

                        End If
                    End If
                End If


            Next row

            ' The closing section is added only when a section was stored (in this call or an
            ' earlier one), VersionText is above 2012, and FID equals the value read from
            ' TotalNochallan.
            If _isTemplateLoaded And CDbl(AppStartup.VersionText) > 2012 And FID = Val(TotalNochallan()) Then
                ' When ErrorFlag is zero, the count of n + 1 is replaced by 1 before the closing
                ' section is built. Otherwise the closing section receives n + 1.
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                ' RecordNumber is passed as the next free line number for the closing section.
                NewsBuilder.Append(BuildSheetReport(_excessAmount, 11111, chnNo, chnDt, RowCounter.RecordNumber, approve, prchallan))
            End If
            ' The function's result is assigned only here, so an exception anywhere above leaves
            ' it at Nothing.
            BuildReport = NewsBuilder.ToString
        Catch ex As Exception
            ' The error is shown to the user and the function returns Nothing. Sections, the form
            ' fields and RowCounter keep whatever was already written to them before the failure.
            MsgBox(ex.Message.ToString)
            Exit Function
        End Try

    End Function

End Class
