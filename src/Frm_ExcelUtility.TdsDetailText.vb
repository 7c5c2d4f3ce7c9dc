' Builds a block of text lines, one for each row of AppStartup.SummarySheet whose column 11
' matches the requested quarter. In the same pass, rows with no positive amount in column 7 are
' added as new entries of the Sections array. One method walks the sheet from row index 2 down to
' the last used row, using the shared LicenseValidator.RetryCount as its row counter, and stops at
' the first row where columns 0 and 4 are both blank. Each matching row's cells are copied into
' the form's _salaryNote fields, joined and appended to a StringBuilder. Line numbers come from
' RowCounter.RecordNumber, seeded from CurrentRow, and record numbers come from a local Index;
' both survive in shared members after the call.
#Region "Imports"

Imports DevExpress.XtraEditors
Imports DevExpress.LookAndFeel
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System
Imports System.Text
Imports DevExpress.Data
Imports DevExpress.XtraSplashScreen
Imports WatiN.Core
Imports System.Data.OleDb
Imports System.Data.Sql
Imports MySql.Data.MySqlClient


Imports DevExpress.Skins


Imports BrasatiaDownload
Imports BrasatiaDownload.ext
Imports System.Activator

Imports BrasatiaPostActivity

Imports Activation
#End Region


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "TDS19"

    ''' <summary>
    ''' This function is used to Get TDS Detail output as text
    ''' </summary>
    Private Function BuildExcelReport(ByVal CurrentQtr As Integer, ByVal TAN As String, ByVal CurrentRow As Integer, Optional ByVal Form281Date As String = "", Optional ByVal StartFromClm9 As Boolean = False, Optional ByVal StartfromCompleteTDS As Boolean = False, Optional ByVal Panno As String = "") As String

        ' Index numbers the written lines from 1. It is a Double, but because it only ever holds
        ' whole numbers, CStr gives "1", "2" and so on with no decimal part.
        Dim Index As Double
        ' endcheck starts False and is set only inside the Sections branch below. Once set, it
        ' keeps that branch open for every later row, whatever StartfromCompleteTDS says.
        Dim endcheck As Boolean

        ' One handler covers the whole loop, so a bad date or amount in any row ends the entire
        ' build, not just that row.
        Try
            Dim CurQtr As Integer
            ' CurQtr is used only in the wait message. Val reads the leading number of Form281Date
            ' after one decoded substring is removed, and gives 0 if there is no leading number.
            CurQtr = Val(Replace(Form281Date, StringDecoder.ReadString(206), ""))
            Dim StrWords As Object
            Dim StrExcelCell As String
            Dim SB7 As New System.Text.StringBuilder
            Dim i As Double

            ' Index and RecordNumber are both reset on every call. RecordNumber starts one past
            ' CurrentRow, so the first written line carries CurrentRow + 1.
            Index = 1
            RowCounter.RecordNumber = CurrentRow + 1

            Dim fso As New Scripting.FileSystemObject

            ' BottomRowIndex is zero-based, like Cells(row, column), so the loop below includes
            ' the last used row.
            Dim iRowCount As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex

            ' Row indexes 0 and 1 are never read. The loop variable is the shared
            ' LicenseValidator.RetryCount, so after the loop it holds either the row that caused
            ' Exit For or iRowCount + 1 if every row was read.
            For LicenseValidator.RetryCount = 2 To iRowCount
                Dim DummyCheck = AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText

                ' Guards the Val call below, so a missing display text counts as 0 instead of
                ' failing.
                If DummyCheck Is Nothing Then
                    DummyCheck = ""
                End If

                ' Val reads only the leading number, so an empty cell counts as 0 and "1,234"
                ' counts as 1. Because endcheck starts False and is set only inside this branch, a
                ' call with StartfromCompleteTDS True never enters it.
                If Val(DummyCheck) <= 0 AndAlso (StartfromCompleteTDS = False Or endcheck = True) Then
                    ' A row with both column 0 and column 4 blank is taken as the end of the data,
                    ' so no entry is created for it.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim() = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                        Exit For
                    End If
                    ' Both flags stay set for the rest of the call; _isTemplateLoaded is a
                    ' form-level field, so it also stays set after the call.
                    _isTemplateLoaded = True
                    endcheck = True
                    ' ReDim Preserve makes InitialMatchCount the new upper bound, so each entry
                    ' adds one slot at the end and keeps the earlier ones. InitialMatchCount is
                    ' not reset here, so entries accumulate across calls.
                    ReDim Preserve Sections(InitialMatchCount)
                    ' Every field ends with TextHelper.Character281TrnNo(). The entry uses
                    ' RecordNumber and Index without advancing them, so it shares its numbers with
                    ' the next line that gets written.
                    Sections(InitialMatchCount)._salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteTwentyThreeText = TAN & TextHelper.Character281TrnNo()
                    ' Form281Date is stored exactly as passed, with no terminator added, both here
                    ' and in the written line below.
                    Sections(InitialMatchCount)._salaryNoteTwentyFourText = Form281Date
                    Sections(InitialMatchCount)._salaryNoteTwentyFiveText = CStr(Index) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteTwentySevenText = "" & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteTwentyNineText = "" & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteThirtyOneText = "" & TextHelper.Character281TrnNo()
                    ' Column 2 appears twice: trimmed as is in field 28, and passed through
                    ' AppStartup.FormatAmountToWidth with a width of 10 in field 32.
                    Sections(InitialMatchCount)._salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText), 10) & TextHelper.Character281TrnNo()

                    ' Three decoded substrings are removed from column 4. The result is then split
                    ' on a decoded delimiter with no limit and case-insensitive matching.
                    StrWords = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                    StrExcelCell = ""
                    ' The parts are rejoined with single spaces and trimmed, so parts A, B and C
                    ' become "A B C". An empty part leaves a double space inside the result.
                    For i = 0 To UBound(StrWords)
                        StrExcelCell = StrExcelCell & Space(1) & StrWords(i)
                    Next
                    StrExcelCell = Trim(StrExcelCell)
                    ' The same three substrings are removed again after rejoining, in case the
                    ' rejoin brought pieces of them together.
                    Sections(InitialMatchCount)._salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(StrExcelCell), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.Character281TrnNo()

                    ' FormatNumber gives 2 decimals, a leading zero, no parentheses and no digit
                    ' grouping: "1234.5" becomes "1234.50" and ".5" becomes "0.50". An empty or
                    ' non-numeric cell makes FormatNumber throw, which ends the build through the
                    ' handler.
                    Sections(InitialMatchCount)._salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteThirtyEightText = "" & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteFortyText = "" & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteFortyOneText = "" & TextHelper.Character281TrnNo()
                    ' Column 6 is placed after columns 7 to 12 in the field order, even though it
                    ' comes before them in the sheet.
                    Sections(InitialMatchCount)._salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.Character281TrnNo()

                    Dim StrDateOfDeduction As String
                    ' An empty column 5 stays empty. Otherwise CDate parses the display text under
                    ' the current culture and the date is reformatted with a decoded format
                    ' string, so text that cannot be parsed throws.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText = "" Then
                        StrDateOfDeduction = ""
                    Else
                        StrDateOfDeduction = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText).ToString(StringDecoder.ReadString(83842))
                    End If
                    ' Three decoded substrings are removed from the formatted date before the
                    ' terminator is added.
                    Sections(InitialMatchCount)._salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(StrDateOfDeduction, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Character281TrnNo()

                    ' Column 13 is optional: a blank cell gives a field that holds only its
                    ' terminator.
                    If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText.ToString() <> "" Then
                        Dim strDate1 As String
                        strDate1 = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText).ToString(StringDecoder.ReadString(83842))
                        Sections(InitialMatchCount)._salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDate1, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Character281TrnNo()
                    Else
                        Sections(InitialMatchCount)._salaryNoteFortyFourText = "" & TextHelper.Character281TrnNo()
                    End If

                    Sections(InitialMatchCount)._salaryNoteFortyFiveText = "" & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteFortySixText = "" & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteFortySevenText = "" & TextHelper.Character281TrnNo()

                    If CDbl(AppStartup.VersionText) > 2012 Then
                        Sections(InitialMatchCount)._salaryNoteFortyEightText = "" & TextHelper.Character281TrnNo()
                    Else
                        Sections(InitialMatchCount)._salaryNoteFortyEightText = "" & TextHelper.Character281TrnNo()
                    End If

                    Sections(InitialMatchCount)._salaryNoteFortyNineText = "" & TextHelper.Character281TrnNo()
                    ' Column 15 is copied trimmed, with no formatting.
                    Sections(InitialMatchCount)._salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText) & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteFiftyOneText = "" & TextHelper.Character281TrnNo()
                    Sections(InitialMatchCount)._salaryNoteFiftyTwoText = "" & TextHelper.Character281TrnNo()
                    ' This clears the form-level field, not the Sections entry. The entry's own
                    ' field 53 is set in the version branch just below.
                    _salaryNoteFiftyThreeText = ""
                    ' DefaultSectionName takes column 0 with no terminator, so it is a plain value
                    ' rather than part of a joined line.
                    Sections(InitialMatchCount).DefaultSectionName = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) & ""

                    ' VersionText must parse as a number, or CDbl throws. Below 2013, every
                    ' trailing field is blank; from 2013 on, the deductor type decides field 53
                    ' and column 16 supplies SectionTitle.
                    If CDbl(AppStartup.VersionText) < 2013 Then
                        Sections(InitialMatchCount)._salaryNoteFiftyThreeText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount).SectionTitle = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftyFiveText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftySixText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftySevenText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftyEightText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftyNineText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteSixtyText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteSixtyOneText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteSixtyTwoText = "" & TextHelper.Character281TrnNo()
                    Else
                        ' The deductor type code comes from DataSheet cell (15, 1) and is
                        ' recomputed for each comparison. It selects one of three decoded values:
                        ' one for the first code, one shared by seven other codes, and a default
                        ' for everything else.
                        If Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34644) Then
                            Sections(InitialMatchCount)._salaryNoteFiftyThreeText = StringDecoder.ReadString(86441) & TextHelper.Character281TrnNo()
                        ElseIf Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34677) Or
                            Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34671) Or
                            Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34686) Or
                            Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34823) Or
                            Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34826) Or
                            Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(59294) Or
                            Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(955) Then
                            Sections(InitialMatchCount)._salaryNoteFiftyThreeText = StringDecoder.ReadString(59297) & TextHelper.Character281TrnNo()
                        Else
                            Sections(InitialMatchCount)._salaryNoteFiftyThreeText = StringDecoder.ReadString(59304) & TextHelper.Character281TrnNo()
                        End If
                        ' The Sections entry takes SectionTitle from column 16, while the written
                        ' line below reads column 28.
                        Sections(InitialMatchCount).SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).DisplayText) & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftyFiveText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftySixText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftySevenText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftyEightText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteFiftyNineText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteSixtyText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteSixtyOneText = "" & TextHelper.Character281TrnNo()
                        Sections(InitialMatchCount)._salaryNoteSixtyTwoText = "" & TextHelper.Character281TrnNo()
                    End If

                    ' The count advances only once the entry is complete, so the next entry goes
                    ' into the following slot.
                    InitialMatchCount = InitialMatchCount + 1
                End If

                ' Column 11 at 0 with a positive column 10 sets StartFromClm9. The parameter is
                ' passed ByVal, so the change is visible only within this call.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText & "") = CInt(0) And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText & "") > CInt(0) Then
                    StartFromClm9 = True
                End If
                ' This stop test also runs for rows that skipped the Sections branch, so a blank
                ' row ends the loop whichever path it took.
                If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim() = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                ' A negative column 10 skips the row without stopping the loop; an empty cell
                ' counts as 0 and passes.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText & "") >= 0 Then
                    ' A blank column 4 ends the loop even when column 0 still has text.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText) = "" Then
                        Exit For
                    End If

                    ' Only rows whose column 11 equals CurrentQtr produce a line. For example,
                    ' with CurrentQtr 3, a cell showing "3" matches and a cell showing "4" is
                    ' skipped.
                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText & "") = CurrentQtr Then

                        ' The wait message shows the quarter read from Form281Date and the number
                        ' of the line about to be written.
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(86221) & CStr(CurQtr) & StringDecoder.ReadString(86244) & CStr(RowCounter.RecordNumber))

                        ' The header fields follow the same order and values as in a Sections
                        ' entry, so the two stay aligned.
                        _salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.Character281TrnNo()
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.Character281TrnNo()
                        _salaryNoteTwentyThreeText = TAN & TextHelper.Character281TrnNo()
                        _salaryNoteTwentyFourText = Form281Date
                        _salaryNoteTwentyFiveText = CStr(Index) & TextHelper.Character281TrnNo()
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.Character281TrnNo()

                        ' _exportFilePath is compared with a decoded value to choose how fields 27
                        ' and 32 are filled.
                        If _exportFilePath = StringDecoder.ReadString(15050) Then
                            ' Column 3, upper-cased and trimmed, is tested against three decoded
                            ' values. For any other value, field 27 is column 2 and field 32 is
                            ' FindTextByKey on column 3 padded by PadToWidthTen. For the three
                            ' listed values, both fields come from lookups on column 4 with three
                            ' substrings removed.
                            If UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) <> StringDecoder.ReadString(34445) And UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) <> StringDecoder.ReadString(34487) And UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) <> StringDecoder.ReadString(34466) Then
                                _salaryNoteTwentySevenText = AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText & TextHelper.Character281TrnNo()
                                _salaryNoteThirtyTwoText = PadToWidthTen(Trim(FindTextByKey(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)))) & TextHelper.Character281TrnNo()
                            Else
                                _salaryNoteTwentySevenText = Replace(Replace(Replace(CStr(FindAmountByLabel(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText))), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.Character281TrnNo()
                                _salaryNoteThirtyTwoText = Replace(Replace(Replace(FindTextByLabel(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText)), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.Character281TrnNo()
                            End If
                        Else
                            ' On this path, field 27 is trimmed column 2 when VersionText is above
                            ' 2009 and blank otherwise, and field 32 is always blank.
                            If CDbl(AppStartup.VersionText) > 2009 Then
                                If UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) = StringDecoder.ReadString(34445) Or UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) = StringDecoder.ReadString(34487) Or UCase(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText)) = StringDecoder.ReadString(34466) Then
                                    _salaryNoteTwentySevenText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.Character281TrnNo()
                                Else
                                    _salaryNoteTwentySevenText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.Character281TrnNo()
                                End If
                            Else
                                _salaryNoteTwentySevenText = "" & TextHelper.Character281TrnNo()
                            End If
                            _salaryNoteThirtyTwoText = "" & TextHelper.Character281TrnNo()
                        End If

                        _salaryNoteTwentyEightText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteTwentyNineText = "" & TextHelper.Character281TrnNo()
                        ' Column 3 goes into field 30 on both paths, trimmed only.
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText) & TextHelper.Character281TrnNo()
                        _salaryNoteThirtyOneText = "" & TextHelper.Character281TrnNo()
                        ' Field 33 here is column 4 with three substrings removed; unlike the
                        ' Sections entry, it is not split and rejoined.
                        _salaryNoteThirtyThreeText = Replace(Replace(Replace(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.Character281TrnNo()

                        ' Amounts on this path go through String.Format with a decoded format
                        ' string applied to the cell's display text, rather than the FormatNumber
                        ' used for Sections entries.
                        _salaryNoteThirtyFourText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.Character281TrnNo()
                        _salaryNoteThirtyFiveText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText) & TextHelper.Character281TrnNo()
                        _salaryNoteThirtySixText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 9).DisplayText) & TextHelper.Character281TrnNo()
                        _salaryNoteThirtySevenText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText) & TextHelper.Character281TrnNo()
                        _salaryNoteThirtyEightText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteThirtyNineText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText) & TextHelper.Character281TrnNo()
                        _salaryNoteFortyText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteFortyOneText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteFortyTwoText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText) & TextHelper.Character281TrnNo()

                        Dim StrDateOfDeduction As String
                        If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText = "" Then
                            StrDateOfDeduction = ""
                        Else
                            StrDateOfDeduction = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText).ToString(StringDecoder.ReadString(83842))
                        End If
                        ' Dates are handled the same way as in the Sections entry: blank stays
                        ' blank, otherwise the date is parsed, reformatted and has three
                        ' substrings removed.
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(StrDateOfDeduction, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Character281TrnNo()

                        Dim strDate1 As String
                        If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText.ToString() <> "" Then
                            strDate1 = CDate(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText).ToString(StringDecoder.ReadString(83842))
                        Else
                            strDate1 = ""
                        End If
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(strDate1, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Character281TrnNo()

                        ' Panno has the same three substrings removed as the dates. With the
                        ' default empty Panno, the field holds only its terminator.
                        _salaryNoteFortyFiveText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Panno, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.Character281TrnNo()
                        _salaryNoteFortySixText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteFortySevenText = "" & TextHelper.Character281TrnNo()

                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteFortyEightText = "" & TextHelper.Character281TrnNo()
                        Else
                            _salaryNoteFortyEightText = "" & TextHelper.Character281TrnNo()
                        End If

                        _salaryNoteFortyNineText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText) & TextHelper.Character281TrnNo()
                        _salaryNoteFiftyOneText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteFiftyTwoText = "" & TextHelper.Character281TrnNo()
                        ' Cleared first, then set on both version paths below, so no value carries
                        ' over from the previous row.
                        _salaryNoteFiftyThreeText = ""

                        ' Below 2013, fields 53 to 58 and SectionTitle are blank. Fields 59 to 62
                        ' are blanked after this branch on every path.
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            _salaryNoteFiftyThreeText = "" & TextHelper.Character281TrnNo()
                            SectionTitle = "" & TextHelper.Character281TrnNo()
                            _salaryNoteFiftyFiveText = "" & TextHelper.Character281TrnNo()
                            _salaryNoteFiftySixText = "" & TextHelper.Character281TrnNo()
                            _salaryNoteFiftySevenText = "" & TextHelper.Character281TrnNo()
                            _salaryNoteFiftyEightText = "" & TextHelper.Character281TrnNo()
                        Else
                            If Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34644) Then
                                _salaryNoteFiftyThreeText = StringDecoder.ReadString(86441) & TextHelper.Character281TrnNo()
                            ElseIf Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34677) Or
                                Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34671) Or
                                Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34686) Or
                                Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34823) Or
                                Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(34826) Or
                                Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(59294) Or
                                Trim(AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()))) = StringDecoder.ReadString(955) Then
                                _salaryNoteFiftyThreeText = StringDecoder.ReadString(59297) & TextHelper.Character281TrnNo()
                            Else
                                _salaryNoteFiftyThreeText = StringDecoder.ReadString(59304) & TextHelper.Character281TrnNo()
                            End If
                            ' SectionTitle for the written line comes from column 28, whereas a
                            ' Sections entry reads column 16.
                            SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 28).DisplayText) & TextHelper.Character281TrnNo()
                            _salaryNoteFiftyFiveText = "" & TextHelper.Character281TrnNo()
                            _salaryNoteFiftySixText = "" & TextHelper.Character281TrnNo()
                            _salaryNoteFiftySevenText = "" & TextHelper.Character281TrnNo()
                            _salaryNoteFiftyEightText = "" & TextHelper.Character281TrnNo()
                        End If

                        _salaryNoteFiftyNineText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteSixtyText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteSixtyOneText = "" & TextHelper.Character281TrnNo()
                        _salaryNoteSixtyTwoText = "" & TextHelper.Character281TrnNo()

                        ' boolCreated is a form-level flag that only ever turns on here. Once any
                        ' written row has text in column 21, it stays True for later rows and is
                        ' not reset in this method.
                        If Not boolCreated Then
                            If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 21).DisplayText <> "" Then
                                boolCreated = True
                            Else
                                boolCreated = False
                            End If
                        End If

                        ' The 42 fields are joined in numeric order, with SectionTitle in slot 54.
                        ' The three substrings are removed again from the whole line, which also
                        ' catches any that formed across field boundaries, and a newline ends the
                        ' line.
                        SB7.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText & _salaryNoteTwentyFiveText & _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _salaryNoteTwentyEightText & _salaryNoteTwentyNineText & _salaryNoteThirtyText & _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText & _salaryNoteThirtyThreeText & _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText & _salaryNoteThirtySixText & _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _salaryNoteFortyText & _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText & _salaryNoteFortyFiveText & _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText & _salaryNoteFortyNineText & _salaryNoteFiftyText & _salaryNoteFiftyOneText & _salaryNoteFiftyTwoText & _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText & _salaryNoteFiftySixText & _salaryNoteFiftySevenText & _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText & _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)

                        ' ErrorFlag goes up once per written line, but only when VersionText is
                        ' above 2012 and CurrentQtr equals AppStartup.TaxRate minus 2.
                        If CDbl(AppStartup.VersionText) > 2012 And CurrentQtr = AppStartup.TaxRate - 2 Then
                            RowCounter.ErrorFlag += 1
                        End If
                        ' Both counters advance only for written lines. For example, with
                        ' CurrentRow 5 and three matched rows, the lines get numbers 6, 7, 8 and
                        ' records 1, 2, 3. Afterwards RecordNumber is 9 and Index is 4.
                        RowCounter.RecordNumber += 1
                        Index += 1
                        ' _excessAmount is updated only when a line is written, so if no row
                        ' matches it keeps its previous value.
                        _excessAmount = Index

                    End If
                End If
            Next

            ' If no row matches, the result is an empty string rather than Nothing.
            Return SB7.ToString

        Catch ex As Exception
            ' After the message box, the function ends with no Return, so the caller gets Nothing.
            ' Changes already made to Sections, InitialMatchCount and the shared counters before
            ' the failure remain in place.
            Dim result = MsgBox(ex.Message.ToString)
        End Try

    End Function

#End Region


End Class
