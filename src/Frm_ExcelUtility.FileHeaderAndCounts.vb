' Builds the tab-separated header line of an export file and the counts that go into it, reading
' worksheets and data tables shared through AppStartup and the form's fields. CreateFileheader
' resets RowCounter.RecordNumber and then writes its fields in order. Some fields depend on
' AppStartup.DownloadUrl, then come the formatted date, the DataSheet cell at row 0, column 1, the
' result of CountDataGroups, and finally a hash. CountDataGroups adds one for each group of rows
' found by DataTable Select filters and flags, and sets _hasC5Rows, which its own later checks
' read. The remaining functions derive standalone values from the worksheets.
Imports Activation
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Trims and upper-cases the code and compares it with three decoded constants, each giving its
    ''' own prefix followed by AppStartup.VersionText. Any other code gets a fourth prefix with the
    ''' version's numeric value plus one, so a version text of "5" yields "6". On Error Resume Next
    ''' lets a failing step leave the result as far as it was set.
    ''' </summary>
    Private Function GetCodeLabel(ByVal code As String) As String
        On Error Resume Next
        If UCase(Trim(code)) = StringDecoder.ReadString(14957) Then
            GetCodeLabel = StringDecoder.ReadString(31686) & AppStartup.VersionText
        ElseIf UCase(Trim(code)) = StringDecoder.ReadString(14988) Then
            GetCodeLabel = StringDecoder.ReadString(31721) & AppStartup.VersionText
        ElseIf UCase(Trim(code)) = StringDecoder.ReadString(15019) Then
            GetCodeLabel = StringDecoder.ReadString(31747) & AppStartup.VersionText
        Else
            GetCodeLabel = StringDecoder.ReadString(31773) & CStr(Val(AppStartup.VersionText) + 1)
        End If
    End Function

    ''' <summary>
    ''' Blanks every later duplicate of a trimmed, upper-cased section name and then counts the
    ''' non-empty entries, so "a", "A " and "b" give 2, and blank names never count.
    ''' LicenseValidator.CharIndex is shared state used as the loop counter, so its value changes
    ''' after this call. On an exception the message is shown and the function returns 0.
    ''' </summary>
    Private Function CountUniqueEntries() As Double
        Dim names(0) As String
        Try
            Dim uniqueCount As Double
            For LicenseValidator.CharIndex = 0 To UBound(Sections, 1)
                ReDim Preserve names(LicenseValidator.CharIndex)
                names(LicenseValidator.CharIndex) = UCase(Trim(Sections(LicenseValidator.CharIndex).SectionName))
            Next
            uniqueCount = 0
            For LicenseValidator.CharIndex = 0 To UBound(Sections, 1)
                For _currentIndex = LicenseValidator.CharIndex + 1 To UBound(Sections, 1)
                    If names(_currentIndex) = names(LicenseValidator.CharIndex) Then
                        If _currentIndex < UBound(Sections, 1) Then
                            names(_currentIndex) = ""
                        Else
                            names(_currentIndex) = ""
                        End If
                    End If
                Next
            Next
            For LicenseValidator.CharIndex = 0 To UBound(Sections, 1)
                If Len(names(LicenseValidator.CharIndex)) > 0 Then
                    uniqueCount += 1
                End If
            Next
            Return uniqueCount
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' Scans from row 2 to one row before the last row of the data range. It returns True at the
    ''' first row whose column 0 is not empty but whose value column gives 0 through Val, so text
    ''' that is not numeric also counts as zero. Any exception yields False.
    ''' </summary>
    Private Function HasZeroValueRow() As Boolean
        Try
            Dim rowIndex As Integer
            Dim lastRow As Integer = AppStartup.SummarySheet.GetDataRange().BottomRowIndex - 1
            ' Column 9 holds the value when DownloadUrl matches this constant; in every other mode
            ' it is column 8.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                For rowIndex = 2 To lastRow
                    If Val(AppStartup.SummarySheet.Cells(rowIndex, 9).DisplayText) = 0 And AppStartup.SummarySheet.Cells(rowIndex, 0).DisplayText <> "" Then
                        Return True
                    End If
                Next
            Else
                For rowIndex = 2 To lastRow
                    If Val(AppStartup.SummarySheet.Cells(rowIndex, 8).DisplayText) = 0 And AppStartup.SummarySheet.Cells(rowIndex, 0).DisplayText <> "" Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "Function for Error free revision"

    Public Function CreateFileheader() As String
        Dim str As New System.Text.StringBuilder
        Try
            ' RecordNumber is reset to 1 here as a side effect, before it is written as the first
            ' field.
            RowCounter.RecordNumber = 1
            str.Append(RowCounter.RecordNumber & vbTab)
            str.Append("1" & vbTab)
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                str.Append(StringDecoder.ReadString(84181) & vbTab)
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                str.Append(StringDecoder.ReadString(84188) & vbTab)
            Else
                str.Append(StringDecoder.ReadString(84195) & vbTab)
            End If
            str.Append(StringDecoder.ReadString(34647) & vbTab)

            Dim dateValue, searchText, newText As String
            ' Formats the current time, then ReplaceText removes two decoded substrings by
            ' replacing them with an empty string, giving the date field.
            dateValue = AppStartup.ReplaceText(DateTime.Now.ToString(StringDecoder.ReadString(83842)), StringDecoder.ReadString(356), "")
            searchText = StringDecoder.ReadString(21327)
            newText = ""
            str.Append(AppStartup.ReplaceText(dateValue, searchText, newText) & vbTab)
            str.Append(StringDecoder.ReadString(45674) & vbTab)
            str.Append(StringDecoder.ReadString(34671) & vbTab)

            ' A blank header cell only raises IsWaiting; the empty text is still written as the
            ' next field.
            If UCase(Trim(AppStartup.DataSheet.Cells(0, 1).DisplayText.ToString)) = "" Then
                AppStartup.IsWaiting = True
            End If

            str.Append(AppStartup.DataSheet.Cells(0, 1).DisplayText.ToString & vbTab)

            str.Append(CountDataGroups() & vbTab)

            ' The eight extra tabs leave empty fields between this constant and the hash, and the
            ' newline ends the header record.
            str.Append(StringDecoder.ReadString(84202) & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & GetHashValueConsolidated & Environment.NewLine)

            Return str.ToString
        Catch Excep As Exception
            MsgBox(Excep.Message.ToString, MsgBoxStyle.OkOnly)

        End Try
    End Function


    Private Function CountDataGroups() As Double
        'Following Criteria is made so that if all the rows are blank then tool should inform message "No data is there, Can't make revised form"
        Dim rowCount As Double
        Dim MessageStr As String
        ' Any error in the upload check jumps to _Error; when IsUploading is False, execution
        ' simply falls through to the same label.
        On Error GoTo _Error
        If AppStartup.IsUploading Then

            If HasUnmatchedRows() Then
                rowCount = rowCount + 1
                MessageStr = StringDecoder.ReadString(35730)
            End If

        End If
_Error:
        On Error Resume Next

        _c5Rows = Nothing
        ' Finding rows here switches AppStartup.IsAutoMode on for the rest of the program, not
        ' only for this count.
        _c5Rows = _sourceTable.Select(StringDecoder.ReadString(83166))
        If _c5Rows.Count > 0 Then
            AppStartup.IsAutoMode = True
        End If

        If AppStartup.IsAutoMode Then
            _c5Rows = Nothing
            _c5Rows = _sourceTable.Select(StringDecoder.ReadString(83166))
            If _c5Rows.Count > 0 Then

                rowCount = rowCount + 1
                _hasC5Rows = True

            End If
        End If

        If AppStartup.IsCancelled Then
            _challanRows = Nothing
            _challanRows = _dataTable.Select(StringDecoder.ReadString(84221))
            If _challanRows.Count > 0 Then
                rowCount = rowCount + 1
            End If
        End If

        Dim selectedRows() As DataRow = _sourceTable.Select(StringDecoder.ReadString(83431))

        If AppStartup.IsVerbose Then

            ' In verbose mode, with nothing counted earlier, FindFirstMatch False and three rows
            ' selected, rowCount becomes 1 through the fallback below.
            If (selectedRows.Count >= 0) And FindFirstMatch() Then
                rowCount = rowCount + 1
            End If

            If rowCount = 0 And selectedRows.Count > 0 Then
                rowCount = 1
            End If
            CountDataGroups = rowCount

        ElseIf AppStartup.ActiveWorkItem.ReportName <> "" And MessageStr = "" Then
            CountDataGroups = rowCount + 1
        Else
            CountDataGroups = rowCount
        End If

        ' In this export path and download mode, C4 gross-income rows add a group. C5 rows add one
        ' only if they were not already counted through _hasC5Rows.
        If _exportFilePath = StringDecoder.ReadString(15050) And AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then

            If CountofGrossIncomeForC4() > 0 Then
                CountDataGroups = CountDataGroups + 1
            End If

            If Not _hasC5Rows Then
                If CountofGrossIncomeForC5() > 0 Then
                    CountDataGroups = CountDataGroups + 1
                End If
            End If

        End If

        ' When the only group counted is the C5 one, a matching report name raises the count to 2.
        If (CountDataGroups = 1) And _hasC5Rows Then

            If AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(62722) Then
                CountDataGroups = CountDataGroups + 1
            End If

        End If

    End Function


#End Region

    ''' <summary>
    ''' Counts report rows from index 2 until the next row's column 1 matches a decoded marker or
    ''' column 0 is blank. Because challanCount is set to rowIndex minus 2 before the checks,
    ''' stopping at row 5 after filled rows 2 to 4 gives 3. It also replaces AppStartup.ReportSheet
    ''' as a side effect.
    ''' </summary>
    Public Function TotalNochallan() As String
        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29510))
        Dim lastRow As Integer = AppStartup.ReportSheet.GetDataRange().BottomRowIndex
        Dim challanCount As Integer
        Dim rowIndex As Integer = 0
        For rowIndex = 2 To lastRow
            challanCount = rowIndex - 2
            If Trim(AppStartup.ReportSheet.Cells(rowIndex + 1, 1).DisplayText.ToString) = StringDecoder.ReadString(51556) Then
                Exit For
            End If
            If Trim(AppStartup.ReportSheet.Cells(rowIndex, 0).DisplayText.ToString) = "" Then
                Exit For
            End If
        Next
        ' With a zero count, a summary row 2 whose columns 0, 2 and 4 are all filled still counts
        ' as one.
        If challanCount = 0 Then
            If Trim(AppStartup.SummarySheet.Cells(2, 0).DisplayText.ToString) <> "" And Trim(AppStartup.SummarySheet.Cells(2, 4).DisplayText.ToString) <> "" And Trim(AppStartup.SummarySheet.Cells(2, 2).DisplayText.ToString) <> "" Then
                challanCount = 1
            End If
        End If
        Return challanCount.ToString
    End Function

End Class
