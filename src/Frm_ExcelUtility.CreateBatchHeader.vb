' Builds one delimited batch-header line for an export from the record type, the accounting year,
' AppStartup.ActiveWorkItem, fixed cells of AppStartup.DataSheet, and counts and totals taken from
' the form's _dataTable and _sourceTable. Fields are appended in a fixed order to a StringBuilder,
' each followed by TextHelper.GetSeparator(), and the line ends with one more separator and a
' newline. Which fields hold data depends on strType, ReportName, DownloadUrl, _exportFilePath and
' the year thresholds 2009, 2012 and 2021. The method also changes shared state: it increments
' Activation.RowCounter.RecordNumber, may overwrite it with LastSerial, and sets boolCreated and
' AppStartup.LicenseKey. All inputs are read directly, so the work item, sheet and tables must be
' loaded before it is called.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    'To create the BatchHeader
    Public Function CreateBatchHeader(ByVal strType As String, ByVal AccYear As String) As String
        ' Assigned only after the whole line has been built at the end of the Try block, so any
        ' step that throws leaves it as Nothing.
        Dim strBatchHead As String
        ' A value's column in the returned line is set only by the order of the Append calls
        ' below, so adding or removing an Append shifts every later column.
        Dim sb As StringBuilder = New StringBuilder()
        Dim tmpCalendar As String = ""
        Try
            ' The shared counter is bumped before anything else, so a call that later fails still
            ' uses up a number unless the counter is reset at the end; the new value is the first
            ' field, e.g. a counter at 4 gives a line starting with 5.
            Activation.RowCounter.RecordNumber += 1
            sb.Append(CStr(Activation.RowCounter.RecordNumber) & TextHelper.GetSeparator())
            ' The second field is a fixed constant, followed by the form-level _totalAmount
            ' converted with CStr.
            sb.Append(StringDecoder.ReadString(234) & TextHelper.GetSeparator())
            sb.Append(CStr(_totalAmount) & TextHelper.GetSeparator())

            tmpCalendar = ""
            ' The fourth field is a row count whose meaning depends on strType; an unrecognised
            ' type writes it empty.
            If strType = StringDecoder.ReadString(51265) Then
                Dim deduc As Integer = 0
                ' Rows of _dataTable whose F_IsDeletedData is "0". The query is deferred, so it is
                ' enumerated once by the loop and again by Count() below.
                Dim deduc1 = From dtrow In _dataTable.AsEnumerable()
                             Where dtrow("F_IsDeletedData") = "0"
                             Select dtrow

                ' For each kept row, finds the _sourceTable rows with the same F_Rule, compared
                ' case-insensitively through UCase. The row counts as matched if any of them has
                ' the first named column equal to the kept row's second named column; Exit For
                ' stops at the first hit, so a row is counted at most once.
                For Each dr In deduc1
                    Dim matches = (From dtrow2 In _sourceTable.AsEnumerable()
                                   Where UCase(dtrow2("F_Rule")) = UCase(dr("F_Rule"))
                                   Select dtrow2).Distinct()
                    For Each dr2 In matches
                        If dr2(StringDecoder.ReadString(58298)) = dr(StringDecoder.ReadString(24119)) Then
                            deduc = deduc + 1
                            Exit For
                        End If
                    Next
                Next

                ' The field is the number of unmatched kept rows: 7 non-deleted rows of which 3
                ' find a matching source row give "4".
                tmpCalendar = CStr(deduc1.Count() - deduc)

            ElseIf strType = StringDecoder.ReadString(17454) Then
                ' Types 17454 and 17449 take their counts from CountDistinctMatches2 and
                ' CountDistinctMatches respectively.
                tmpCalendar = CStr(CountDistinctMatches2())
            ElseIf strType = StringDecoder.ReadString(17449) Then
                tmpCalendar = CStr(CountDistinctMatches())
            ElseIf strType = StringDecoder.ReadString(83734) Then
                ' DataTable.Select applies the decoded filter expression, and the number of rows
                ' it returns is written.
                tmpCalendar = CStr(_dataTable.Select(StringDecoder.ReadString(84221)).Count())
            Else
                tmpCalendar = ""
            End If

            sb.Append(tmpCalendar & TextHelper.GetSeparator())
            'Count End

            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                ' When DownloadUrl equals one of four constants, that same constant is written as
                ' a field.
                sb.Append(StringDecoder.ReadString(18055) & TextHelper.GetSeparator())
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                sb.Append(StringDecoder.ReadString(29164) & TextHelper.GetSeparator())
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                sb.Append(StringDecoder.ReadString(29157) & TextHelper.GetSeparator())
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                sb.Append(StringDecoder.ReadString(29148) & TextHelper.GetSeparator())
            End If

            sb.Append(strType & TextHelper.GetSeparator())

            ' strFlag is empty for five types; for the rest it depends on whether ReportName
            ' equals the 62722 constant, the same one used for C2 and every later ReportName
            ' check. Later steps read it as a string and also through Val, where an empty flag
            ' gives 0.
            Dim strFlag As String = ""
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83810) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                strFlag = ""
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                strFlag = StringDecoder.ReadString(45674)
            Else
                strFlag = StringDecoder.ReadString(21330)
            End If
            sb.Append(strFlag & TextHelper.GetSeparator())

            ' Method and Route are fitted to width 15 by FormatTextToWidth and then filtered by
            ' StripDisallowedChars. They are followed by two fixed empty fields and the stripped
            ' Destination.
            sb.Append(StripDisallowedChars(AppStartup.FormatTextToWidth(AppStartup.ActiveWorkItem.Method, 15)) & TextHelper.GetSeparator())
            sb.Append(StripDisallowedChars(AppStartup.FormatTextToWidth(AppStartup.ActiveWorkItem.Route, 15)) & TextHelper.GetSeparator())
            sb.Append("" & TextHelper.GetSeparator())
            sb.Append("" & TextHelper.GetSeparator())
            sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Destination) & TextHelper.GetSeparator())

            ' DevExpress cell indexes are zero-based, so Cells(1, 2) is C2. Its display text sets
            ' the form-level boolCreated, which this method does not read again.
            If AppStartup.DataSheet.Cells(1, 2).DisplayText.ToString() = StringDecoder.ReadString(62722) Then
                boolCreated = True
            Else
                boolCreated = False
            End If

            ' B1 (Cells(0, 1)) is left out only for type 17449, which still keeps the column with
            ' an empty value.
            If strType = StringDecoder.ReadString(17449) Then
                sb.Append("" & TextHelper.GetSeparator())
            Else
                sb.Append(StripDisallowedChars(AppStartup.DataSheet.Cells(0, 1).DisplayText.ToString()) & TextHelper.GetSeparator())
            End If

            sb.Append("" & TextHelper.GetSeparator())

            ' B2, trimmed and stripped, is written only for types outside the listed four and only
            ' when ReportName matches; otherwise the field is empty.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(1, 1).DisplayText.ToString())) & TextHelper.GetSeparator())
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' Joins AccYear and AccYear+1 with a constant and splits them again, so for a plain
            ' numeric year strYears(0) is the year as given and strYears(1) the next year. With
            ' AccYear "2020" the next two fields are "2021" & "22" = "202122" and "2020" & "21" =
            ' "202021".
            Dim strYears() As String = Split(AccYear & StringDecoder.ReadString(21327) & CStr(Val(AccYear) + 1), StringDecoder.ReadString(21327), -1, CompareMethod.Text)
            sb.Append(CStr(Val(strYears(0)) + 1) & Strings.Right(CStr(Val(strYears(1)) + 1), 2) & TextHelper.GetSeparator())
            sb.Append(strYears(0) & Strings.Right(strYears(1), 2) & TextHelper.GetSeparator())

            ' Work-item Quantity, followed by B3 (Cells(2, 1)).
            sb.Append(StripDisallowedChars(Trim(AppStartup.ActiveWorkItem.Quantity)) & TextHelper.GetSeparator())
            sb.Append(Trim(StripDisallowedChars(AppStartup.DataSheet.Cells(2, 1).Value.ToString())) & TextHelper.GetSeparator())

            Dim strCity As String
            ' City is written when strFlag is numerically 1 or strType is 83810, and a blank city
            ' is replaced by a constant default. For the other types this field is empty.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                strCity = ""
            ElseIf Val(strFlag) = 1 Or strType = StringDecoder.ReadString(83810) Then
                If Trim(AppStartup.ActiveWorkItem.City) = "" Then
                    strCity = StringDecoder.ReadString(84707)
                Else
                    strCity = StripDisallowedChars(Trim(AppStartup.ActiveWorkItem.City))
                End If
            Else
                strCity = ""
            End If
            sb.Append(Trim(strCity) & TextHelper.GetSeparator())

            Dim strRegion As String
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                strRegion = ""
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                strRegion = StripDisallowedChars(AppStartup.ActiveWorkItem.Region)
            Else
                strRegion = ""
            End If
            sb.Append(Trim(strRegion) & TextHelper.GetSeparator())

            ' Each branch of this group, and of every group below it, appends the same number of
            ' fields (four here), so later columns keep their positions whichever branch runs.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf Val(strFlag) = 1 Or strType = StringDecoder.ReadString(83810) Then
                ' Postal code from the work item, then B7, B8 and B9.
                sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.PostalCode) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(6, 1).Value.ToString())) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(7, 1).Value.ToString())) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(8, 1).Value.ToString())) & TextHelper.GetSeparator())
            Else
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' B10 is mapped to a state code and formatted to width 2. The same value is written
            ' again further on for some codes.
            sb.Append(StripDisallowedChars(AppStartup.FormatAmountToWidth(AppStartup.GetStateCode(Trim(Trim(AppStartup.DataSheet.Cells(9, 1).Value.ToString()))), 2)) & TextHelper.GetSeparator())

            ' Five fields: when ReportName matches they are B11, B14, B12, B13 and B15, in that
            ' order rather than row order.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(10, 1).Value.ToString())) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(13, 1).Value.ToString())) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(11, 1).Value.ToString())) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(12, 1).Value.ToString())) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(14, 1).Value.ToString())) & TextHelper.GetSeparator())
            Else
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' B16 is written for every type; the same cell decides AppStartup.LicenseKey further
            ' down.
            sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString())) & TextHelper.GetSeparator())

            ' Ten fields. For a matching ReportName they are seven stripped work-item values, then
            ' B24 mapped through GetStateCode and formatted to width 2, then Notes and Period
            ' written as they are, without StripDisallowedChars.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Status) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Priority) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Owner) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Reviewer) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Approver) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Comment) & TextHelper.GetSeparator())
                sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Summary) & TextHelper.GetSeparator())
                sb.Append(AppStartup.FormatAmountToWidth(AppStartup.GetStateCode(Trim(AppStartup.DataSheet.Cells(23, 1).Value.ToString())), 2) & TextHelper.GetSeparator())
                sb.Append(AppStartup.ActiveWorkItem.Notes & TextHelper.GetSeparator())
                sb.Append(AppStartup.ActiveWorkItem.Period & TextHelper.GetSeparator())
            Else
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' The Tag field is empty for the four listed types and for any AccYear of 2009 or
            ' less. From 2010 on, types 51265 and 17454 get the Tag only when strFlag is not the
            ' 21330 constant, and other types get it unconditionally. CDbl throws on a non-numeric
            ' AccYear, which sends control to the Catch block.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf CDbl(AccYear) > 2009 Then
                If strType = StringDecoder.ReadString(51265) Or strType = StringDecoder.ReadString(17454) Then
                    If strFlag = StringDecoder.ReadString(21330) Then
                        sb.Append("" & TextHelper.GetSeparator())
                    Else
                        sb.Append(AppStartup.ActiveWorkItem.Tag & TextHelper.GetSeparator())
                    End If
                Else
                    sb.Append(AppStartup.ActiveWorkItem.Tag & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                ' Remark and Extra are written only for years after 2009; for 2009 or earlier two
                ' empty fields keep the count.
                If CDbl(AccYear) > 2009 Then
                    sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Remark) & TextHelper.GetSeparator())
                    sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Extra) & TextHelper.GetSeparator())
                Else
                    sb.Append("" & TextHelper.GetSeparator())
                    sb.Append("" & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            End If

            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                ' Serial is written when it equals one of two constants; otherwise Category takes
                ' its place in the same column.
                If AppStartup.ActiveWorkItem.Serial = StringDecoder.ReadString(958) Or AppStartup.ActiveWorkItem.Serial = StringDecoder.ReadString(955) Then
                    sb.Append(AppStartup.ActiveWorkItem.Serial & TextHelper.GetSeparator())
                Else
                    sb.Append(AppStartup.ActiveWorkItem.Category & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' Sets the shared AppStartup.LicenseKey to the text "True" or "False" depending on
            ' whether B16 equals one of two constants. Nothing is appended to the line here.
            If Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()) = StringDecoder.ReadString(34644) Or Trim(AppStartup.DataSheet.Cells(15, 1).Value.ToString()) = StringDecoder.ReadString(34677) Then
                AppStartup.LicenseKey = CStr(True)
            Else
                AppStartup.LicenseKey = CStr(False)
            End If

            ' The amount depends on type. It is first rounded to a whole number by Math.Round,
            ' which rounds to even, so 10.5 becomes 10. FormatNumber then shows two decimals with
            ' a leading digit and no grouping or parentheses, so 1234.56 becomes "1235.00" with
            ' the current culture's decimal separator.
            If strType = StringDecoder.ReadString(17454) Then
                sb.Append(FormatNumber(Math.Round(CalculateMatchedTotal(), 0), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetSeparator())
            ElseIf strType = StringDecoder.ReadString(51265) Then
                sb.Append(FormatNumber(Math.Round(SumUnmatchedRows(), 0), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetSeparator())
            ElseIf strType = StringDecoder.ReadString(17449) Then
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf strType = StringDecoder.ReadString(83734) Then
                sb.Append(FormatNumber(Math.Round(SumFilteredValues(), 0), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetSeparator())
            ElseIf strType = StringDecoder.ReadString(83739) Then
                sb.Append("" & TextHelper.GetSeparator())
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' One fixed empty field for every type.
            sb.Append("" & TextHelper.GetSeparator())

            ' Under the first DownloadUrl constant, type 17449 gets CountofGrossIncomeForC5 when
            ' _exportFilePath equals the 15050 constant, and the 21330 constant otherwise. Type
            ' 83739 with that path gets CountofGrossIncomeForC4. Everything else gets an empty
            ' field.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                If strType = StringDecoder.ReadString(17449) Then
                    If _exportFilePath = StringDecoder.ReadString(15050) Then
                        sb.Append(CStr(CountofGrossIncomeForC5()) & TextHelper.GetSeparator())
                    Else
                        sb.Append(StringDecoder.ReadString(21330) & TextHelper.GetSeparator())
                    End If
                ElseIf strType = StringDecoder.ReadString(83739) And _exportFilePath = StringDecoder.ReadString(15050) Then
                    If _exportFilePath = StringDecoder.ReadString(15050) Then
                        sb.Append(CStr(CountofGrossIncomeForC4()) & TextHelper.GetSeparator())
                    Else
                        sb.Append(StringDecoder.ReadString(21330) & TextHelper.GetSeparator())
                    End If
                Else
                    sb.Append("" & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' The gross income sum gets two decimals but, unlike the amount field above, is not
            ' rounded to a whole number first, so 1234.56 stays "1234.56".
            If strType = StringDecoder.ReadString(83739) And _exportFilePath = StringDecoder.ReadString(15050) Then
                sb.Append(FormatNumber(GetGrossIncomeSum(), 2, TriState.True, TriState.False, TriState.False) & TextHelper.GetSeparator())
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' A fixed constant and an empty field follow for every type.
            sb.Append(StringDecoder.ReadString(955) & TextHelper.GetSeparator())
            sb.Append("" & TextHelper.GetSeparator())

            ' Work-item Code is written only for a matching ReportName; the same Code decides the
            ' content of the next three groups.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                sb.Append(AppStartup.ActiveWorkItem.Code & TextHelper.GetSeparator())
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34686) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34826) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(955) Then
                    ' This repeats the B10 state code written earlier, and only for these four
                    ' codes.
                    sb.Append(AppStartup.FormatAmountToWidth(AppStartup.GetStateCode(Trim(Trim(AppStartup.DataSheet.Cells(9, 1).Value.ToString()))), 2) & TextHelper.GetSeparator())
                Else
                    sb.Append("" & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                ' Only code 34644 gets a value here: Reason, or a constant default when Reason is
                ' blank. Any other code writes an empty field.
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Then
                    If Trim(AppStartup.ActiveWorkItem.Reason) = "" Then
                        sb.Append(StringDecoder.ReadString(84714) & TextHelper.GetSeparator())
                    Else
                        sb.Append(AppStartup.ActiveWorkItem.Reason & TextHelper.GetSeparator())
                    End If
                Else
                    sb.Append("" & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                ' Same pattern for Mode, with its own default constant.
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Then
                    If Trim(AppStartup.ActiveWorkItem.Mode) = "" Then
                        sb.Append(StringDecoder.ReadString(84739) & TextHelper.GetSeparator())
                    Else
                        sb.Append(AppStartup.ActiveWorkItem.Mode & TextHelper.GetSeparator())
                    End If
                Else
                    sb.Append("" & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' Two fields: for three codes, B49 trimmed and upper-cased, then a constant only when
            ' that value equals the 32070 constant; otherwise both are empty.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34671) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34823) Then
                    Dim strCellValue As String = UCase(Trim(AppStartup.DataSheet.Cells(48, 1).Value.ToString()))
                    sb.Append(strCellValue & TextHelper.GetSeparator())
                    If strCellValue = StringDecoder.ReadString(32070) Then
                        sb.Append(StringDecoder.ReadString(84764) & TextHelper.GetSeparator())
                    Else
                        sb.Append("" & TextHelper.GetSeparator())
                    End If
                Else
                    sb.Append("" & TextHelper.GetSeparator())
                    sb.Append("" & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' C18 (Cells(17, 2)) is written for every type.
            sb.Append(StripDisallowedChars(Trim(AppStartup.DataSheet.Cells(17, 2).Value.ToString())) & TextHelper.GetSeparator())

            ' B51 and B52, trimmed but not stripped, are written only for a matching ReportName.
            If strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(84702) Then
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            ElseIf AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                sb.Append(Trim(AppStartup.DataSheet.Cells(50, 1).Value.ToString()) & TextHelper.GetSeparator())
                sb.Append(Trim(AppStartup.DataSheet.Cells(51, 1).Value.ToString()) & TextHelper.GetSeparator())
            Else
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' Six fixed empty fields.
            sb.Append("" & TextHelper.GetSeparator())
            sb.Append("" & TextHelper.GetSeparator())
            sb.Append("" & TextHelper.GetSeparator())
            sb.Append("" & TextHelper.GetSeparator())
            sb.Append("" & TextHelper.GetSeparator())
            sb.Append("" & TextHelper.GetSeparator())

            ' For AccYear after 2012, the work-item Batch is written only when strFlag equals the
            ' 45674 constant; 2012 or earlier writes an empty field.
            If CDbl(AccYear) > 2012 Then
                If strType = StringDecoder.ReadString(83739) Or strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83734) Or strType = StringDecoder.ReadString(84702) Then
                    sb.Append("" & TextHelper.GetSeparator())
                ElseIf strFlag = StringDecoder.ReadString(45674) Then
                    sb.Append(StripDisallowedChars(AppStartup.ActiveWorkItem.Batch) & TextHelper.GetSeparator())
                Else
                    sb.Append("" & TextHelper.GetSeparator())
                End If
            Else
                sb.Append("" & TextHelper.GetSeparator())
            End If

            ' The tail of the line is C20, one more field and the terminator. Both year branches
            ' append the same count, so only the content of the middle field depends on year and
            ' type.
            If CDbl(AccYear) > 2009 Then
                sb.Append(Trim(AppStartup.DataSheet.Cells(19, 2).Value.ToString()) & TextHelper.GetSeparator())
                If CDbl(AccYear) >= 2021 Then
                    ' From 2021 under the first DownloadUrl constant, the 15050 export path gives
                    ' an empty field for types 84702 and 83739 and the 21330 constant for type
                    ' 17449, because the first test already takes the other two types. Any other
                    ' path or URL gives an empty field.
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                        If _exportFilePath = StringDecoder.ReadString(15050) And (strType = StringDecoder.ReadString(84702) Or strType = StringDecoder.ReadString(83739)) Then
                            sb.Append("" & TextHelper.GetSeparator())
                        ElseIf _exportFilePath = StringDecoder.ReadString(15050) And (strType = StringDecoder.ReadString(84702) Or strType = StringDecoder.ReadString(17449) Or strType = StringDecoder.ReadString(83739)) Then
                            sb.Append(StringDecoder.ReadString(21330) & TextHelper.GetSeparator())
                        Else
                            sb.Append("" & TextHelper.GetSeparator())
                        End If
                    Else
                        sb.Append("" & TextHelper.GetSeparator())
                    End If
                ElseIf strType = StringDecoder.ReadString(17449) And AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                    ' From 2010 through 2020, the 21330 constant is written only for type 17449
                    ' under the first DownloadUrl constant.
                    sb.Append(StringDecoder.ReadString(21330) & TextHelper.GetSeparator())
                Else
                    sb.Append("" & TextHelper.GetSeparator())
                End If

                ' Every branch ends the line the same way: one more separator, which leaves a
                ' trailing empty field, then Environment.NewLine.
                If (strType = StringDecoder.ReadString(84702) Or strType = StringDecoder.ReadString(83739)) And _exportFilePath = StringDecoder.ReadString(15050) Then
                    If CDbl(AccYear) >= 2021 Then
                        sb.Append(TextHelper.GetSeparator() & Environment.NewLine)
                    Else
                        sb.Append(TextHelper.GetSeparator() & Environment.NewLine)
                    End If
                Else
                    sb.Append(TextHelper.GetSeparator() & Environment.NewLine)
                End If
            Else
                ' For 2009 and earlier the tail is C20, an empty field and the same terminator.
                sb.Append(Trim(AppStartup.DataSheet.Cells(19, 2).Value.ToString()) & TextHelper.GetSeparator())
                sb.Append("" & TextHelper.GetSeparator())
                sb.Append(TextHelper.GetSeparator() & Environment.NewLine)
            End If

            If strType = StringDecoder.ReadString(84702) And _exportFilePath = StringDecoder.ReadString(15050) Then
                ' For this type and export path the shared counter is replaced by LastSerial, so
                ' the increment made at the start does not carry on to later lines.
                Activation.RowCounter.RecordNumber = LastSerial
            End If

            strBatchHead = sb.ToString()

        Catch ex As Exception
            ' The exception is not rethrown. The wait message is closed, the error is logged with
            ' the form name and a constant, and the caller receives Nothing; the counter increment
            ' made at the start stays in place.
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(84775))
        End Try
        Return strBatchHead
    End Function

End Class
