' Checks the product license, optionally refreshes an updater, and then verifies the workbook
' loaded in SpreadsheetControl1 before offering to import and export it. The handler binds
' AppStartup.SourceWorkbook and its DataSheet, ReportSheet, SummarySheet and ArchiveSheet
' references to the control's document. It chooses sheets, label sources and cell formats by which
' fixed value AppStartup.DownloadUrl matches, then runs VerifyData_Brasatia_ETDS and reads the
' error count from LVErrorList. LicenseValidator.IsConfigured and IsInitialized carry pass or fail
' state between the license, update and verification stages. Early failures jump to the ShowStatus
' label, and any exception lands in the Catch block; both close the wait message.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Handles both the verify button and the menu item, so both entry points run the same
    ''' sequence; sender and e are passed on to btn_Save_Click and ExportAssessmentData unchanged.
    ''' </summary>
    Sub BtnVerify_Click(sender As System.Object, e As System.EventArgs) Handles BtnVerifyData.Click, VerifyDataToolStripMenuItem.Click
        Try
            Dim pMyDataPath As String
            Dim fs As Scripting.FileSystemObject = New Scripting.FileSystemObject
            Dim location As String
            ' IsConfigured starts True and is cleared only when registration fails; the check
            ' below decides whether any verification happens at all.
            LicenseValidator.IsConfigured = True
            AppStartup.WriteLog(StringDecoder.ReadString(6437), StringDecoder.ReadString(87466), StringDecoder.ReadString(87515))
            location = AppStartup.GetLicenseFilePath()
            AppStartup.WriteLog(StringDecoder.ReadString(6437), StringDecoder.ReadString(87532) & location, StringDecoder.ReadString(87515))
            Dim pDrive As String
            ' Takes the root of the system directory and keeps at most three characters, so a
            ' system directory on C yields "C:\" as the drive prefix for the file checks below.
            pDrive = Strings.Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory & System.IO.Path.DirectorySeparatorChar), 3)

            ' IsInitialized also starts True; registration failures clear it here, and it is
            ' checked again after verification, where False makes the handler exit without
            ' prompting.
            LicenseValidator.IsInitialized = True
            ' Both branches end in the same RegisterComponent(location, 1) call. The Else branch
            ' additionally picks pMyDataPath according to which of two files exists under the
            ' system drive.
            If fs.FolderExists(location) Then
                AppStartup.WriteLog(StringDecoder.ReadString(87583), StringDecoder.ReadString(87600), StringDecoder.ReadString(87515))
                ' On failure both flags are cleared, a message is shown and control jumps to
                ' ShowStatus, skipping updates, sheet binding and verification.
                If LicenseValidator.RegisterComponent(location, 1) = False Then
                    LicenseValidator.IsInitialized = False
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    LicenseValidator.IsConfigured = False
                    GoTo ShowStatus
                End If
            Else
                ' If the first file is absent, the second path is used without checking that it
                ' exists.
                If fs.FileExists(pDrive & StringDecoder.ReadString(61387)) Then
                    pMyDataPath = pDrive & StringDecoder.ReadString(61387)
                Else
                    pMyDataPath = pDrive & StringDecoder.ReadString(61410)
                End If

                AppStartup.WriteLog(StringDecoder.ReadString(87667), StringDecoder.ReadString(87684), StringDecoder.ReadString(87515))
                ' Same failure handling as the folder branch: the flags are cleared, a message is
                ' shown and control jumps to ShowStatus.
                If Not LicenseValidator.RegisterComponent(location, 1) Then
                    LicenseValidator.IsInitialized = False
                    Dim ret = MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    LicenseValidator.IsConfigured = False
                    GoTo ShowStatus
                End If
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(87667), StringDecoder.ReadString(87749), StringDecoder.ReadString(87822))
            ' Registration succeeded if control reaches here with IsConfigured still True.
            If LicenseValidator.IsConfigured Then
                AppStartup.WriteLog(StringDecoder.ReadString(87839), StringDecoder.ReadString(87749), StringDecoder.ReadString(87822))
                Dim AY As Integer
                ' AY is read from AppStartup.DataSheet before that reference is rebound further
                ' down, so it comes from whatever sheet was assigned before this call. A display
                ' text such as "2021-22" gives AY = 2021; text with no leading digits makes Val
                ' return 0, which skips the whole update block.
                If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                    AY = Val(Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4))
                Else
                    AY = Val(Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString, 4))
                End If
                AppStartup.WriteLog(StringDecoder.ReadString(87860), StringDecoder.ReadString(87749), StringDecoder.ReadString(87881))
                ' Both operands of And are always evaluated. When AY is below 2020, neither update
                ' branch runs and execution continues straight to sheet binding.
                If AY >= 2020 And LicenseValidator.IsSecureChannel Then
                    ' CurrentVersion 0 triggers a first update check after the updater is
                    ' confirmed present.
                    If AppStartup.EnsureUpdaterDownloaded() Then
                        AppStartup.WriteLog(StringDecoder.ReadString(87860), StringDecoder.ReadString(87749), StringDecoder.ReadString(87898))
                        If AppStartup.CurrentVersion = 0 Then
                            Call PrepareTempFolder()
                            Call CheckForUpdate()
                            AppStartup.CloseWaitMessage()
                        End If
                        AppStartup.WriteLog(StringDecoder.ReadString(87860), StringDecoder.ReadString(87749), StringDecoder.ReadString(87915))
                    End If
                    ' A newer current version than the downloaded one sets _isBusy2 and re-runs
                    ' the update steps. Equal versions only set _isBusy2, and an older current
                    ' version leaves it untouched.
                    If AppStartup.CurrentVersion > AppStartup.DownloadedVersion Then
                        _isBusy2 = True
                        If AppStartup.EnsureUpdaterDownloaded() Then
                            Call PrepareTempFolder()
                            Call CheckForUpdate()
                            AppStartup.CloseWaitMessage()
                        Else
                            AppStartup.WriteLog(StringDecoder.ReadString(87932), StringDecoder.ReadString(87977), StringDecoder.ReadString(87992))
                        End If
                    ElseIf AppStartup.CurrentVersion = AppStartup.DownloadedVersion Then
                        _isBusy2 = True
                    End If
                ElseIf AY >= 2020 And Not LicenseValidator.IsSecureChannel Then
                    AppStartup.CloseWaitMessage()
                    Dim ret = MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    btn_Save_Click(sender, e)
                    GoTo ShowStatus
                End If

                AppStartup.CloseWaitMessage()

                AppStartup.WriteLog(StringDecoder.ReadString(33917), StringDecoder.ReadString(88033), StringDecoder.ReadString(88080))

                pnlErrorList.Visible = False

                ' Collapses the results group box; it is expanded to a height of 247 only when
                ' verification reports errors.
                groupBox2.Top = 629
                groupBox2.Height = 80

                ' Suspends control repainting during the formatting below. EndUpdate follows
                ' before verification and is called again after it, on the export path and in
                ' Catch.
                SpreadsheetControl1.BeginUpdate()

                ' All sheet references below are looked up by name in this document, so they
                ' describe whatever workbook the control currently holds.
                AppStartup.SourceWorkbook = SpreadsheetControl1.Document


                ' The mode value 29148 takes its data and summary sheets from different names than
                ' the other modes; ReportSheet uses the same name in every mode.
                If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(32446))
                Else
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                End If


                ' Each of the four branches fills the labels and title from column 1 of the data
                ' sheet: row 2 for the name, row 30 or 29 for the year text, and row 31 for
                ' Label5.
                If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then


                    lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString
                    lblFinYear.Text = AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString
                    Label6.Text = AppStartup.DownloadUrl
                    Label5.Text = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString
                    ' An empty name cell gives a fixed title and clears the name labels instead of
                    ' building a title from empty parts.
                    If AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString <> "" Then

                        Me.Text = StringDecoder.ReadString(88111) & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString & StringDecoder.ReadString(50399) & AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString & StringDecoder.ReadString(50399) & AppStartup.DownloadUrl & StringDecoder.ReadString(50399) & AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString & StringDecoder.ReadString(50406)
                    Else
                        Me.Text = StringDecoder.ReadString(88160)
                        Label3.Text = ""
                        lblAssessName.Text = ""
                    End If

                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))

                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50456)).NumberFormat = StringDecoder.ReadString(992)

                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50473)).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50490)).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50473)).NumberFormat = StringDecoder.ReadString(50616)
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50490)).NumberFormat = StringDecoder.ReadString(50616)
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50543)).NumberFormat = StringDecoder.ReadString(50560)

                    Dim lastrow As Integer

                    ' BottomRowIndex is zero-based, so adding 1 gives the A1 row number of the
                    ' last used row. A bottom index of 49 appends 50 to each column prefix below.
                    lastrow = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50571) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50580) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)

                    ' Archive formatting applies only when the row 31 text, uppercased and
                    ' trimmed, equals a fixed value; otherwise ArchiveSheet keeps its previous
                    ' reference.
                    If AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString.ToUpper.Trim = StringDecoder.ReadString(15050) Then

                        ' The first four characters of the row 30 text select the archive sheet.
                        ' For example, "2016-17" gives 2016, which selects the middle branch. Text
                        ' shorter than four characters or not numeric throws and ends in Catch.
                        If CDbl(AppStartup.DataSheet.Cells(30, 1).DisplayText.Substring(0, 4)) >= 2018 Then
                            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630))
                            ' Adding 100 without the +1 reaches 99 rows past the last used row: a
                            ' bottom index of 199, which is row 200, formats down to row 299.
                            lastrow = AppStartup.ArchiveSheet.GetDataRange.BottomRowIndex + 100
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50633) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50642) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50655) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                        ElseIf CDbl(AppStartup.DataSheet.Cells(30, 1).DisplayText.Substring(0, 4)) >= 2013 Then
                            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663))
                            lastrow = AppStartup.ArchiveSheet.GetDataRange.BottomRowIndex + 100
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50668) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50677) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50690) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                        Else
                            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700))
                            lastrow = AppStartup.ArchiveSheet.GetDataRange.BottomRowIndex + 100
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50633) & lastrow).NumberFormat = StringDecoder.ReadString(992)
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50703) & lastrow).NumberFormat = StringDecoder.ReadString(50524)
                        End If
                    End If
                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then

                    lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString
                    lblFinYear.Text = AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString
                    Label6.Text = AppStartup.DownloadUrl
                    Label5.Text = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString
                    If AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString <> "" Then

                        Me.Text = StringDecoder.ReadString(88111) & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString & StringDecoder.ReadString(50399) & AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString & StringDecoder.ReadString(50399) & AppStartup.DownloadUrl & StringDecoder.ReadString(50399) & AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString & StringDecoder.ReadString(50406)
                    Else
                        Me.Text = StringDecoder.ReadString(88160)
                        Label3.Text = ""
                        lblAssessName.Text = ""
                    End If
                    ' Moves the summary sheet's selection to a fixed cell before formatting
                    ' continues.
                    AppStartup.SummarySheet.SelectedCell = AppStartup.SummarySheet.Range(StringDecoder.ReadString(32113))

                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50861)).NumberFormat = StringDecoder.ReadString(992)

                    Dim lastrow As Integer
                    lastrow = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50633) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50947) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(50956)

                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)


                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                    ' This mode formats the same summary columns as the previous one; only the log
                    ' call and the branch value differ.
                    AppStartup.WriteLog(StringDecoder.ReadString(6437), StringDecoder.ReadString(6437), StringDecoder.ReadString(88207))
                    lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString
                    lblFinYear.Text = AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString
                    Label6.Text = AppStartup.DownloadUrl
                    Label5.Text = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString
                    If AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString <> "" Then

                        Me.Text = StringDecoder.ReadString(88111) & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString & StringDecoder.ReadString(50399) & AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString & StringDecoder.ReadString(50399) & AppStartup.DownloadUrl & StringDecoder.ReadString(50399) & AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString & StringDecoder.ReadString(50406)
                    Else
                        Me.Text = StringDecoder.ReadString(88160)
                        Label3.Text = ""
                        lblAssessName.Text = ""
                    End If
                    AppStartup.SummarySheet.SelectedCell = AppStartup.SummarySheet.Range(StringDecoder.ReadString(32113))

                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50861)).NumberFormat = StringDecoder.ReadString(992)

                    Dim lastrow As Integer
                    lastrow = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50633) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50947) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(50956)

                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)
                Else

                    ' The final Else covers the 29148 mode and any unmatched DownloadUrl, and
                    ' rebinds the summary and data sheets to the same names the 29148 mode chose
                    ' above.
                    AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
                    AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(32446))
                    lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString
                    lblFinYear.Text = AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString
                    Label6.Text = AppStartup.DownloadUrl
                    Label5.Text = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString
                    If AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString <> "" Then

                        Me.Text = StringDecoder.ReadString(88111) & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString & StringDecoder.ReadString(50399) & AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString & StringDecoder.ReadString(50399) & AppStartup.DownloadUrl & StringDecoder.ReadString(50399) & AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString & StringDecoder.ReadString(50406)
                    Else
                        Me.Text = StringDecoder.ReadString(88160)
                        Label3.Text = ""
                        lblAssessName.Text = ""
                    End If
                    AppStartup.SummarySheet.SelectedCell = AppStartup.SummarySheet.Range(StringDecoder.ReadString(32113))

                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50861)).NumberFormat = StringDecoder.ReadString(992)

                    Dim lastrow As Integer
                    lastrow = AppStartup.SummarySheet.GetDataRange.BottomRowIndex
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(51025) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)

                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50938) & (lastrow + 1)).NumberFormat = StringDecoder.ReadString(992)

                    ' The filter range is built from a fixed prefix and the last used row number,
                    ' computed as in the other branches.
                    Dim fromRange = AppStartup.SummarySheet.Range(StringDecoder.ReadString(88224) & (lastrow + 1))


                    AppStartup.SummarySheet.AutoFilter.Apply(fromRange)


                    ' Sorts ascending on column offset 19 of the filtered range. The filter is
                    ' disabled after verification in every mode, including modes that never
                    ' applied it.
                    AppStartup.SummarySheet.AutoFilter.SortState.Sort(19, False)
                End If

                ' Clearing the list first makes the count read after verification reflect this run
                ' only.
                LVErrorList.Items.Clear()

                AppStartup.WriteLog(StringDecoder.ReadString(6437), StringDecoder.ReadString(6437), StringDecoder.ReadString(87515))

                SpreadsheetControl1.EndUpdate()

                ' Verification runs after repainting resumes; its outcome is read afterwards
                ' through LVErrorList.Items.Count and LicenseValidator.IsInitialized.
                Call VerifyData_Brasatia_ETDS()

                AppStartup.CloseWaitMessage()

                ' Exits without logging or prompting if any routine called after registration has
                ' cleared IsInitialized.
                If Not LicenseValidator.IsInitialized Then Exit Sub

                AppStartup.WriteLog(StringDecoder.ReadString(88235), StringDecoder.ReadString(88235), StringDecoder.ReadString(88248) & LVErrorList.Items.Count & StringDecoder.ReadString(88299) & _exportRequested)

                SpreadsheetControl1.EndUpdate()

                AppStartup.SummarySheet.AutoFilter.Disable()
                ' An empty error list leads to the import prompt; any error shows the error panel
                ' instead.
                If LVErrorList.Items.Count = 0 Then
                    groupBox2.Height = 80
                    ' With AppStartup.IsReady False and more than 100000 added rows, the handler
                    ' returns silently: no prompt, no ShowStatus logging and no reset of
                    ' _exportRequested.
                    If Not AppStartup.IsReady AndAlso RowsAdded > 100000 Then
                        Exit Sub
                    Else
                        AppStartup.WriteLog(StringDecoder.ReadString(88352), StringDecoder.ReadString(88352), StringDecoder.ReadString(88248) & LVErrorList.Items.Count & StringDecoder.ReadString(88299) & _exportRequested)

                        ' Button2 makes No the default, so pressing Enter declines the import.
                        _dialogResult = MessageBox.Show(StringDecoder.ReadString(88367) & System.Environment.NewLine & StringDecoder.ReadString(88388), StringDecoder.ReadString(63932), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                        MessageBoxDefaultButton.Button2)
                        If _dialogResult = System.Windows.Forms.DialogResult.Yes Then
                            If LVErrorList.Items.Count = 0 Then
                                ' Import routines are chosen by the same mode values used for
                                ' sheet binding; an unmatched mode runs no import but still
                                ' exports.
                                If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                                    AppStartup.WriteLog(StringDecoder.ReadString(88459), StringDecoder.ReadString(88526), StringDecoder.ReadString(88557))
                                    ImportSheetRows3()
                                    ImportWorksheetData()
                                    ' _exportFilePath is compared with the same fixed value as the
                                    ' row 31 check. VersionText then selects by year: 2018 or
                                    ' later, 2013 to 2017, or 2012 and earlier. Non-numeric text
                                    ' throws into Catch.
                                    If _exportFilePath = StringDecoder.ReadString(15050) Then
                                        If CDbl(AppStartup.VersionText) >= 2018 Then
                                            ImportSpreadsheetRows()
                                            ImportWorksheetRows4()
                                        ElseIf CDbl(AppStartup.VersionText) > 2012 And CDbl(AppStartup.VersionText) < 2018 Then
                                            ImportSpreadsheetRows2()

                                        Else
                                            ImportSpreadsheet()
                                        End If
                                    End If
                                    AppStartup.WriteLog(StringDecoder.ReadString(88598), StringDecoder.ReadString(88526), StringDecoder.ReadString(88557))
                                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                                    AppStartup.WriteLog(StringDecoder.ReadString(88459), StringDecoder.ReadString(88661), StringDecoder.ReadString(88557))
                                    ImportSheetRows()
                                    ImportChallanRows()
                                    AppStartup.WriteLog(StringDecoder.ReadString(88598), StringDecoder.ReadString(88661), StringDecoder.ReadString(88557))

                                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                    AppStartup.WriteLog(StringDecoder.ReadString(88459), StringDecoder.ReadString(88692), StringDecoder.ReadString(88557))
                                    LoadSpreadsheetRows2()
                                    ImportChallanRows()
                                    AppStartup.WriteLog(StringDecoder.ReadString(88598), StringDecoder.ReadString(88692), StringDecoder.ReadString(88557))
                                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                                    AppStartup.WriteLog(StringDecoder.ReadString(88459), StringDecoder.ReadString(88723), StringDecoder.ReadString(88557))
                                    New1DataPinFy()
                                    ImportChallanRows()
                                    AppStartup.WriteLog(StringDecoder.ReadString(88598), StringDecoder.ReadString(88723), StringDecoder.ReadString(88557))
                                End If
                            End If

                            ' Export always follows a Yes answer, after the mode-specific imports.
                            ExportAssessmentData(sender, e)
                            _exportRequested = False
                            _isCancelled = True


                            ' Balances the update state once more before leaving; Exit Sub skips
                            ' the ShowStatus logging and the reset there.
                            SpreadsheetControl1.EndUpdate()
                            Exit Sub
                        Else
                            ' Declining marks an export as requested and refocuses the form.
                            ' Control then falls through to ShowStatus, which sets
                            ' _exportRequested back to False after logging.
                            _exportRequested = True
                            Me.BringToFront()
                            Me.Focus()
                            _isCancelled = True
                            AppStartup.WriteLog(StringDecoder.ReadString(88756), StringDecoder.ReadString(88756), StringDecoder.ReadString(88248) & LVErrorList.Items.Count & StringDecoder.ReadString(88299) & _exportRequested)

                        End If

                    End If
                Else
                    ' Errors were found: the group box grows to 247 and the error panel is shown
                    ' on top, with _isCancelled cleared.
                    groupBox2.Visible = True
                    AppStartup.WriteLog(StringDecoder.ReadString(88771), StringDecoder.ReadString(88771), StringDecoder.ReadString(88248) & LVErrorList.Items.Count & StringDecoder.ReadString(88299) & _exportRequested)

                    groupBox2.Height = 247
                    pnlErrorList.Visible = True
                    pnlErrorList.BringToFront()
                    _isCancelled = False

                End If

            End If

' Reached after registration failure, the insecure-channel message, a declined prompt, a non-empty
' error list, or when IsConfigured was False at the check above.
ShowStatus:
            AppStartup.WriteLog(StringDecoder.ReadString(88786), StringDecoder.ReadString(88786), StringDecoder.ReadString(88248) & LVErrorList.Items.Count & StringDecoder.ReadString(88299) & _exportRequested)


            ' Every path through ShowStatus leaves _exportRequested False, whatever it held when
            ' logged just above.
            _exportRequested = False

            AppStartup.CloseWaitMessage()

        Catch ex As Exception
            ' Any exception abandons the remaining steps; ending the update and closing the wait
            ' message keep the form usable, and the exception is logged with the form's name.
            SpreadsheetControl1.EndUpdate()
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(88801))
        End Try
    End Sub
End Class
