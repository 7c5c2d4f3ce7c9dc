' Builds a text report from the shared summary worksheet, with one line for each qualifying row
' and fields joined by TextHelper.FieldSeparator. The scan starts at row index 2 and runs to the
' last used row. LicenseValidator.RetryCount serves as the row cursor, so it stays advanced after
' the call. Two kinds of rows produce lines: rows with a zero or empty amount in column 9, which
' are stored in a new Sections entry, and rows with a positive column 8 whose column 18 equals
' nVoucherNo, which are built in the form's own fields. Running counters, flags and the numeric
' value of AppStartup.VersionText control numbering and which trailing fields are filled.
Imports DevExpress.Spreadsheet
Imports ExtExpress
Imports System.Drawing.Printing
Imports System.Text
Imports Microsoft
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Office.Utils
Imports DevExpress.Office.Commands
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Utils
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns every emitted line as one string, each line ending in Environment.NewLine. LineNo
    ''' and RecNo give the starting numbers for those lines. HasUnmatchedRows is only ever set to
    ''' True here, so the caller must reset it before calling. If any step throws, the partial text
    ''' is dropped and the function returns Nothing, because its result is never assigned.
    ''' </summary>
    Private Function BuildSheetReport(nYearb As Double, nVoucherNo As Double, Optional BatchNo As String = "", Optional ChallanRecNo As String = "", Optional LineNo As Double = 0.0, Optional ByRef HasUnmatchedRows As Boolean = False, Optional OnlyCertificate As Boolean = False) As String

        Try
            Dim merge As String = ""
            Dim str As String
            Dim ArrayData As Object
            Dim NameText As String
            Dim AddressData As String
            Dim oString As New System.Text.StringBuilder
            Dim RecNo As Double
            Dim dateValue As DateTime
            Dim zeroPaidDate As String
            Dim zeroDepositDate As String
            Dim paidDate As String
            Dim depositDate As String
            Dim m As Double
            Dim lastrownumber As Integer
            ' rowZero becomes True only inside the zero-amount branch. With OnlyCertificate True
            ' it starts False and can never turn True, so that branch is skipped for the whole
            ' call.
            Dim rowZero As Boolean = False

            ' RecNo numbers records within this call and is shared by both kinds of rows, so the
            ' numbering runs on across them.
            RecNo = 1
            Dim objfso As New Scripting.FileSystemObject

            ' BottomRowIndex is zero-based, like the Cells.Item indices below. A sheet whose data
            ' reaches its tenth row gives 9.
            lastrownumber = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
            ' Starting the cursor at 2 means rows 0 and 1 are never read. The shared cursor keeps
            ' its last value after the function returns.
            LicenseValidator.RetryCount = 2
            While LicenseValidator.RetryCount <= lastrownumber
                Dim amountText As String = AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 9).DisplayText
                ' The Nothing guard feeds Val a string. Val("") is 0, so a blank column 9 counts
                ' as a zero amount and the row enters the branch below.
                If amountText Is Nothing Then
                    amountText = ""
                End If
                If Val(amountText) <= 0 AndAlso (OnlyCertificate = False Or rowZero = True) Then
                    ' A blank column 4 on a zero-amount row ends the whole scan, not just this
                    ' row.
                    If AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                        Exit While
                    End If

                    ' This flag is set once any zero-amount line has been written. Nothing here
                    ' clears it.
                    _isTemplateLoaded = True
                    rowZero = True
                    ' InitialMatchCount acts as the next free Sections slot. If it is 3, the array
                    ' is resized to indices 0..3, the existing entries are kept, and entry 3 is
                    ' filled. The count rises at the end of this branch.
                    ReDim Preserve Sections(CInt(InitialMatchCount))

                    With Sections(CInt(InitialMatchCount))
                        ._salaryNoteTwentyOneText = CStr(LineNo) & TextHelper.FieldSeparator()
                        ._salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.FieldSeparator()
                        ._salaryNoteTwentyThreeText = BatchNo & TextHelper.FieldSeparator()
                        ' ChallanRecNo has no separator appended, so its text runs straight into
                        ' the RecNo field that follows.
                        ._salaryNoteTwentyFourText = ChallanRecNo
                        ._salaryNoteTwentyFiveText = CStr(RecNo) & TextHelper.FieldSeparator()
                        ._salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.FieldSeparator()
                        ._salaryNoteTwentySevenText = "" & TextHelper.FieldSeparator()
                        ._salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteTwentyNineText = "" & TextHelper.FieldSeparator()
                        ._salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteThirtyOneText = "" & TextHelper.FieldSeparator()
                        ' Matched rows format the same column 3 through
                        ' AppStartup.FormatAmountToWidth instead, so the two kinds of lines can
                        ' render this field differently.
                        ._salaryNoteThirtyTwoText = PreAddZero(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.FieldSeparator()
                        merge = ""
                        merge = TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 2).DisplayText)
                        ' Three decoded substrings are removed from the column 4 text. Matched
                        ' rows remove the same three substrings from their whole output line.
                        ._salaryNoteThirtyThreeText = Replace(Replace(Replace(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.FieldSeparator()
                        ' From here on, zero-amount rows read most values one column to the right
                        ' of matched rows. Amounts come from columns 11–14 and 16 here, but from
                        ' 10–13 and 15 there; the paid date from 7 against 6; the amount from 9
                        ' against 8.
                        ._salaryNoteThirtyFourText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 11).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteThirtyFiveText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 12).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteThirtySixText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 13).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteThirtySevenText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 14).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteThirtyEightText = "" & TextHelper.FieldSeparator()
                        ._salaryNoteThirtyNineText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 16).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteFortyText = "" & TextHelper.FieldSeparator()
                        ._salaryNoteFortyOneText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 5).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteFortyTwoText = String.Format(StringDecoder.ReadString(86269), AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 6).DisplayText) & TextHelper.FieldSeparator()
                        ' CDate throws if column 7 is not a date. The catch below then ends the
                        ' entire report, not just this row.
                        dateValue = CDate(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 7).DisplayText)
                        zeroPaidDate = dateValue.ToString(StringDecoder.ReadString(83842))
                        ._salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(zeroPaidDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        ' The second date is optional here. A blank column 15 gives an empty field
                        ' instead of a CDate failure.
                        If AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 15).DisplayText.ToString <> "" Then
                            dateValue = CDate(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 15).DisplayText)
                            zeroDepositDate = dateValue.ToString(StringDecoder.ReadString(83842))
                            ._salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(zeroDepositDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        Else
                            ._salaryNoteFortyFourText = "" & TextHelper.FieldSeparator()
                        End If
                        ._salaryNoteFortyFiveText = "" & TextHelper.FieldSeparator()
                        ' The column 9 amount uses a different decoded format string from the
                        ' other amount fields.
                        ._salaryNoteFortySixText = String.Format(StringDecoder.ReadString(86284), AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 9).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteFortySevenText = "" & TextHelper.FieldSeparator()
                        ' VersionText is parsed as a number on every use. If it is not numeric,
                        ' CDbl throws and the report is abandoned.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            ._salaryNoteFortyEightText = "" & TextHelper.FieldSeparator()
                        Else
                            ._salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 8).DisplayText) & TextHelper.FieldSeparator()
                        End If
                        ._salaryNoteFortyNineText = "" & TextHelper.FieldSeparator()
                        ._salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.FieldSeparator()
                        ._salaryNoteFiftyOneText = "" & TextHelper.FieldSeparator()
                        ._salaryNoteFiftyTwoText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFiftyThreeText = ""
                        ' DefaultSectionName keeps column 0 with no separator. It is stored on the
                        ' section entry but is not part of the output line.
                        .DefaultSectionName = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 0).DisplayText) & ""
                        ' The two checks are not exact complements. A value such as 2012.5 passes
                        ' both, and the second block then overwrites the fields set here with
                        ' blanks.
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            ._salaryNoteFiftyThreeText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 0).DisplayText) & TextHelper.FieldSeparator()
                            .SectionTitle = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 21).DisplayText) & TextHelper.FieldSeparator()
                            ._salaryNoteFiftyFiveText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftySixText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftySevenText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftyEightText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()
                        End If
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            ._salaryNoteFiftyThreeText = "" & TextHelper.FieldSeparator()
                            .SectionTitle = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftyFiveText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftySixText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftySevenText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftyEightText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                            ._salaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()
                        End If
                        ' The line is 42 fields in a fixed order, split over three statements.
                        ' That order is the output layout, so any field added or moved shifts
                        ' every later position.
                        str = ._salaryNoteTwentyOneText & ._salaryNoteTwentyTwoText & ._salaryNoteTwentyThreeText & ._salaryNoteTwentyFourText & ._salaryNoteTwentyFiveText & ._salaryNoteTwentySixText & ._salaryNoteTwentySevenText & ._salaryNoteTwentyEightText & ._salaryNoteTwentyNineText & ._salaryNoteThirtyText & ._salaryNoteThirtyOneText & ._salaryNoteThirtyTwoText & ._salaryNoteThirtyThreeText & ._salaryNoteThirtyFourText & ._salaryNoteThirtyFiveText
                        str = str & ._salaryNoteThirtySixText & ._salaryNoteThirtySevenText & ._salaryNoteThirtyEightText & ._salaryNoteThirtyNineText & ._salaryNoteFortyText & ._salaryNoteFortyOneText & ._salaryNoteFortyTwoText & ._salaryNoteFortyThreeText & ._salaryNoteFortyFourText & ._salaryNoteFortyFiveText & ._salaryNoteFortySixText & ._salaryNoteFortySevenText & ._salaryNoteFortyEightText & ._salaryNoteFortyNineText & ._salaryNoteFiftyText
                        ' Unlike matched rows, this line is not stripped of the three decoded
                        ' substrings as a whole. Only column 4 and the date had them removed.
                        str = str & ._salaryNoteFiftyOneText & ._salaryNoteFiftyTwoText & ._salaryNoteFiftyThreeText & .SectionTitle & ._salaryNoteFiftyFiveText & ._salaryNoteFiftySixText & ._salaryNoteFiftySevenText & ._salaryNoteFiftyEightText & ._salaryNoteFiftyNineText & ._salaryNoteSixtyText & ._salaryNoteSixtyOneText & ._salaryNoteSixtyTwoText & Environment.NewLine
                    End With

                    ' Zero-amount and matched lines go into the same builder, in sheet row order.
                    oString.Append(str)
                    ' LineNo is passed ByVal, so these increments are local to this call.
                    LineNo += 1
                    RecNo += 1
                    InitialMatchCount += 1
                End If

                ' This check runs for every row reached, including zero-amount rows just written.
                ' Because VB And evaluates both sides, both cells are always read. A row with a
                ' positive column 8 but no number in column 18 marks the report as having
                ' unmatched rows.
                If Val(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 18).DisplayText) = 0 And Val(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 8).DisplayText) > 0 Then
                    HasUnmatchedRows = True
                End If

                ' A row with both column 0 and column 4 blank ends the scan, even if later rows
                ' hold data.
                If AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 0).DisplayText.Trim = "" And AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 4).DisplayText.Trim = "" Then
                    Exit While
                End If

                If Val(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 8).DisplayText) > 0 Then
                    ' A positive column 8 with an empty column 0 also ends the scan.
                    If Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 0).DisplayText) = "" Then
                        Exit While
                    End If

                    ' Val returns a Double and the comparison is exact. Column 18 text "12"
                    ' matches nVoucherNo 12. Rows with other voucher numbers are passed over
                    ' without ending the scan.
                    If Val(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 18).DisplayText) = nVoucherNo Then
                        ' These assignments target the form's own fields rather than a Sections
                        ' entry, so after return they hold the values of the last matched row.
                        _salaryNoteTwentyOneText = CStr(LineNo) & TextHelper.FieldSeparator()
                        _salaryNoteTwentyTwoText = StringDecoder.ReadString(961) & TextHelper.FieldSeparator()
                        _salaryNoteTwentyThreeText = BatchNo & TextHelper.FieldSeparator()
                        _salaryNoteTwentyFourText = ChallanRecNo
                        _salaryNoteTwentyFiveText = CStr(RecNo) & TextHelper.FieldSeparator()
                        _salaryNoteTwentySixText = StringDecoder.ReadString(29881) & TextHelper.FieldSeparator()
                        _salaryNoteTwentySevenText = "" & TextHelper.FieldSeparator()
                        _salaryNoteTwentyEightText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 1).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteTwentyNineText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 2).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyTwoText = AppStartup.FormatAmountToWidth(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 3).DisplayText), 10) & TextHelper.FieldSeparator()
                        ' The cleaned column 4 text is split on a decoded delimiter. A limit of -1
                        ' keeps every part, and text comparison ignores case.
                        ArrayData = Split(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 4).DisplayText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), ""), StringDecoder.ReadString(29794), -1, CompareMethod.Text)
                        merge = ""
                        merge = TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 2).DisplayText)
                        NameText = ""
                        ' The parts are rejoined with single spaces and trimmed. Parts "A", "" and
                        ' "B" become " A  B" and then "A  B", so an empty part leaves a double
                        ' space.
                        For m = 0 To UBound(ArrayData, 1)
                            NameText = NameText & Space(1) & ArrayData(m)
                        Next
                        NameText = Trim(NameText)
                        _salaryNoteThirtyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(Trim(NameText), StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & TextHelper.FieldSeparator()
                        ' FormatNumber gives two decimals, a leading zero, no parentheses for
                        ' negatives and no digit grouping. "1234.5" becomes "1234.50" and ".5"
                        ' becomes "0.50". Non-numeric text throws and ends the report.
                        _salaryNoteThirtyFourText = FormatNumber(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyFiveText = FormatNumber(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtySevenText = FormatNumber(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteThirtyEightText = "" & TextHelper.FieldSeparator()
                        _salaryNoteThirtyNineText = FormatNumber(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteFortyText = "" & TextHelper.FieldSeparator()
                        ' This field stays blank for matched rows, while zero-amount rows fill it
                        ' from column 5.
                        _salaryNoteFortyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFortyTwoText = FormatNumber(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        dateValue = CDate(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 6).DisplayText)
                        paidDate = dateValue.ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyThreeText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(paidDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        ' Unlike the zero-amount branch, there is no blank check here. An empty
                        ' column 14 makes CDate throw, and the catch then ends the whole report.
                        dateValue = CDate(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 14).DisplayText)
                        depositDate = dateValue.ToString(StringDecoder.ReadString(83842))
                        _salaryNoteFortyFourText = AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(depositDate, StringDecoder.ReadString(356), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(21327), "") & TextHelper.FieldSeparator()
                        _salaryNoteFortyFiveText = "" & TextHelper.FieldSeparator()
                        ' This amount uses four decimals, so "150" becomes "150.0000".
                        _salaryNoteFortySixText = FormatNumber(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & TextHelper.FieldSeparator()
                        _salaryNoteFortySevenText = "" & TextHelper.FieldSeparator()
                        If CDbl(AppStartup.VersionText) > 2012 Then
                            _salaryNoteFortyEightText = "" & TextHelper.FieldSeparator()
                        Else
                            _salaryNoteFortyEightText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 7).DisplayText) & TextHelper.FieldSeparator()
                        End If
                        _salaryNoteFortyNineText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFiftyText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 19).DisplayText) & TextHelper.FieldSeparator()
                        _salaryNoteFiftyOneText = "" & TextHelper.FieldSeparator()
                        _salaryNoteFiftyTwoText = "" & TextHelper.FieldSeparator()
                        ' The field is cleared first and then set by one of the two branches
                        ' below. Those branches are exact complements, so exactly one runs.
                        _salaryNoteFiftyThreeText = ""
                        If CDbl(AppStartup.VersionText) < 2013 Then
                            _salaryNoteFiftyThreeText = "" & TextHelper.FieldSeparator()
                            SectionTitle = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftyFiveText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftySixText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftySevenText = "" & TextHelper.FieldSeparator()
                            _salaryNoteFiftyEightText = "" & TextHelper.FieldSeparator()
                        Else
                            ' Column 0 goes through getSectionCode27 before trimming, while the
                            ' zero-amount branch writes column 0 as it stands.
                            _salaryNoteFiftyThreeText = Trim(getSectionCode27(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 0).DisplayText)) & TextHelper.FieldSeparator()
                            SectionTitle = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 20).DisplayText) & TextHelper.FieldSeparator()
                            _salaryNoteFiftyFiveText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 21).DisplayText) & TextHelper.FieldSeparator()
                            ' Columns 22 and 24 are normalised by RowCounter.FormatCodeValue and
                            ' RowCounter.FormatRateValue.
                            _salaryNoteFiftySixText = RowCounter.FormatCodeValue(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 22).DisplayText)) & TextHelper.FieldSeparator()
                            _salaryNoteFiftySevenText = Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 23).DisplayText) & TextHelper.FieldSeparator()
                            _salaryNoteFiftyEightText = RowCounter.FormatRateValue(Trim(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 24).DisplayText)) & TextHelper.FieldSeparator()
                        End If
                        ' Fields 59–62 are filled only from 2016 on. For values from 2013 up to
                        ' but not including 2016 they stay blank, although fields 53–58 are
                        ' filled.
                        If CDbl(AppStartup.VersionText) >= 2016 Then
                            AddressData = ""
                            AddressData = ""
                            ' Columns 25–31 are uppercased and joined with a decoded separator,
                            ' and the text is trimmed after each append. Blank columns still add
                            ' their separator.
                            AddressData = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 25).DisplayText))) & ""
                            AddressData = Trim(AddressData)
                            AddressData = AddressData & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 26).DisplayText)))
                            AddressData = Trim(AddressData)
                            AddressData = AddressData & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 27).DisplayText)))
                            AddressData = Trim(AddressData)
                            AddressData = AddressData & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 28).DisplayText)))
                            AddressData = Trim(AddressData)
                            AddressData = AddressData & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 29).DisplayText)))
                            AddressData = Trim(AddressData)
                            AddressData = AddressData & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 30).DisplayText)))
                            AddressData = Trim(AddressData)
                            AddressData = AddressData & StringDecoder.ReadString(29794) & Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 31).DisplayText)))
                            AddressData = Trim(AddressData)
                            ' The extra fields are written only when column 8 is below 20 and
                            ' column 2, as converted by TextHelper.ToText, equals one of three
                            ' decoded values. A column 8 of 25 leaves all four fields blank.
                            If CDbl(AppStartup.VersionText) >= 2016 And Val(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 8).DisplayText) < 20 And (Trim(merge) = StringDecoder.ReadString(34445) Or Trim(merge) = StringDecoder.ReadString(34466) Or Trim(merge) = StringDecoder.ReadString(34487)) Then
                                _salaryNoteFiftyNineText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 34).DisplayText))) & TextHelper.FieldSeparator()
                                _salaryNoteSixtyText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 35).DisplayText))) & TextHelper.FieldSeparator()
                                _salaryNoteSixtyOneText = AddressData & TextHelper.FieldSeparator()
                                _salaryNoteSixtyTwoText = Trim(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells.Item(LicenseValidator.RetryCount, 36).DisplayText))) & TextHelper.FieldSeparator()
                            Else
                                _salaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                                _salaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                                _salaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                                _salaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()
                            End If
                        Else
                            _salaryNoteFiftyNineText = "" & TextHelper.FieldSeparator()
                            _salaryNoteSixtyText = "" & TextHelper.FieldSeparator()
                            _salaryNoteSixtyOneText = "" & TextHelper.FieldSeparator()
                            _salaryNoteSixtyTwoText = "" & TextHelper.FieldSeparator()
                        End If
                        ' The whole 42-field line is stripped of the three decoded substrings
                        ' before it is appended. This can also remove them from numbers, dates or
                        ' addresses inside the line.
                        oString.Append(AppStartup.ReplaceText(AppStartup.ReplaceText(AppStartup.ReplaceText(_salaryNoteTwentyOneText & _salaryNoteTwentyTwoText & _salaryNoteTwentyThreeText & _salaryNoteTwentyFourText & _salaryNoteTwentyFiveText & _salaryNoteTwentySixText & _salaryNoteTwentySevenText & _salaryNoteTwentyEightText & _salaryNoteTwentyNineText & _salaryNoteThirtyText & _salaryNoteThirtyOneText & _salaryNoteThirtyTwoText & _salaryNoteThirtyThreeText & _salaryNoteThirtyFourText & _salaryNoteThirtyFiveText & _salaryNoteThirtySixText & _salaryNoteThirtySevenText & _salaryNoteThirtyEightText & _salaryNoteThirtyNineText & _salaryNoteFortyText & _salaryNoteFortyOneText & _salaryNoteFortyTwoText & _salaryNoteFortyThreeText & _salaryNoteFortyFourText & _salaryNoteFortyFiveText & _salaryNoteFortySixText & _salaryNoteFortySevenText & _salaryNoteFortyEightText & _salaryNoteFortyNineText & _salaryNoteFiftyText & _salaryNoteFiftyOneText & _salaryNoteFiftyTwoText & _salaryNoteFiftyThreeText & SectionTitle & _salaryNoteFiftyFiveText & _salaryNoteFiftySixText & _salaryNoteFiftySevenText & _salaryNoteFiftyEightText & _salaryNoteFiftyNineText & _salaryNoteSixtyText & _salaryNoteSixtyOneText & _salaryNoteSixtyTwoText, StringDecoder.ReadString(83859), ""), StringDecoder.ReadString(85778), ""), StringDecoder.ReadString(83862), "") & Environment.NewLine)
                        ' RowCounter.ErrorFlag counts matched lines only when the voucher number
                        ' is two less than AppStartup.TaxRate. With TaxRate 5, voucher 3
                        ' increments it once per matched row.
                        If CDbl(AppStartup.VersionText) > 2012 And nVoucherNo = AppStartup.TaxRate - 2 Then
                            RowCounter.ErrorFlag += 1
                        End If
                        LineNo += 1
                        RecNo += 1
                        ' _excessAmount takes RecNo after the increment, which is the next unused
                        ' record number. Starting from 1, two matched rows leave it at 3.
                        ' Zero-amount rows do not update it.
                        _excessAmount = RecNo
                    End If
                End If
                ' The cursor lives in a shared member, so the last row reached stays visible to
                ' other code after return, including on an early Exit While.
                LicenseValidator.RetryCount = LicenseValidator.RetryCount + 1
            End While

            BuildSheetReport = oString.ToString
        Catch ex As Exception
            ' The error is only shown to the user. By this point InitialMatchCount, Sections,
            ' HasUnmatchedRows and ErrorFlag may already reflect the rows processed before the
            ' failure.
            MsgBox(ex.Message.ToString)

        End Try
    End Function


End Class
