' Builds one batch header record as a string, one field per line, from the arguments, the shared
' AppStartup state (ActiveWorkItem, DataSheet cells, DownloadUrl) and the form's counting and
' summing helpers. strType chooses which fields are filled: for several type values most work-item
' and sheet fields come out as blank lines, and many other fields are filled only when
' ActiveWorkItem.ReportName equals one constant. Within each If block, every branch appends the
' same number of lines, so each field keeps its fixed position whatever path is taken. The
' function also changes shared state: it increments RowCounter.RecordNumber and sets boolCreated
' and AppStartup.LicenseKey.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' AccYear must be numeric text: Val in the year split treats bad text as 0, but the later CDbl
    ''' comparisons throw InvalidCastException on non-numeric input.
    ''' </summary>
    Function CreateBatchHeader_old(ByVal strType As String, ByVal AccYear As String) As String
        Dim bh As New System.Text.StringBuilder
        Dim totalCount As String = ""

        ' The shared counter is incremented before it is written. If it is 4 on entry, this header
        ' carries 5, and so does the counter for the next record built from it.
        RowCounter.RecordNumber += 1
        bh.Append(RowCounter.RecordNumber & TextHelper.NewLine())
        bh.Append(StringDecoder.ReadString(234) & TextHelper.NewLine())
        ' The form's _totalAmount field is written as it stands when this is called; nothing here
        ' computes it.
        bh.Append(_totalAmount & TextHelper.NewLine())

        totalCount = ""
        ' The record count depends on the type. Two types count array items, and the other two
        ' call the form's counting helpers. Any other type leaves the field as an empty line.
        If strType = StringDecoder.ReadString(51265) Then
            ' UBound gives the last index, so adding 1 gives the element count: an array indexed 0
            ' to 4 writes 5. The integer is implicitly converted to the String totalCount.
            totalCount = UBound(AppStartup.HistoryItems) + 1
        ElseIf strType = StringDecoder.ReadString(17454) Then
            totalCount = CountDistinctMatches2()
        ElseIf strType = StringDecoder.ReadString(17449) Then

            ' For this type a constant replaces the audit count when IsEmptyOrDisabled reports
            ' true.
            If IsEmptyOrDisabled() Then
                totalCount = StringDecoder.ReadString(21330)
            Else
                totalCount = UBound(AppStartup.AuditItems) + 1
            End If
        ElseIf strType = StringDecoder.ReadString(83734) Then
            totalCount = CountPositiveEntries()
        Else
            totalCount = ""
        End If

        bh.Append(totalCount & TextHelper.NewLine())

        ' If DownloadUrl matches none of the four values, a blank line is written here so the
        ' field count stays the same.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            bh.Append(StringDecoder.ReadString(18055) & TextHelper.NewLine())
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
            bh.Append(StringDecoder.ReadString(29164) & TextHelper.NewLine())
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
            bh.Append(StringDecoder.ReadString(29157) & TextHelper.NewLine())
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            bh.Append(StringDecoder.ReadString(29148) & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
        End If
        ' The type itself is written as a field after the DownloadUrl field.
        bh.Append(strType & TextHelper.NewLine())
        Dim correctionBatch As String = ""
        ' correctionBatch is empty for these four types. Otherwise it is one of two constants,
        ' chosen by ReportName. Later blocks test it with Val(correctionBatch) = 1 and by direct
        ' comparison, and Val("") is 0.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83810) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            correctionBatch = ""
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            correctionBatch = StringDecoder.ReadString(45674)
        Else
            correctionBatch = StringDecoder.ReadString(21330)
        End If
        bh.Append(correctionBatch & TextHelper.NewLine())

        ' Method and Route are both passed through FormatTextToWidth with width 15 before being
        ' written.
        bh.Append(AppStartup.FormatTextToWidth(AppStartup.ActiveWorkItem.Method, 15) & TextHelper.NewLine())
        bh.Append(AppStartup.FormatTextToWidth(AppStartup.ActiveWorkItem.Route, 15) & TextHelper.NewLine())
        ' Two fields are always blank, followed by Destination.
        bh.Append("" & TextHelper.NewLine())
        bh.Append("" & TextHelper.NewLine())
        bh.Append(AppStartup.ActiveWorkItem.Destination & TextHelper.NewLine())

        ' boolCreated is set here from the display text of cell (1,2) and is not read again in
        ' this function.
        If AppStartup.DataSheet.Cells(1, 2).DisplayText.ToString() = StringDecoder.ReadString(62722) Then
            boolCreated = True
        Else
            boolCreated = False
        End If

        ' This type writes a blank field where the others write the display text of cell (0,1).
        If strType = StringDecoder.ReadString(17449) Then
            bh.Append("" & TextHelper.NewLine())
        Else
            bh.Append(AppStartup.DataSheet.Cells(0, 1).DisplayText.ToString() & TextHelper.NewLine())
        End If
        bh.Append("" & TextHelper.NewLine())

        ' Cell (1,1) is written only when strType is none of these three values and ReportName
        ' matches. Every other case writes one blank line.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            bh.Append(Trim(AppStartup.DataSheet.Cells(1, 1).Value.ToString()) & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        Dim strYears() As String
        Dim strAccountYear As String = ""
        Dim strAssessmentYear As String = ""

        ' AccYear and Val(AccYear)+1 are joined with a separator and split on it again. This gives
        ' strYears(0) = AccYear and strYears(1) = the next year, provided AccYear does not itself
        ' contain that separator.
        strYears = Split(AccYear & StringDecoder.ReadString(21327) & (Val(AccYear) + 1), StringDecoder.ReadString(21327), -1, CompareMethod.Text)
        strAccountYear = strYears(0)
        strAssessmentYear = strYears(1)

        ' The field is the year after strYears(0) followed by the last two digits of the year
        ' after strYears(1). For AccYear "2010", Val gives 2011 and Right(2012, 2) gives "12", so
        ' "201112" is written.
        bh.Append(Val(strYears(0)) + 1 & Microsoft.VisualBasic.Right(Val(strYears(1)) + 1, 2) & TextHelper.NewLine())
        ' This field joins strYears(0) to the last two digits of strYears(1). For AccYear "2010"
        ' it is "2010" & "11" = "201011", one year earlier than the line above.
        bh.Append(strYears(0) & Microsoft.VisualBasic.Right(strYears(1), 2) & TextHelper.NewLine())

        bh.Append(Trim(AppStartup.ActiveWorkItem.Quantity) & TextHelper.NewLine())
        bh.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(2, 1).Value.ToString())) & TextHelper.NewLine())

        ' effectedDeductorName is blank for two types. It is filled when correctionBatch evaluates
        ' to 1 or for one other type. In that case it uses the trimmed City, or a constant when
        ' City is blank. All other cases give a blank.
        Dim effectedDeductorName As String
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83739) Then
            effectedDeductorName = ""
        ElseIf Val(correctionBatch) = 1 Or strType = StringDecoder.ReadString(83810) Then
            If Trim(AppStartup.ActiveWorkItem.City) = "" Then
                effectedDeductorName = StringDecoder.ReadString(84707)
            Else
                effectedDeductorName = StripDisallowedChars(Trim(AppStartup.ActiveWorkItem.City))
            End If
        Else
            effectedDeductorName = ""
        End If
        bh.Append(Trim(effectedDeductorName) & TextHelper.NewLine())

        ' effectedDeductorTAN follows the same pattern as the other ReportName-gated fields:
        ' Region is written only outside these three types and only when ReportName matches.
        Dim effectedDeductorTAN As String
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            effectedDeductorTAN = ""
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            effectedDeductorTAN = StripDisallowedChars(AppStartup.ActiveWorkItem.Region)
        Else
            effectedDeductorTAN = ""
        End If
        bh.Append(Trim(effectedDeductorTAN) & TextHelper.NewLine())

        ' Each branch writes four lines: PostalCode and cells (6,1) to (8,1) when correctionBatch
        ' evaluates to 1 or for the named type, and four blanks otherwise.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        ElseIf Val(correctionBatch) = 1 Or strType = StringDecoder.ReadString(83810) Then
            bh.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.PostalCode) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(6, 1).Value.ToString())) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(7, 1).Value.ToString())) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(8, 1).Value.ToString())) & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        End If

        ' The cell in row 9 is mapped to its state code and formatted to width 2. The same
        ' expression is written again later for certain Code values.
        bh.Append(AppStartup.FormatAmountToWidth(AppStartup.GetStateCode(Trim(Trim(AppStartup.DataSheet.Cells(9, 1).Value.ToString()))), 2) & TextHelper.NewLine())

        ' Each branch writes five lines. In the filled branch, cells 10, 13, 11, 12 and 14 of
        ' column 1 are written in that order, not by row number.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            bh.Append(Trim(AppStartup.DataSheet.Cells(10, 1).Value.ToString()) & TextHelper.NewLine())
            bh.Append(Trim(AppStartup.DataSheet.Cells(13, 1).Value.ToString()) & TextHelper.NewLine())
            bh.Append(Trim(AppStartup.DataSheet.Cells(11, 1).Value.ToString()) & TextHelper.NewLine())
            bh.Append(Trim(AppStartup.DataSheet.Cells(12, 1).Value.ToString()) & TextHelper.NewLine())
            bh.Append(Trim(AppStartup.DataSheet.Cells(14, 1).Value.ToString()) & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        End If

        ' Cell (15,1) is written for every type. The same cell later decides the value of
        ' AppStartup.LicenseKey.
        bh.Append(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()) & TextHelper.NewLine())

        ' Each branch writes ten lines. The middle branch writes seven work-item values, a
        ' formatted state code, Notes and Period.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            bh.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Status) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Priority) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Owner) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Reviewer) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Approver) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Comment) & TextHelper.NewLine())
            bh.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Summary) & TextHelper.NewLine())
            bh.Append(AppStartup.FormatAmountToWidth(AppStartup.GetStateCode(Trim(AppStartup.DataSheet.Cells(23, 1).Value.ToString())), 2) & TextHelper.NewLine())
            bh.Append(AppStartup.ActiveWorkItem.Notes & TextHelper.NewLine())
            bh.Append(AppStartup.ActiveWorkItem.Period & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        End If

        ' This field is filled only when AccYear is above 2009 and the type is outside these
        ' three. For two types, the Tag field is still left blank when correctionBatch equals the
        ' constant that the fallback branch above assigns. Any other type writes Tag.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
        ElseIf CDbl(AccYear) > 2009 Then
            If strType = StringDecoder.ReadString(51265) Or strType = StringDecoder.ReadString(17454) Then
                If correctionBatch = StringDecoder.ReadString(21330) Then
                    bh.Append("" & TextHelper.NewLine())
                Else
                    bh.Append(AppStartup.ActiveWorkItem.Tag & TextHelper.NewLine())
                End If
            Else
                bh.Append(AppStartup.ActiveWorkItem.Tag & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        ' Both lines carry Remark and Extra only when ReportName matches and AccYear is above
        ' 2009. Every other case writes two blanks.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            If CDbl(AccYear) > 2009 Then
                bh.Append(AppStartup.ActiveWorkItem.Remark & TextHelper.NewLine())
                bh.Append(AppStartup.ActiveWorkItem.Extra & TextHelper.NewLine())
            Else
                bh.Append("" & TextHelper.NewLine())
                bh.Append("" & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        End If

        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            ' Serial is written only when it equals one of two constants; otherwise Category takes
            ' its place in the same field.
            If AppStartup.ActiveWorkItem.Serial = StringDecoder.ReadString(958) Or AppStartup.ActiveWorkItem.Serial = StringDecoder.ReadString(955) Then
                bh.Append(AppStartup.ActiveWorkItem.Serial & TextHelper.NewLine())
            Else
                bh.Append(AppStartup.ActiveWorkItem.Category & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        ' LicenseKey receives the text of a Boolean, "True" or "False", depending on whether cell
        ' (15,1) equals one of two constants. It is overwritten on every call.
        If Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()) = StringDecoder.ReadString(34644) Or Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()) = StringDecoder.ReadString(34677) Then
            AppStartup.LicenseKey = CStr(True)
        Else
            AppStartup.LicenseKey = CStr(False)
        End If

        ' Totals are rounded to whole numbers and then formatted with two decimals, a leading zero
        ' and no grouping. For example, 1234.56 becomes "1235.00". Math.Round rounds halves to
        ' even, so 2.5 gives "2.00". Types without a total write a blank.
        If strType = StringDecoder.ReadString(17454) Then
            bh.Append(FormatNumber(System.Math.Round(CalculateMatchedTotal(), 0), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLine())
        ElseIf strType = StringDecoder.ReadString(51265) Then
            bh.Append(FormatNumber(System.Math.Round(SumUnmatchedRows(), 0), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLine())
        ElseIf strType = StringDecoder.ReadString(17449) Then
            bh.Append("" & TextHelper.NewLine())
        ElseIf strType = StringDecoder.ReadString(83734) Then
            bh.Append(FormatNumber(System.Math.Round(SumFilteredValues(), 0), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLine())
        ElseIf strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        ' The field after the total is always blank.
        bh.Append("" & TextHelper.NewLine())

        ' This count field is filled only for one DownloadUrl value, and only when _exportFilePath
        ' equals a specific constant. For the first type, a non-matching path writes a constant
        ' instead of the count.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            If strType = StringDecoder.ReadString(17449) Then
                If _exportFilePath = StringDecoder.ReadString(15050) Then
                    bh.Append(CountofGrossIncomeForC5() & TextHelper.NewLine())
                Else
                    bh.Append(StringDecoder.ReadString(21330) & TextHelper.NewLine())
                End If
            ElseIf strType = StringDecoder.ReadString(83739) And _exportFilePath = StringDecoder.ReadString(15050) Then
                If _exportFilePath = StringDecoder.ReadString(15050) Then
                    bh.Append(CountofGrossIncomeForC4() & TextHelper.NewLine())
                Else
                    bh.Append(StringDecoder.ReadString(21330) & TextHelper.NewLine())
                End If
            Else
                bh.Append("" & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        ' Unlike the totals above, this gross income sum is formatted to two decimals without
        ' first rounding to a whole number.
        If strType = StringDecoder.ReadString(83739) And _exportFilePath = StringDecoder.ReadString(15050) Then
            bh.Append(FormatNumber(GetGrossIncomeSum(), 2, TriState.True, TriState.False, TriState.False) & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        ' A constant field, followed by an always-blank field.
        bh.Append(StringDecoder.ReadString(955) & TextHelper.NewLine())
        bh.Append("" & TextHelper.NewLine())

        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            ' Code is written here, and the three blocks below branch on its value.
            bh.Append(AppStartup.ActiveWorkItem.Code & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            ' The state code is written again only for these four Code values.
            If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34686) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34826) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(955) Then
                bh.Append(AppStartup.FormatAmountToWidth(AppStartup.GetStateCode(Trim(Trim(AppStartup.DataSheet.Cells(9, 1).Value.ToString()))), 2) & TextHelper.NewLine())
            Else
                bh.Append("" & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        ' Reason is written only for one Code value, and a constant replaces it when Reason is
        ' blank. The Mode block below follows the same rule.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Then
                If Trim(AppStartup.ActiveWorkItem.Reason) = "" Then
                    bh.Append(StringDecoder.ReadString(84714) & TextHelper.NewLine())
                Else
                    bh.Append(AppStartup.ActiveWorkItem.Reason & TextHelper.NewLine())
                End If
            Else
                bh.Append("" & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Then
                If Trim(AppStartup.ActiveWorkItem.Mode) = "" Then
                    bh.Append(StringDecoder.ReadString(84739) & TextHelper.NewLine())
                Else
                    bh.Append(AppStartup.ActiveWorkItem.Mode & TextHelper.NewLine())
                End If
            Else
                bh.Append("" & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        ' Each branch writes two lines. For three Code values, the upper-cased trimmed cell (48,1)
        ' is written, and the next line gets a constant only when that cell equals a given value.
        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34671) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34823) Then
                Dim cellValue As String = UCase(Trim(AppStartup.DataSheet.Cells(48, 1).Value.ToString()))
                bh.Append(cellValue & TextHelper.NewLine())
                If cellValue = StringDecoder.ReadString(32070) Then
                    bh.Append(StringDecoder.ReadString(84764) & TextHelper.NewLine())
                Else
                    bh.Append("" & TextHelper.NewLine())
                End If
            Else
                bh.Append("" & TextHelper.NewLine())
                bh.Append("" & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        End If

        ' Cell (17,2) is written for every type, taken from column 2 rather than column 1.
        bh.Append(Trim(AppStartup.DataSheet.Cells(17, 2).Value.ToString()) & TextHelper.NewLine())

        If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Then
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
            ' Cells (50,1) and (51,1) are written only in the ReportName-matched case. All other
            ' cases write two blanks.
            bh.Append(Trim(AppStartup.DataSheet.Cells(50, 1).Value.ToString()) & TextHelper.NewLine())
            bh.Append(Trim(AppStartup.DataSheet.Cells(51, 1).Value.ToString()) & TextHelper.NewLine())
        Else
            bh.Append("" & TextHelper.NewLine())
            bh.Append("" & TextHelper.NewLine())
        End If

        ' Six fields are always blank.
        bh.Append("" & TextHelper.NewLine())
        bh.Append("" & TextHelper.NewLine())
        bh.Append("" & TextHelper.NewLine())
        bh.Append("" & TextHelper.NewLine())
        bh.Append("" & TextHelper.NewLine())
        bh.Append("" & TextHelper.NewLine())

        ' Batch is written only when AccYear is above 2012, the type is outside these three, and
        ' correctionBatch equals the constant chosen for a matching ReportName.
        If CDbl(AccYear) > 2012 Then
            If strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Then
                bh.Append("" & TextHelper.NewLine())
            ElseIf correctionBatch = StringDecoder.ReadString(45674) Then
                bh.Append(AppStartup.ActiveWorkItem.Batch & TextHelper.NewLine())
            Else
                bh.Append("" & TextHelper.NewLine())
            End If
        Else
            bh.Append("" & TextHelper.NewLine())
        End If

        ' The last field, cell (19,2), is followed by both the helper's separator and
        ' Environment.NewLine. This leaves an extra line break after the header.
        bh.Append(Trim(AppStartup.DataSheet.Cells(19, 2).Value.ToString()) & TextHelper.NewLine() & Environment.NewLine)

        Return bh.ToString
    End Function

End Class
