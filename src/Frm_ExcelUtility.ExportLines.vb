' Turns rows of the summary sheet into newline-terminated export lines for one challan serial, and
' records rows whose column 8 value is not positive as entries of the Sections array. Control runs
' once down the sheet through the shared row index LicenseValidator.RetryCount, while
' RowCounter.RecordNumber supplies consecutive line numbers, so both shared members keep changed
' values after the call. Each exported row is first spread over the form's _salaryNote fields and
' SectionTitle, then joined in a fixed order into one line. Sections, InitialMatchCount and
' _isConsolidated live on the form and are not reset here, so state left by an earlier call
' decides what a later call stores.
Imports DxExcel = DevExpress.Spreadsheet
Imports System.Text
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports MySql.Data.MySqlClient
Imports System.Math
Imports WatiN.Core
Imports DevExpress.XtraSpreadsheet
Imports ExtExpress.App_Code
Imports System.Net.Mail
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports Activation



Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds one export line for each row whose column 8 is positive and whose column 18 equals
    ''' challanSerial. The scan starts at row index 2 and runs until totalrow or the first blank
    ''' row. Rows with column 8 zero or less are never exported; subject to the _isConsolidated and
    ''' PanMissing test, they are appended to Sections instead. Each returned line ends with
    ''' Environment.NewLine.
    ''' </summary>
    Private Function BuildExportText(ByVal challanSerial As Integer, ByVal Token As String, ByVal lastLineNumber As Integer, Optional ByVal ProjectName As String = "", Optional ByVal AdvanceTaxFlag As Boolean = False, Optional ByVal ExportFlag As Boolean = False) As String
        ' Assigned only after the loop finishes, so when the catch block runs the function returns
        ' Nothing instead of a partial text.
        Dim strExcelOut As String
        ' Written with CStr as the fifth field of each exported line, so the first line carries
        ' "1", the second "2", and so on.
        Dim FinancialYear As Double
        Dim IntSerialNo As Integer
        ' Starts False on every call. Once the first zero-tax row is stored it becomes True, which
        ' keeps the gate at the zero-tax test open for the rest of this call even though
        ' _isConsolidated has also become True.
        Dim PanMissing As Boolean
        Try
            ' Removes the text returned by StringDecoder.ReadString(206) from ProjectName, then
            ' Val reads only the leading number, so a remainder of "7X" gives 7 and one with no
            ' leading digits gives 0; the result is used only in the wait message.
            Dim strproject As Integer = CInt(Val(Replace(ProjectName, StringDecoder.ReadString(206), "")))
            IntSerialNo = 0
            Dim WordList As Object
            Dim CleanText As String
            ' Collects every exported line in order; its final text is the return value.
            Dim STRTokenNumber As New System.Text.StringBuilder
            FinancialYear = 1
            ' A lastLineNumber of 4 gives 5 as the first line number.
            RowCounter.RecordNumber = lastLineNumber + 1
            IntSerialNo = CInt(RowCounter.RecordNumber)
            Dim fs As New Scripting.FileSystemObject
            Dim WordIndex As Double
            ' BottomRowIndex is zero-based and the For bound is inclusive, so the last used row is
            ' visited. The loop starts at index 2, so rows 0 and 1 are never read.
            Dim totalrow As Integer = AppStartup.SummarySheet.GetDataRange().BottomRowIndex

            ' The counter is the shared member LicenseValidator.RetryCount, so after return it
            ' holds the row where the scan stopped, or totalrow + 1 if no blank row ended it
            ' early.
            For LicenseValidator.RetryCount = 2 To totalrow

                ' Val of a blank cell is 0, so a blank column 8 counts as zero tax. The gate is
                ' open when _isConsolidated is False or PanMissing is True. On a first call with
                ' _isConsolidated False, the first zero-tax row sets both flags and every later
                ' zero-tax row in that call is still stored. On a later call PanMissing starts
                ' False, so if _isConsolidated is still True no zero-tax rows are stored at all.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") <= 0 And (Not _isConsolidated Or PanMissing) Then

                    ' Select Case True runs the first case whose expression is True, so a row
                    ' blank in both column 0 and column 4 ends the scan before anything is stored
                    ' for it.
                    Select Case True
                        Case AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = ""
                            Exit For

                        Case Else

                            ' Setting this form field closes the gate for later calls; within this
                            ' call, PanMissing keeps it open.
                            _isConsolidated = True
                            PanMissing = True
                            AppStartup.ShowWaitMessage("Pan Not Found " & strproject & ", Sr.No " & IntSerialNo)
                            IntSerialNo = IntSerialNo + 1
                            ' ReDim Preserve grows Sections so that index InitialMatchCount exists
                            ' while keeping earlier entries. Because the counter moves up only
                            ' after the entry is filled, each stored row takes a new slot at the
                            ' end; with InitialMatchCount at 0 the array gets its first element.
                            ReDim Preserve Sections(InitialMatchCount)
                            ' This uses the current RowCounter.RecordNumber, which advances only
                            ' for exported lines, so the entry carries the number the next
                            ' exported line will get. IntSerialNo, shown in the message above,
                            ' advances per zero-tax row instead. With lastLineNumber 4, two zero-tax
                            ' rows and then an exported row, the messages show 5 and 6, both
                            ' entries hold "5", and the exported line is numbered 5.
                            Sections(InitialMatchCount)._salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.getdatacode()
                            ' The entry's fields mirror the layout of an exported line. Each field
                            ' except ProjectName is followed by the text from
                            ' TextHelper.getdatacode(), so ProjectName is joined directly to the
                            ' field after it.
                            Sections(InitialMatchCount)._salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteTwentyThreeText = Token & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteTwentyFourText = ProjectName
                            Sections(InitialMatchCount)._salaryNoteTwentyFiveText = CStr(FinancialYear) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteTwentySevenText = TextHelper.getdatacode() & ""
                            Sections(InitialMatchCount)._salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteTwentyNineText = TextHelper.getdatacode() & ""
                            Sections(InitialMatchCount)._salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteThirtyOneText = TextHelper.getdatacode() & ""
                            ' Column 3 is passed through AppStartup.FormatAmountToWidth with a
                            ' width of 10 before its trailing separator is added.
                            Sections(InitialMatchCount)._salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.getdatacode()

                            ' Column 4 is trimmed and three substrings are removed, then it is
                            ' split on a fourth text with no limit on the count (-1) and
                            ' case-insensitive matching. The loop below rejoins the pieces with
                            ' single spaces, so each occurrence of the split text becomes one
                            ' space; a text found twice gives three pieces and two spaces.
                            WordList = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                            CleanText = ""
                            For WordIndex = 0 To UBound(WordList, 1)
                                CleanText = CleanText & Space(1) & WordList(WordIndex)
                            Next
                            ' Trimming removes the leading space that the loop puts before the
                            ' first piece.
                            CleanText = Trim(CleanText)
                            ' The same three removals are applied again to the rejoined text
                            ' before the separator is appended.
                            Sections(InitialMatchCount)._salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(CleanText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.getdatacode()

                            ' FormatNumber with 2 decimals, a leading digit, no parentheses and no
                            ' grouping turns "1234.5" into "1234.50" and ".5" into "0.50". Text
                            ' that is not numeric throws, and the catch block then ends the whole
                            ' export.
                            Sections(InitialMatchCount)._salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteThirtyEightText = TextHelper.getdatacode() & ""
                            Sections(InitialMatchCount)._salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteFortyText = TextHelper.getdatacode() & ""
                            Sections(InitialMatchCount)._salaryNoteFortyOneText = TextHelper.getdatacode() & ""
                            Sections(InitialMatchCount)._salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()

                            ' The implicit String-to-Date conversion follows the current culture
                            ' and throws on text it cannot read. "dd-MMM-yy" gives a day, a month
                            ' abbreviation and a two-digit year; three substrings are then removed
                            ' from that result.
                            Dim TDSDate As Date = AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText
                            Dim TDSDateConvert As String = TDSDate.ToString("dd-MMM-yy")
                            Sections(InitialMatchCount)._salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(TDSDateConvert, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.getdatacode()

                            ' In this path a blank column 14 yields only the separator instead of
                            ' a date.
                            If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText.ToString <> "" Then
                                Dim TDSDateTDSPaidg As Date = AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText
                                Dim TDSDateTDSPaid As String = TDSDateTDSPaidg.ToString("dd-MMM-yy")
                                Sections(InitialMatchCount)._salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(TDSDateTDSPaid, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.getdatacode()
                            Else
                                Sections(InitialMatchCount)._salaryNoteFortyFourText = TextHelper.getdatacode() & ""
                            End If

                            Sections(InitialMatchCount)._salaryNoteFortyFiveText = TextHelper.getdatacode() & ""
                            ' Column 8 is formatted to 4 decimals, so "0" is stored as "0.0000".
                            Sections(InitialMatchCount)._salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteFortySevenText = TextHelper.getdatacode() & ""

                            ' VersionText must convert to a number. For values above 2012 the
                            ' field is left empty; otherwise it takes column 7. For whole-number
                            ' years this test and the one below split at the same point, while a
                            ' value such as 2012.5 passes both > 2012 and < 2013.
                            If CDbl(AppStartup.VersionText) > 2012 Then
                                Sections(InitialMatchCount)._salaryNoteFortyEightText = TextHelper.getdatacode() & ""
                            Else
                                Sections(InitialMatchCount)._salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.getdatacode()
                            End If

                            Sections(InitialMatchCount)._salaryNoteFortyNineText = TextHelper.getdatacode() & ""
                            Sections(InitialMatchCount)._salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.getdatacode()
                            Sections(InitialMatchCount)._salaryNoteFiftyOneText = TextHelper.getdatacode() & ""
                            Sections(InitialMatchCount)._salaryNoteFiftyTwoText = TextHelper.getdatacode() & ""

                            ' Clears the form-level field, not the entry's field; the entry's
                            ' value is assigned in the branch below.
                            _salaryNoteFiftyThreeText = ""

                            ' Only Sections entries get DefaultSectionName, taken from column 0
                            ' without a separator.
                            Sections(InitialMatchCount).DefaultSectionName = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) & ""
                            ' The two branches differ only in the field 53 text and SectionTitle.
                            ' From 2013 on, these come from getSectionCodeFY2013 applied to column
                            ' 0 and from column 20; every other field in the block is empty in
                            ' both branches.
                            If CDbl(AppStartup.VersionText) < 2013 Then
                                Sections(InitialMatchCount)._salaryNoteFiftyThreeText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount).SectionTitle = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftyFiveText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftySixText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftySevenText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftyEightText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftyNineText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteSixtyText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteSixtyOneText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteSixtyTwoText = TextHelper.getdatacode() & ""
                            Else
                                Sections(InitialMatchCount)._salaryNoteFiftyThreeText = Trim(getSectionCodeFY2013(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.getdatacode()
                                Sections(InitialMatchCount).SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.getdatacode()
                                Sections(InitialMatchCount)._salaryNoteFiftyFiveText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftySixText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftySevenText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftyEightText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteFiftyNineText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteSixtyText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteSixtyOneText = TextHelper.getdatacode() & ""
                                Sections(InitialMatchCount)._salaryNoteSixtyTwoText = TextHelper.getdatacode() & ""
                            End If

                            ' InitialMatchCount is a form field that is not reset here, so entries
                            ' accumulate across calls and the next ReDim opens the following slot.
                            InitialMatchCount = InitialMatchCount + 1
                    End Select

                End If

                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = 0 And Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then
                    AdvanceTaxFlag = True
                End If

                ' A blank row still has to end the scan when the zero-tax gate was closed and the
                ' Select Case never ran, because its blank column 8 keeps it out of the export
                ' branch below.
                If AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                ' Only rows with a positive column 8 value can be exported. Among them, a blank
                ' column 0 ends the whole scan even if column 4 holds text.
                If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText & "") > 0 Then

                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText) = "" Then
                        Exit For
                    End If

                    ' Val of an empty column 18 is 0, so a challanSerial of 0 selects rows whose
                    ' column 18 is blank.
                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText & "") = challanSerial Then

                        ' These form-level fields are overwritten for every exported row, so after
                        ' return they hold the values of the last row exported.
                        _salaryNoteTwentyOneText = CStr(RowCounter.RecordNumber) & TextHelper.getdatacode()
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.getdatacode()
                        _salaryNoteTwentyThreeText = Token & TextHelper.getdatacode()
                        _salaryNoteTwentyFourText = ProjectName
                        _salaryNoteTwentyFiveText = CStr(FinancialYear) & TextHelper.getdatacode()
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.getdatacode()
                        _salaryNoteTwentySevenText = TextHelper.getdatacode() & ""
                        _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.getdatacode()
                        _salaryNoteTwentyNineText = TextHelper.getdatacode() & ""
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.getdatacode()
                        _salaryNoteThirtyOneText = TextHelper.getdatacode() & ""
                        _salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.getdatacode()

                        WordList = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                        CleanText = ""
                        For WordIndex = 0 To UBound(WordList, 1)
                            CleanText = CleanText & Space(1) & WordList(WordIndex)
                        Next
                        CleanText = Trim(CleanText)
                        _salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(CleanText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.getdatacode()

                        _salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                        _salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                        _salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                        _salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                        _salaryNoteThirtyEightText = TextHelper.getdatacode() & ""
                        _salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                        _salaryNoteFortyText = TextHelper.getdatacode() & ""
                        _salaryNoteFortyOneText = TextHelper.getdatacode() & ""
                        _salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()

                        ' Column 6 must hold text that converts to a Date, or the catch block ends
                        ' the export.
                        Dim TDSDate As Date = AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 6).DisplayText
                        Dim TDSDateConvert As String = TDSDate.ToString("dd-MMM-yy")
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(TDSDateConvert, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.getdatacode()

                        ' Column 14 must hold text that converts to a Date. Unlike the Sections
                        ' path, this one does not check for a blank cell before converting.
                        Dim TDSDateTDSPaidg As Date = AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 14).DisplayText
                        Dim TDSDateTDSPaid As String = TDSDateTDSPaidg.ToString("dd-MMM-yy")
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(TDSDateTDSPaid, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.getdatacode()

                        _salaryNoteFortyFiveText = TextHelper.getdatacode() & ""
                        _salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.getdatacode()
                        _salaryNoteFortySevenText = TextHelper.getdatacode() & ""

                        ' Uses the same year tests as the Sections path, so a stored entry and an
                        ' exported line built from the same row would match field for field.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteFortyEightText = TextHelper.getdatacode() & ""
                        Else
                            _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.getdatacode()
                        End If

                        _salaryNoteFortyNineText = TextHelper.getdatacode() & ""
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.getdatacode()
                        _salaryNoteFiftyOneText = TextHelper.getdatacode() & ""
                        _salaryNoteFiftyTwoText = TextHelper.getdatacode() & ""

                        _salaryNoteFiftyThreeText = ""

                        If CDbl(AppStartup.VersionText) < 2013 Then
                            _salaryNoteFiftyThreeText = TextHelper.getdatacode() & ""
                            SectionTitle = TextHelper.getdatacode() & ""
                            _salaryNoteFiftyFiveText = TextHelper.getdatacode() & ""
                            _salaryNoteFiftySixText = TextHelper.getdatacode() & ""
                            _salaryNoteFiftySevenText = TextHelper.getdatacode() & ""
                            _salaryNoteFiftyEightText = TextHelper.getdatacode() & ""
                        Else
                            _salaryNoteFiftyThreeText = Trim(getSectionCodeFY2013(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.getdatacode()
                            SectionTitle = Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.getdatacode()
                            _salaryNoteFiftyFiveText = TextHelper.getdatacode() & ""
                            _salaryNoteFiftySixText = TextHelper.getdatacode() & ""
                            _salaryNoteFiftySevenText = TextHelper.getdatacode() & ""
                            _salaryNoteFiftyEightText = TextHelper.getdatacode() & ""
                        End If

                        ' These four fields are empty in both year branches, so they are set once
                        ' here after the branch.
                        _salaryNoteFiftyNineText = TextHelper.getdatacode() & ""
                        _salaryNoteSixtyText = TextHelper.getdatacode() & ""
                        _salaryNoteSixtyOneText = TextHelper.getdatacode() & ""
                        _salaryNoteSixtyTwoText = TextHelper.getdatacode() & ""

                        ' Joins 42 pieces in fixed order, field 21 through field 62, with
                        ' SectionTitle standing in place of field 54. The three substring removals
                        ' run once more over the whole line before Environment.NewLine is
                        ' appended, so they also reach the text that TextHelper.getdatacode()
                        ' adds.
                        STRTokenNumber.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText & _salaryNoteTwentyFiveText & _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _salaryNoteTwentyEightText & _salaryNoteTwentyNineText & _salaryNoteThirtyText & _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText & _salaryNoteThirtyThreeText & _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText & _salaryNoteThirtySixText & _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _salaryNoteFortyText & _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText & _salaryNoteFortyFiveText & _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText & _salaryNoteFortyNineText & _salaryNoteFiftyText & _salaryNoteFiftyOneText & _salaryNoteFiftyTwoText & _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText & _salaryNoteFiftySixText & _salaryNoteFiftySevenText & _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText & _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & System.Environment.NewLine)

                        ' Line numbers run consecutively from lastLineNumber + 1, one per exported
                        ' line. FinancialYear counts exported lines starting from 1, and
                        ' _excessAmount ends as that count plus one, so after three lines both
                        ' hold 4.
                        RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                        FinancialYear = FinancialYear + 1
                        _excessAmount = FinancialYear
                    End If
                End If
            Next
            ' Also reached after an Exit For, so rows below a blank row are never read and the
            ' lines built so far are returned.
            strExcelOut = STRTokenNumber.ToString
        Catch ex As Exception
            ' The error is shown and not rethrown. Line numbers, Sections entries and flags
            ' already changed before the failure stay changed, and the caller receives Nothing.
            MsgBox(ex.Message.ToString)
        End Try
        Return strExcelOut
    End Function

End Class
