' Builds a text export from _sourceTable and writes it to the status file through the shared
' LicenseValidator.LogWriter: first a file header, then a batch header and detail block for each
' section whose condition holds. The sections run in a fixed order: auto mode, unmatched upload
' rows, verbose rows, cancelled matches, the CountofGrossIncomeForC4 block and a final header.
' Each section adds one to _totalAmount, and all but the zero-match verbose branch set
' boolCreated. Each Write flushes the StringBuilder, so details appended by one section reach the
' file along with the next section's header, and any text still buffered at the end is returned.
' _hasOpenBatch and BatchStartCode carry state between sections and decide whether the final
' header is written.
Imports Activation
Imports DevExpress.Spreadsheet
Imports System.IO
Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Public Function GetTextdata() As String
        Dim str2 As New System.Text.StringBuilder 'Create StringBuilder object to hold all the data
        Dim BatchStartCode As String = ""
        ' _totalAmount counts the batch headers written in this run, because every section adds 1
        ' before its header. For example, if the auto-mode and C4 sections both run, it reaches 2
        ' and "2" is passed to BuildReport.
        _totalAmount = 0

        AppStartup.WriteLog(StringDecoder.ReadString(6437), StringDecoder.ReadString(82909), StringDecoder.ReadString(82966))

        ' The writer below opens this path in append mode, so deleting the file first makes each
        ' run start from an empty file instead of adding to the previous output.
        If System.IO.File.Exists(AppStartup.StatusText) Then
            'If file exist then delete the file
            System.IO.File.Delete(AppStartup.StatusText)
        End If

        AppStartup.WriteLog(StringDecoder.ReadString(33917), StringDecoder.ReadString(83019), StringDecoder.ReadString(82966))

        'Create a new streamWriter to write to a file
        LicenseValidator.LogWriter = New System.IO.StreamWriter(AppStartup.StatusText, True)

        ' The wait message stays up until CloseWaitMessage near the end, after every section has
        ' run.
        AppStartup.ShowWaitMessage("") : AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83074))

        'Create File Header and add into StringBuilder object
        str2.Append(CreateFileheader())
        ' The header is written straight away, and the builder is then cleared so that only
        ' section text collects in it.
        LicenseValidator.LogWriter.Write(str2)

        'Clear previous entries in StringBuilder object
        str2.Clear()

        AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83121))

        _c5Rows = Nothing
        ' Auto mode is switched on when the filter matches any row, but it is never switched off
        ' here, so a True set elsewhere also runs this section.
        _c5Rows = _sourceTable.Select(StringDecoder.ReadString(83166))
        If _c5Rows.Count > 0 Then
            AppStartup.IsAutoMode = True
        End If
        If AppStartup.IsAutoMode Then
            AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83374))
            _hasOpenBatch = True

            _totalAmount += 1

            str2.Append(CreateBatchHeader(StringDecoder.ReadString(17449), AppStartup.VersionText))

            LicenseValidator.LogWriter.Write(str2)
            'Clear previous entries in StringBuilder object
            str2.Clear()
            ' CInt needs VersionText to hold an integer. These details are not written yet: they
            ' stay in str2 until the next section's header is written.
            str2.Append(CreateChallanDetails_C5(CInt(AppStartup.VersionText)))

            Dim IntCheckFirstInstance As Integer
            IntCheckFirstInstance = String.Compare(_exportFilePath, StringDecoder.ReadString(15050), False)

            boolCreated = True
        End If
        ' HasUnmatchedRows() runs only when IsUploading is True, so its errors stop the export
        ' only when its answer is used.
        If AppStartup.IsUploading AndAlso HasUnmatchedRows() Then
            ' Clearing _hasOpenBatch and setting BatchStartCode to this marker is what later lets
            ' the cancelled and C4 sections keep _hasOpenBatch False.
            _hasOpenBatch = False
            BatchStartCode = StringDecoder.ReadString(21832)
            _totalAmount += 1

            str2.Append(CreateBatchHeader(StringDecoder.ReadString(51265), AppStartup.VersionText))

            LicenseValidator.LogWriter.Write(str2)
            'Clear previous entries in StringBuilder object
            str2.Clear()

            str2.Append(BuildExcelReport(AppStartup.VersionText))

            boolCreated = True
        End If

        Dim drD19DataRow() As DataRow
        drD19DataRow = _sourceTable.Select(StringDecoder.ReadString(83431))
        ' The And operator evaluates all three conditions, and the section runs only for verbose,
        ' non-cancelled runs that have matching rows.
        If drD19DataRow.Count > 0 And AppStartup.IsVerbose And Not AppStartup.IsCancelled Then
            AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83526))

            If drD19DataRow.Count > 0 Then

                ' A positive result goes through this branch, and zero goes through the ElseIf. A
                ' negative result runs neither branch, so no header is added for these rows.
                If FindFirstMatch() > 0 Then
                    _hasOpenBatch = False
                    BatchStartCode = StringDecoder.ReadString(21832)

                    _totalAmount += 1
                    AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83549))

                    str2.Append(CreateBatchHeader(StringDecoder.ReadString(17454), AppStartup.VersionText))
                    LicenseValidator.LogWriter.Write(str2)
                    'Clear previous entries in StringBuilder object
                    str2.Clear()
                    AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83606))
                    str2.Append(BuildReportText(AppStartup.VersionText))

                    boolCreated = True
                ElseIf FindFirstMatch() = 0 And drD19DataRow.Count > 0 Then
                    _hasOpenBatch = False
                    BatchStartCode = StringDecoder.ReadString(21832)

                    _totalAmount += 1

                    AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83549))

                    str2.Append(CreateBatchHeader(StringDecoder.ReadString(17454), AppStartup.VersionText))

                    LicenseValidator.LogWriter.Write(str2)

                    str2.Clear()
                    AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83606))
                    ' This branch calls BuildReportText without a version and leaves boolCreated
                    ' unchanged, so on its own it does not count as output at the check near the
                    ' end.
                    str2.Append(BuildReportText())
                End If
            End If
        End If

        AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83671))

        If AppStartup.IsCancelled AndAlso HasMatchingRows() Then
            ' _hasOpenBatch stays False only when an earlier section set both the flag and the
            ' marker. For example, if only the auto-mode section ran, BatchStartCode is still
            ' empty and the Else sets True.
            If Not _hasOpenBatch And BatchStartCode = StringDecoder.ReadString(21832) Then
                _hasOpenBatch = False
            Else
                _hasOpenBatch = True
            End If
            _totalAmount += 1

            str2.Append(CreateBatchHeader(StringDecoder.ReadString(83734), AppStartup.VersionText))

            LicenseValidator.LogWriter.Write(str2)
            str2.Clear()
            str2.Append(BuildReport2(AppStartup.VersionText))

            boolCreated = True
        End If

        ' The C4 block runs only when both DownloadUrl and _exportFilePath equal their expected
        ' values.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) And _exportFilePath = StringDecoder.ReadString(15050) Then
            If CountofGrossIncomeForC4() > 0 And _exportFilePath = StringDecoder.ReadString(15050) Then
                If Not _hasOpenBatch And BatchStartCode = StringDecoder.ReadString(21832) Then
                    _hasOpenBatch = False
                Else
                    _hasOpenBatch = True
                End If

                _totalAmount += 1

                str2.Append(CreateBatchHeader(StringDecoder.ReadString(83739), AppStartup.VersionText))

                LicenseValidator.LogWriter.Write(str2)
                'Clear previous entries in StringBuilder object
                str2.Clear()

                ' CDbl needs VersionText to be numeric. A value of "2019" takes the BuildReport
                ' path, which is written at once, while "2017" builds the text through
                ' BuildReportText.
                If CDbl(AppStartup.VersionText) >= 2018 Then
                    str2.Append(BuildReport(RowCounter.RecordNumber, CStr(_totalAmount)))
                    LicenseValidator.LogWriter.Write(str2)
                    str2.Clear()
                    If AppStartup.SourceWorkbook.Sheets.Count > 7 Then
                    End If
                Else
                    str2.Append(BuildReportText(RowCounter.RecordNumber, CStr(_totalAmount)))
                End If
                ' On the BuildReport path the builder was already cleared, so this write adds text
                ' only for the BuildReportText path.
                LicenseValidator.LogWriter.Write(str2)
                'Clear previous entries in StringBuilder object
                str2.Clear()
                boolCreated = True
            End If
        End If

        AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83744) + CStr(_hasOpenBatch) + StringDecoder.ReadString(83769) + AppStartup.ActiveWorkItem.ReportName.Trim().ToUpper())

        ' The report name is trimmed and upper-cased before the comparison, so differences in case
        ' or surrounding spaces do not matter. Any text still buffered is cleared before this
        ' header.
        If _hasOpenBatch And AppStartup.ActiveWorkItem.ReportName.Trim().ToUpper() = UCase(StringDecoder.ReadString(62722)) Then
            _totalAmount += 1
            str2.Clear()
            str2.Append(CreateBatchHeader(StringDecoder.ReadString(83810), AppStartup.VersionText))
            LicenseValidator.LogWriter.Write(str2)
            boolCreated = True
        End If

        AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) + AppStartup.DownloadUrl, StringDecoder.ReadString(83815) + CStr(boolCreated) + StringDecoder.ReadString(83769) + AppStartup.ActiveWorkItem.ReportName.Trim().ToUpper())

        ' Because the header above sets boolCreated, at most one of these two blocks writes a
        ' header. This one makes sure a matching report still gets a header when no other section
        ' produced output.
        If Not boolCreated And AppStartup.ActiveWorkItem.ReportName.Trim().ToUpper() = UCase(StringDecoder.ReadString(62722)) Then
            _totalAmount += 1
            str2.Clear()
            str2.Append(CreateBatchHeader(StringDecoder.ReadString(83810), AppStartup.VersionText))
            LicenseValidator.LogWriter.Write(str2)
            boolCreated = True
        End If

        AppStartup.CloseWaitMessage()

        ' When nothing was produced, the user sees a message and the function returns Nothing.
        ' Otherwise it returns the text left in str2 that was not written to the file.
        If Not boolCreated Then
            MsgBox(StringDecoder.ReadString(62759), MsgBoxStyle.OkOnly)
        Else
            Return (str2.ToString)
        End If
        Return Nothing
    End Function

End Class
