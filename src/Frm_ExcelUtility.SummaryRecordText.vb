' Turns rows of the summary worksheet into text records with a line break after each field,
' scanning from row index 2 until it meets a row with columns 0 and 4 empty or reaches the end of
' the used range. Each row is tested twice. A zero or blank amount in column 7 copies the row's
' fields into a new slot of the form-level Sections array. A positive column 8 with a column 18
' serial equal to challanSerial fills the form's record fields and appends them to the returned
' text. The two tests are independent, so one row can do both. RowCounter.RecordNumber restarts
' from lastLineNumber on each call, while InitialMatchCount, Sections, boolCreated and the record
' fields keep their values between calls.
Imports ExcelTestVB.BrasatiaDownload
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports DevExpress.Spreadsheet
Imports RegistrationCommn
Imports ExcelTestVB.Express
Imports ExcelTestVB.ExtExpress
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

#Region "  Download V 2.2 Format Solve New Edition"
    ''' <summary>
    ''' Builds one text record per SummarySheet row whose column 8 is above zero and whose column 18
    ''' matches challanSerial. Zero-deduction rows are collected into Sections instead and never reach the
    ''' returned text. If no row qualifies, the result is an empty string.
    ''' </summary>
    Private Function BuildExportText2(ByVal challanSerial As Integer, ByVal CommonFilter As String, ByVal lastLineNumber As Integer, Optional ByVal Remark As String = "", Optional ByVal blnZeroFill2 As Boolean = False, Optional ByVal chkHoldZeroPers As Boolean = False) As String

        ' An exception from any row ends the scan for all remaining rows, for example a blank or
        ' non-numeric amount cell reaching FormatNumber or an unreadable date reaching CDate; see
        ' the Catch for what the caller then receives.
        Try

            ' IntNo is the running serial of exported records within this call. It starts at 1 and
            ' advances only when a row is appended to the result.
            Dim IntNo As Double
            Dim StrArr As Object
            Dim tempstr As String
            Dim boolZeroTDS As Boolean = False
            Dim sb As New System.Text.StringBuilder()
            IntNo = 1
            ' Line numbers start one past lastLineNumber and are reset on every call. For example, 4
            ' gives 5, 6 and 7 for three exported rows.
            RowCounter.RecordNumber = lastLineNumber + 1
            Dim FSO As New Scripting.FileSystemObject
            Dim i As Double

            ' BottomRowIndex is zero-based and inclusive, so the loop reads row indexes 2 up to it
            ' and never reads indexes 0 and 1. If the used range ends before index 2, the body
            ' never runs and an empty string is returned.
            Dim intTotalRows As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
            ' The loop counter is LicenseValidator.RetryCount rather than a local, so every cell
            ' read below uses it as the row. After the method ends it still holds the index of the
            ' row where the scan stopped.
            For LicenseValidator.RetryCount = 2 To intTotalRows

                Dim strChkCode As String
                strChkCode = AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText
                ' This guards the Val call below. Val of an empty string is 0, so a blank column 7
                ' is treated as a zero amount.
                If strChkCode Is Nothing Then
                    strChkCode = ""
                End If

                ' Val reads only the leading number of the display text, so "0.00" and "" both
                ' count as zero. When chkHoldZeroPers is True this branch is never entered,
                ' because boolZeroTDS starts False and is set only inside the branch.
                If Val(strChkCode) <= 0 AndAlso (chkHoldZeroPers = False Or boolZeroTDS = True) Then
                    ' Blank rows also pass the zero test, because Val of "" is 0. This check must
                    ' therefore come before anything is stored; without it, the first empty row
                    ' after the data would be saved as a section.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                        Exit For
                    End If
                    ' Both flags are set for every row recorded here, and _isTemplateLoaded is
                    ' form-level and is not reset in this method.
                    _isTemplateLoaded = True
                    boolZeroTDS = True
                    ' InitialMatchCount is not reset here, so sections accumulate across calls.
                    ' ReDim Preserve keeps the existing slots and grows the array by exactly one.
                    ' With InitialMatchCount at 3 it becomes Sections(0 To 3), slot 3 is filled,
                    ' and the counter then moves to 4.
                    ReDim Preserve Sections(CInt(InitialMatchCount))

                    ' The section takes the current RecordNumber without advancing it, so it
                    ' carries the same number as the next row that is exported. With RecordNumber
                    ' at 5, a zero row stored before the first exported row is numbered 5, and
                    ' that exported row is also numbered 5.
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentyThreeText = CommonFilter & TextHelper.NewLineConst
                    ' Remark is stored without a trailing line break, unlike the neighbouring
                    ' fields, so whatever follows it is joined straight onto it.
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentyFourText = Remark
                    ' IntNo counts exported rows, so a section stored after two exported rows gets
                    ' serial 3, the same as the next exported record.
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentyFiveText = CStr(IntNo) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentySevenText = "" & TextHelper.NewLineConst
                    ' In this section layout column 2 fills the twenty-eighth field and also feeds
                    ' the width-10 amount. The exported record instead puts column 2 in the
                    ' twenty-seventh field and formats column 3 to width 10.
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteTwentyNineText = "" & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtyOneText = "" & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText), 10) & TextHelper.NewLineConst

                    ' Three decoded substrings are removed from column 4. The text is then split
                    ' on another decoded delimiter with no limit (-1) and case-insensitive
                    ' matching.
                    StrArr = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                    tempstr = ""
                    ' Rejoining with one space per piece turns each delimiter into a single space,
                    ' and the leading space added before the first piece is trimmed afterwards.
                    ' Pieces A, empty and B give " A  B", trimmed to "A  B", so adjacent
                    ' delimiters leave a double space.
                    For i = 0 To UBound(StrArr)
                        tempstr = tempstr & Space(1) & StrArr(i)
                    Next
                    tempstr = Trim(tempstr)
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(tempstr), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.NewLineConst

                    ' FormatNumber gives two decimals, a leading zero below 1, a minus sign rather
                    ' than parentheses for negatives, and no digit grouping. For example, "1234.5"
                    ' becomes "1234.50" and ".5" becomes "0.50". A blank or non-numeric cell
                    ' throws, which ends the whole call through the Catch.
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtyEightText = "" & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteFortyText = "" & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteFortyOneText = "" & TextHelper.NewLineConst
                    ' Column 6 is written after columns 7 to 12, so the field order does not
                    ' follow the column order.
                    Sections(CInt(InitialMatchCount))._salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst

                    ' CDate parses the cell's display text, so the column 5 date must be present
                    ' and readable as a date; otherwise the call ends in the Catch. The formatted
                    ' date then has three decoded substrings removed.
                    Dim strPaidDate As String = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText).ToString(StringDecoder.ReadString(83842))
                    Sections(CInt(InitialMatchCount))._salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strPaidDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.NewLineConst

                    ' In this branch a blank column 13 yields an empty field instead of reaching
                    ' CDate.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText.ToString <> "" Then
                        Dim strDeductedDate As String = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText).ToString(StringDecoder.ReadString(83842))
                        Sections(CInt(InitialMatchCount))._salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDeductedDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.NewLineConst
                    Else
                        Sections(CInt(InitialMatchCount))._salaryNoteFortyFourText = "" & TextHelper.NewLineConst
                    End If

                    Sections(CInt(InitialMatchCount))._salaryNoteFortyFiveText = "" & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteFortySixText = "" & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteFortySevenText = "" & TextHelper.NewLineConst

                    If CDbl(AppStartup.VersionText) > 2012 Then
                        Sections(CInt(InitialMatchCount))._salaryNoteFortyEightText = "" & TextHelper.NewLineConst
                    Else
                        Sections(CInt(InitialMatchCount))._salaryNoteFortyEightText = "" & TextHelper.NewLineConst
                    End If

                    Sections(CInt(InitialMatchCount))._salaryNoteFortyNineText = "" & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText) & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteFiftyOneText = "" & TextHelper.NewLineConst
                    Sections(CInt(InitialMatchCount))._salaryNoteFiftyTwoText = "" & TextHelper.NewLineConst
                    _salaryNoteFiftyThreeText = ""
                    ' DefaultSectionName comes from column 0 and, unlike the other section fields,
                    ' has no line break appended.
                    Sections(CInt(InitialMatchCount)).DefaultSectionName = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) & ""

                    ' VersionText is converted with CDbl on each use, so it must hold a number.
                    ' Values below 2013 leave the title and the fifty-third to sixty-second fields
                    ' blank.
                    If CDbl(AppStartup.VersionText) < 2013 Then
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftyThreeText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount)).SectionTitle = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftyFiveText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftySixText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftySevenText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftyEightText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftyNineText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteSixtyText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteSixtyOneText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteSixtyTwoText = "" & TextHelper.NewLineConst
                    Else
                        ' The deductor type code comes from DataSheet row index 15, column 1, and
                        ' is recomputed for every comparison, up to eight times per row. The first
                        ' match picks one of three decoded values, and any code not listed falls
                        ' to the last one.
                        If Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34644) Then
                            Sections(CInt(InitialMatchCount))._salaryNoteFiftyThreeText = StringDecoder.ReadString(86441) & TextHelper.NewLineConst
                        ElseIf Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34677) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34671) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34686) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34823) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34826) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(59294) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(955) Then
                            Sections(CInt(InitialMatchCount))._salaryNoteFiftyThreeText = StringDecoder.ReadString(59297) & TextHelper.NewLineConst
                        Else
                            Sections(CInt(InitialMatchCount))._salaryNoteFiftyThreeText = StringDecoder.ReadString(59304) & TextHelper.NewLineConst
                        End If
                        ' From version 2013 on, column 16 becomes the section title.
                        Sections(CInt(InitialMatchCount)).SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).DisplayText) & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftyFiveText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftySixText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftySevenText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftyEightText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteFiftyNineText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteSixtyText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteSixtyOneText = "" & TextHelper.NewLineConst
                        Sections(CInt(InitialMatchCount))._salaryNoteSixtyTwoText = "" & TextHelper.NewLineConst
                    End If

                    ' boolCreated is form-level and is only ever switched on here. Once any
                    ' recorded row has text in column 22, it stays True for later rows and later
                    ' calls.
                    If Not boolCreated Then
                        If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 22).DisplayText <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If

                    ' The counter advances last so that it stays equal to the number of filled
                    ' slots, which the next ReDim relies on.
                    InitialMatchCount = InitialMatchCount + 1
                End If

                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText) = 0 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText) > 0 Then
                    blnZeroFill2 = True
                End If

                ' This catches rows that skipped the zero branch, such as every row when
                ' chkHoldZeroPers is True or a row with a positive column 7. The scan therefore
                ' ends at the first row with columns 0 and 4 empty in every case.
                If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                ' Only rows with a positive column 8 can reach the output. Val reads leading
                ' digits only, so "1,250" counts as 1 and still passes.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText) > 0 Then

                    ' Once column 8 is positive, an empty column 0 alone ends the scan, even when
                    ' column 4 has text.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) = "" Then
                        Exit For
                    End If

                    ' Val makes "3" and "3.00" both match a challanSerial of 3, and a blank column
                    ' 18 matches 0. Rows with another serial are skipped but do not stop the loop.
                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText) = challanSerial Then

                        ' These form-level fields are reused for every exported row. Each one is
                        ' assigned again before the concatenation below, so no value carries over
                        ' from the previous row.
                        _salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.NewLineConst
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.NewLineConst
                        ' CommonFilter and Remark are copied unchanged into every exported record
                        ' of this call.
                        _salaryNoteTwentyThreeText = CommonFilter & TextHelper.NewLineConst
                        _salaryNoteTwentyFourText = Remark
                        _salaryNoteTwentyFiveText = CStr(IntNo) & TextHelper.NewLineConst
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.NewLineConst

                        ' _exportFilePath acts as a mode switch. In that mode, column 3 is
                        ' upper-cased and compared with three decoded codes. Codes outside that
                        ' set are looked up by column 3, and the listed ones by the column 4 label
                        ' with the three decoded substrings removed.
                        If _exportFilePath = StringDecoder.ReadString(15050) Then
                            If UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) <> StringDecoder.ReadString(34445) And UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) <> StringDecoder.ReadString(34487) And UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) <> StringDecoder.ReadString(34466) Then
                                _salaryNoteTwentySevenText = CStr(FindAmountByKey(UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)))) & TextHelper.NewLineConst
                                _salaryNoteThirtyTwoText = PadToWidthTen(Trim(FindTextByKey(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)))) & TextHelper.NewLineConst
                            Else
                                _salaryNoteTwentySevenText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(CStr(FindAmountByLabel(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText))), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.NewLineConst
                                _salaryNoteThirtyTwoText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(FindTextByLabel(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText)), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.NewLineConst
                            End If
                        ElseIf CDbl(AppStartup.VersionText) > 2009 Then
                            If UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) = StringDecoder.ReadString(34445) Or UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) = StringDecoder.ReadString(34487) Or UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) = StringDecoder.ReadString(34466) Then
                                _salaryNoteTwentySevenText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.NewLineConst
                            Else
                                _salaryNoteTwentySevenText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.NewLineConst
                            End If
                        Else
                            _salaryNoteTwentySevenText = "" & TextHelper.NewLineConst
                        End If

                        _salaryNoteTwentyEightText = "" & TextHelper.NewLineConst
                        _salaryNoteTwentyNineText = "" & TextHelper.NewLineConst
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText) & TextHelper.NewLineConst
                        _salaryNoteThirtyOneText = "" & TextHelper.NewLineConst
                        ' The width-10 value of column 3 set here is the one that reaches the
                        ' output, because it is assigned after the mode branch above.
                        _salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.NewLineConst

                        ' This is the same split-and-rejoin as in the zero branch: each delimiter
                        ' in column 4 becomes one space after the three decoded substrings are
                        ' removed.
                        StrArr = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                        tempstr = ""
                        For i = 0 To UBound(StrArr)
                            tempstr = tempstr & Space(1) & StrArr(i)
                        Next
                        tempstr = Trim(tempstr)
                        _salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(tempstr), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.NewLineConst

                        _salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                        _salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                        _salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                        _salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                        _salaryNoteThirtyEightText = "" & TextHelper.NewLineConst
                        _salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst
                        _salaryNoteFortyText = "" & TextHelper.NewLineConst
                        _salaryNoteFortyOneText = "" & TextHelper.NewLineConst
                        _salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLineConst

                        Dim strPaidDate As String = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText).ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strPaidDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.NewLineConst
                        ' Columns 5 and 13 are both parsed with CDate here, without the blank
                        ' check on column 13 used in the zero branch. An exported row therefore
                        ' needs both dates readable, or the call ends in the Catch.
                        Dim strDeductedDate As String = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText).ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDeductedDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.NewLineConst

                        _salaryNoteFortyFiveText = "" & TextHelper.NewLineConst
                        _salaryNoteFortySixText = "" & TextHelper.NewLineConst
                        _salaryNoteFortySevenText = "" & TextHelper.NewLineConst

                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteFortyEightText = "" & TextHelper.NewLineConst
                        Else
                            _salaryNoteFortyEightText = "" & TextHelper.NewLineConst
                        End If

                        _salaryNoteFortyNineText = "" & TextHelper.NewLineConst
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText) & TextHelper.NewLineConst
                        _salaryNoteFiftyOneText = "" & TextHelper.NewLineConst
                        _salaryNoteFiftyTwoText = "" & TextHelper.NewLineConst
                        ' This field is cleared first and then set in both arms of the version
                        ' test below, each time with a trailing line break.
                        _salaryNoteFiftyThreeText = ""

                        If CDbl(AppStartup.VersionText) < 2013 Then
                            _salaryNoteFiftyThreeText = "" & TextHelper.NewLineConst
                            SectionTitle = "" & TextHelper.NewLineConst
                            _salaryNoteFiftyFiveText = "" & TextHelper.NewLineConst
                            _salaryNoteFiftySixText = "" & TextHelper.NewLineConst
                            _salaryNoteFiftySevenText = "" & TextHelper.NewLineConst
                            _salaryNoteFiftyEightText = "" & TextHelper.NewLineConst
                        Else
                            If Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34644) Then
                                _salaryNoteFiftyThreeText = StringDecoder.ReadString(86441) & TextHelper.NewLineConst
                            ElseIf Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34677) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34671) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34686) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34823) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(34826) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(59294) Or Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString))) = StringDecoder.ReadString(955) Then
                                _salaryNoteFiftyThreeText = StringDecoder.ReadString(59297) & TextHelper.NewLineConst
                            Else
                                _salaryNoteFiftyThreeText = StringDecoder.ReadString(59304) & TextHelper.NewLineConst
                            End If
                            SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).DisplayText) & TextHelper.NewLineConst
                            _salaryNoteFiftyFiveText = "" & TextHelper.NewLineConst
                            _salaryNoteFiftySixText = "" & TextHelper.NewLineConst
                            _salaryNoteFiftySevenText = "" & TextHelper.NewLineConst
                            _salaryNoteFiftyEightText = "" & TextHelper.NewLineConst
                        End If

                        ' For exported records these four fields are blanked after the version
                        ' test, while the zero branch sets them inside each arm; either way they
                        ' end up blank.
                        _salaryNoteFiftyNineText = "" & TextHelper.NewLineConst
                        _salaryNoteSixtyText = "" & TextHelper.NewLineConst
                        _salaryNoteSixtyOneText = "" & TextHelper.NewLineConst
                        _salaryNoteSixtyTwoText = "" & TextHelper.NewLineConst

                        ' This is the same latch as in the zero branch, shared through the
                        ' form-level boolCreated, so a column 22 value on either kind of row
                        ' switches it on.
                        If Not boolCreated Then
                            If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 22).DisplayText <> "" Then
                                boolCreated = True
                            Else
                                boolCreated = False
                            End If
                        End If

                        ' The record is 42 fields in fixed order, each ending in
                        ' TextHelper.NewLineConst except Remark, which runs straight into the
                        ' IntNo serial that follows. The three decoded substrings are removed from
                        ' the whole record once more. Environment.NewLine then closes the record,
                        ' so consecutive records are separated by that break in addition to the
                        ' field breaks.
                        sb.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText & _salaryNoteTwentyFiveText & _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _salaryNoteTwentyEightText & _salaryNoteTwentyNineText & _salaryNoteThirtyText & _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText & _salaryNoteThirtyThreeText & _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText & _salaryNoteThirtySixText & _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _salaryNoteFortyText & _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText & _salaryNoteFortyFiveText & _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText & _salaryNoteFortyNineText & _salaryNoteFiftyText & _salaryNoteFiftyOneText & _salaryNoteFiftyTwoText & _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText & _salaryNoteFiftySixText & _salaryNoteFiftySevenText & _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText & _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)

                        ' ErrorFlag counts exported rows only when the version is above 2012 and
                        ' challanSerial equals TaxRate minus 2.
                        If CDbl(AppStartup.VersionText) > 2012 And challanSerial = AppStartup.TaxRate - 2 Then
                            RowCounter.ErrorFlag += 1
                        End If
                        ' RecordNumber and IntNo advance only for exported rows, so each exported
                        ' row gets the next line number and serial. Sections stored in between
                        ' reuse the upcoming values.
                        RowCounter.RecordNumber += 1
                        IntNo = IntNo + CDbl(1)
                        ' _excessAmount ends up one more than the number of rows exported in this
                        ' call, for example 4 after three rows. If no row is exported, it keeps
                        ' its earlier value.
                        _excessAmount = IntNo
                    End If
                End If

            Next

            ' The text holds exported records only. An empty string means no row had a positive
            ' column 8 with a matching serial before the scan stopped.
            Return sb.ToString

        Catch ex As Exception

            ' The method then ends without a Return, so the caller receives Nothing and the
            ' records built so far are dropped. RecordNumber, Sections, InitialMatchCount and
            ' boolCreated keep the changes made before the error.
            MsgBox(ex.Message.ToString)
        End Try

    End Function
#End Region

End Class
