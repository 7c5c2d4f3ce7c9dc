' Turns rows of a shared summary sheet into delimited text lines for one challan serial and
' returns them as one newline-separated string. A first scan over the sheet decides whether the
' template flag is set. A second scan emits one line per matching row by loading 42 form-level
' fields and joining them in a fixed order. A last step may hand off to BuildReport for a trailing
' block. Rows are walked with the shared counter LicenseValidator.RetryCount, lines are numbered
' through RowCounter.RecordNumber and the running serial ends in _excessAmount, so these shared
' values carry state into BuildReport and into later calls.
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one text line per sheet row whose column 18 equals challanSerial and whose column 8 is
    ''' positive, then appends a summary block when the year and template state call for one. Any
    ''' exception shows a message box, and the return value is then Nothing, so lines already built
    ''' are lost.
    ''' </summary>
    Private Function BuildReport2(ByVal challanSerial As Integer, ByVal Header As String, ByVal RowNo As Integer, Optional ByVal _salaryRevisionText As String = "", Optional ByVal _hasHeader As Boolean = False, Optional ByVal _isConsolidated As Boolean = False) As String
        Dim neededcodes As Integer
        Dim ctr As Double
        ' checkNoCheq starts False, so on the first scan the guard reduces to Not _isConsolidated;
        ' it is set only just before that scan exits.
        Dim checkNoCheq As Boolean
        Try

            ' neededcodes appears only in the wait message. It is the leading number of
            ' _salaryRevisionText after one decoded substring is removed, and Val yields 0 when no
            ' number leads, so an empty text gives 0.
            neededcodes = CInt(Val(Replace(_salaryRevisionText, StringDecoder.ReadString(206), "")))

            Dim MainAcc As Object
            Dim subacc As String = ""
            Dim tot As String
            Dim strlist As New StringBuilder

            ' ctr is the serial within this challan; it starts at 1 and rises once per emitted
            ' line.
            ctr = 1
            InitialMatchCount = 0
            ' Line numbers continue from the caller's RowNo: with RowNo 5 the first emitted line
            ' is numbered 6 and the next 7, and RecordNumber ends one past the last number used.
            RowCounter.RecordNumber = RowNo + 1

            Dim fsoGen As Scripting.FileSystemObject
            fsoGen = New Scripting.FileSystemObject

            Dim sla As Double
            Dim combinedText As String
            ' Both scans stop at this index at the latest, but each can end earlier on a row whose
            ' columns 0 and 4 are blank.
            Dim lastRow As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex

            ' The first scan finds the first row from index 2 whose column 8 is not positive; Val
            ' of blank text is 0, so an empty column 8 qualifies. If that row also has columns 0
            ' and 4 blank it only ends the scan, otherwise it sets _isTemplateLoaded. With
            ' _isConsolidated True the guard is False from the start, so this call leaves the flag
            ' as it was, and nothing here resets it to False.
            For LicenseValidator.RetryCount = 2 To lastRow

                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") <= 0 AndAlso (Not _isConsolidated Or checkNoCheq) Then
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                        Exit For
                    End If
                    _isTemplateLoaded = True
                    checkNoCheq = True
                    Exit For

                End If

            Next

            Dim dt As Date

            ' The second scan reads rows in order until a row with columns 0 and 4 blank, or a row
            ' with positive column 8 and blank column 0. Only rows whose column 8 is positive and
            ' whose column 18 equals challanSerial produce a line.
            For LicenseValidator.RetryCount = 2 To lastRow

                ' Any row with column 18 at 0 and positive column 8 sets the local _hasHeader. The
                ' parameter is ByVal, so the change reaches only the BuildReport call below, not
                ' the caller.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = 0 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then
                    _hasHeader = True
                End If

                If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then

                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) = "" Then
                        Exit For
                    End If

                    ' Val compares numerically, so column 18 text "3" or "3.0" both match
                    ' challanSerial 3.
                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = challanSerial Then

                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(86221) & neededcodes & StringDecoder.ReadString(86244) & RowCounter.RecordNumber)

                        ' All 42 fields plus SectionTitle are reassigned for each matched row, so
                        ' nothing from a previous row leaks into the line. Most fields end with
                        ' their delimiter, but _salaryNoteTwentyFourText is the raw revision text
                        ' with no delimiter added.
                        _salaryNoteTwentyOneText = RowCounter.RecordNumber & TextHelper.Delimiter()
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.Delimiter()
                        _salaryNoteTwentyThreeText = Header & TextHelper.Delimiter()
                        _salaryNoteTwentyFourText = _salaryRevisionText
                        _salaryNoteTwentyFiveText = ctr & TextHelper.Delimiter()
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.Delimiter()
                        _salaryNoteTwentySevenText = TextHelper.Delimiter() & ""
                        _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.Delimiter()
                        _salaryNoteTwentyNineText = TextHelper.Delimiter() & ""
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.Delimiter()
                        _salaryNoteThirtyOneText = TextHelper.Delimiter() & ""
                        _salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.Delimiter()

                        ' Column 4 has three decoded substrings removed and is split on a decoded
                        ' separator, with no limit and case-insensitive matching. The pieces are
                        ' rejoined below with single spaces, so pieces A, an empty piece and B
                        ' become "A  B" after Trim, because an empty piece still adds a space.
                        MainAcc = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)

                        subacc = ""
                        subacc = TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText)

                        tot = ""
                        For sla = 0 To UBound(MainAcc)
                            tot = tot & Space(1) & MainAcc(sla)
                        Next

                        tot = Trim(tot)
                        ' The same three removals run again on the joined text before the
                        ' delimiter is added.
                        _salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(tot), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.Delimiter()

                        ' FormatNumber keeps two decimals and a leading zero, uses a minus sign
                        ' rather than parentheses and applies no grouping, so 1234.5 becomes
                        ' 1234.50 and .5 becomes 0.50. Non-numeric text throws, and the whole call
                        ' falls to the handler.
                        _salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        _salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        _salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        _salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        _salaryNoteThirtyEightText = TextHelper.Delimiter() & ""
                        _salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        _salaryNoteFortyText = TextHelper.Delimiter() & ""
                        _salaryNoteFortyOneText = TextHelper.Delimiter() & ""
                        _salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()

                        ' A blank or unparseable column 6 makes this conversion throw, which
                        ' discards every line built so far. The date is then formatted with a
                        ' decoded pattern and three decoded substrings are removed.
                        dt = CType(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText, Date)
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(dt.ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Delimiter()

                        dt = CType(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText, Date)
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(dt.ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Delimiter()

                        _salaryNoteFortyFiveText = TextHelper.Delimiter() & ""
                        ' Column 8 is written with four decimals, so 12.5 becomes 12.5000.
                        _salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.Delimiter()
                        _salaryNoteFortySevenText = TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).DisplayText) & TextHelper.Delimiter()

                        ' When VersionText exceeds 2012 this field stays empty and column 7 is not
                        ' read.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteFortyEightText = TextHelper.Delimiter() & ""
                        Else
                            _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.Delimiter()
                        End If

                        _salaryNoteFortyNineText = TextHelper.Delimiter() & ""
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.Delimiter()
                        _salaryNoteFiftyOneText = TextHelper.Delimiter() & ""
                        _salaryNoteFiftyTwoText = TextHelper.Delimiter() & ""
                        _salaryNoteFiftyThreeText = ""

                        ' Below 2013 the six section fields are empty placeholders. Otherwise they
                        ' come from column 0 through getSectionCode27 and from columns 20 to 24,
                        ' and two of those pass through RowCounter conversions.
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            _salaryNoteFiftyThreeText = TextHelper.Delimiter() & ""
                            SectionTitle = TextHelper.Delimiter() & ""
                            _salaryNoteFiftyFiveText = TextHelper.Delimiter() & ""
                            _salaryNoteFiftySixText = TextHelper.Delimiter() & ""
                            _salaryNoteFiftySevenText = TextHelper.Delimiter() & ""
                            _salaryNoteFiftyEightText = TextHelper.Delimiter() & ""
                        Else
                            _salaryNoteFiftyThreeText = Trim(getSectionCode27(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.Delimiter()
                            SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.Delimiter()
                            _salaryNoteFiftyFiveText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 21).DisplayText) & TextHelper.Delimiter()
                            _salaryNoteFiftySixText = RowCounter.ConvertCellText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 22).DisplayText)) & TextHelper.Delimiter()
                            _salaryNoteFiftySevenText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 23).DisplayText) & TextHelper.Delimiter()
                            _salaryNoteFiftyEightText = RowCounter.ConvertCellText2(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 24).DisplayText)) & TextHelper.Delimiter()
                        End If

                        If CDbl(AppStartup.VersionText) >= 2016 Then
                            ' Columns 25 to 31 are upper-cased, trimmed and joined by a decoded
                            ' separator. The separator is appended whether or not the next column
                            ' is blank, which keeps each column in its position.
                            combinedText = ""
                            combinedText = ""
                            combinedText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 25).DisplayText))) & ""
                            combinedText = Trim(combinedText)
                            combinedText = combinedText & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 26).DisplayText)))
                            combinedText = Trim(combinedText)
                            combinedText = combinedText & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 27).DisplayText)))
                            combinedText = Trim(combinedText)
                            combinedText = combinedText & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 28).DisplayText)))
                            combinedText = Trim(combinedText)
                            combinedText = combinedText & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 29).DisplayText)))
                            combinedText = Trim(combinedText)
                            combinedText = combinedText & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 30).DisplayText)))
                            combinedText = Trim(combinedText)
                            combinedText = combinedText & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 31).DisplayText)))
                            combinedText = Trim(combinedText)

                            ' The four trailing fields are filled only when column 8 is below 20
                            ' and column 2, trimmed, equals one of three decoded values. For
                            ' example, column 8 at 25 leaves all four as bare delimiters.
                            If CDbl(AppStartup.VersionText) >= 2016 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText) < 20 And (Trim(subacc) = StringDecoder.ReadString(34445) Or Trim(subacc) = StringDecoder.ReadString(34466) Or Trim(subacc) = StringDecoder.ReadString(34487)) Then
                                _salaryNoteFiftyNineText = Trim(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 34).DisplayText)) & TextHelper.Delimiter()
                                _salaryNoteSixtyText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 35).DisplayText))) & TextHelper.Delimiter()
                                _salaryNoteSixtyOneText = combinedText & TextHelper.Delimiter()
                                _salaryNoteSixtyTwoText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 36).DisplayText))) & TextHelper.Delimiter()
                            Else
                                _salaryNoteFiftyNineText = TextHelper.Delimiter() & ""
                                _salaryNoteSixtyText = TextHelper.Delimiter() & ""
                                _salaryNoteSixtyOneText = TextHelper.Delimiter() & ""
                                _salaryNoteSixtyTwoText = TextHelper.Delimiter() & ""
                            End If
                        Else
                            _salaryNoteFiftyNineText = TextHelper.Delimiter() & ""
                            _salaryNoteSixtyText = TextHelper.Delimiter() & ""
                            _salaryNoteSixtyOneText = TextHelper.Delimiter() & ""
                            _salaryNoteSixtyTwoText = TextHelper.Delimiter() & ""
                        End If

                        ' The fields are joined in this fixed order, the three decoded substrings
                        ' are stripped from the whole line and a newline ends it. Reordering this
                        ' list changes the column layout of every line.
                        strlist.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText & _salaryNoteTwentyFiveText & _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _salaryNoteTwentyEightText & _salaryNoteTwentyNineText & _salaryNoteThirtyText & _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText & _salaryNoteThirtyThreeText & _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText & _salaryNoteThirtySixText & _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _salaryNoteFortyText & _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText & _salaryNoteFortyFiveText & _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText & _salaryNoteFortyNineText & _salaryNoteFiftyText & _salaryNoteFiftyOneText & _salaryNoteFiftyTwoText & _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText & _salaryNoteFiftySixText & _salaryNoteFiftySevenText & _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText & _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & System.Environment.NewLine)

                        ' RowCounter.ErrorFlag counts lines emitted for the serial equal to
                        ' TaxRate minus 2 when VersionText exceeds 2012; with TaxRate 10, that is
                        ' serial 8. This method only increments it, so counts from earlier calls
                        ' remain.
                        If CDbl(AppStartup.VersionText) > 2012 And challanSerial = AppStartup.TaxRate - 2 Then
                            RowCounter.ErrorFlag += 1
                        End If

                        ' After three matched rows ctr is 4, and _excessAmount holds that next
                        ' serial for the block below.
                        RowCounter.RecordNumber += 1
                        ctr = ctr + 1
                        _excessAmount = ctr
                    End If
                End If
            Next

            ' The trailing block needs the template flag from the first scan plus the same version
            ' and serial test used above.
            If _isTemplateLoaded And CDbl(AppStartup.VersionText) > 2012 And challanSerial = AppStartup.TaxRate - 2 Then
                ' With no counted lines the trailing block starts its serial at 1 instead of
                ' continuing. BuildReport also receives the RecordNumber left after the last line
                ' and the local _hasHeader.
                If RowCounter.ErrorFlag = 0 Then
                    _excessAmount = 1
                End If
                strlist.Append(BuildReport(_excessAmount, 11111, Header, _salaryRevisionText, RowCounter.RecordNumber, _hasHeader, _isConsolidated))
            End If

            ' Assigning to the function name sets the return value. The result is an empty string
            ' when no row matched and no trailing block was added.
            BuildReport2 = strlist.ToString

        Catch ex As Exception

            MsgBox(ex.Message.ToString)

        End Try

    End Function

End Class
