' Checks a spreadsheet's data once the licence component is registered, then runs one of four
' validation and processing sequences, chosen by AppStartup.DownloadUrl. The workbook comes from
' SpreadsheetControl1, and its data sheet is chosen by the same DownloadUrl value. A version year
' taken from a cell of that sheet is passed to the final check in each sequence. Workbook updates
' are batched between BeginUpdate and the Finally block. Errors go to the Catch, which logs them
' and shows the message instead of passing them on.
Imports Scripting
Imports DevExpress.Spreadsheet
Imports Activation

Partial Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Brasatia_Etds_Revise_Verify_Data"

    ''' <summary>
    ''' Runs the licence check, loads the sheet data, then runs the branch that matches DownloadUrl.
    ''' Every failure ends in a message box, and no exception leaves this method.
    ''' </summary>
    Public Sub VerifyData_Brasatia_ETDS()

        ' Stays False on the licence exits, which all happen before BeginUpdate, so Finally only
        ' ends a workbook batch that was actually started.
        Dim batchOpen As Boolean = False
        Try

            ' The workbook is the control's own document, so every later change to DataSheet or
            ' ReportSheet is made to the workbook on screen.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' DownloadUrl selects the data sheet by name here and selects the processing branch
            ' further down.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(32446))
            Else
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(31610))
            End If


            Dim CurrPath As String
            Dim objFSO1 As New FileSystemObject
            ' Set to True before the check; each registration failure sets it back to False just
            ' before leaving.
            LicenseValidator.IsConfigured = True
            ' Registration is tried only while the validator is not yet initialized; otherwise the
            ' method goes straight to the data steps.
            If LicenseValidator.IsInitialized = False Then
                Call AppStartup.WriteLog(StringDecoder.ReadString(88840), Me.Name, StringDecoder.ReadString(88853))
                CurrPath = AppStartup.GetLicenseFilePath()
                Call AppStartup.WriteLog(StringDecoder.ReadString(88902), Me.Name, StringDecoder.ReadString(88915) & CurrPath)
                Dim SysDriveName As String
                ' For a system directory of C:\Windows\system32, GetPathRoot gives C:\ and Left
                ' keeps the first three characters, C:\.
                SysDriveName = Microsoft.VisualBasic.Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 3)
                Call AppStartup.WriteLog(StringDecoder.ReadString(6437), Me.Name, StringDecoder.ReadString(88954) + SysDriveName)
                ' Whether or not the licence folder exists, registration is tried with CurrPath;
                ' the two paths differ in what they log and in the file check.
                If objFSO1.FolderExists(CurrPath) = True Then
                    Call AppStartup.WriteLog(StringDecoder.ReadString(33917), Me.Name, StringDecoder.ReadString(89023))
                    ' A False result marks the validator uninitialized, shows a message and leaves
                    ' the method before any sheet data is touched.
                    If LicenseValidator.RegisterComponent(CurrPath, 1) = False Then
                        LicenseValidator.IsInitialized = False
                        Call AppStartup.WriteLog(StringDecoder.ReadString(89068), Me.Name, StringDecoder.ReadString(89023))
                        Dim ab As MsgBoxResult = MsgBox(StringDecoder.ReadString(61298), vbOKOnly, Nothing)
                        LicenseValidator.IsConfigured = False
                        Exit Sub
                    End If
                Else
                    ' This is the path taken when the licence folder is missing; it checks for a
                    ' file on the system drive before trying registration.
                    Call AppStartup.WriteLog(StringDecoder.ReadString(33993), Me.Name, StringDecoder.ReadString(89023))
                    If objFSO1.FileExists(SysDriveName & StringDecoder.ReadString(61387)) = True Then
                        Dim FilePathSLC_Etds As String = SysDriveName & StringDecoder.ReadString(61387)
                    Else
                        Dim FilePathSLC_Etds As String = SysDriveName & StringDecoder.ReadString(61410)
                    End If

                    Call AppStartup.WriteLog(StringDecoder.ReadString(89147), Me.Name, StringDecoder.ReadString(89160) + CurrPath)

                    If LicenseValidator.RegisterComponent(CurrPath, 1) = False Then
                        LicenseValidator.IsInitialized = False
                        Call AppStartup.WriteLog(StringDecoder.ReadString(89227), Me.Name, StringDecoder.ReadString(89023))
                        MsgBox(StringDecoder.ReadString(61298), vbOKOnly, Nothing)
                        LicenseValidator.IsConfigured = False
                        Exit Sub
                    End If
                End If
                ' Stops here if IsConfigured has ended up False during the registration steps.
                If LicenseValidator.IsConfigured = False Then
                    Exit Sub
                End If
            End If

            ' Old results are removed from the error list before a new run fills it.
            LVErrorList.Items.Clear()
            ' ConfigPath is given the same value that selects the branch below, and it is set
            ' before LoadSheetData runs.
            AppStartup.ConfigPath = AppStartup.DownloadUrl
            Call AppStartup.WriteLog(StringDecoder.ReadString(6437), StringDecoder.ReadString(6437), StringDecoder.ReadString(6437))
            Call LoadSheetData()
            Call AppStartup.WriteLog(StringDecoder.ReadString(33917), StringDecoder.ReadString(33917), StringDecoder.ReadString(33917))
            Call AppStartup.WriteLog(StringDecoder.ReadString(33993), StringDecoder.ReadString(33993), StringDecoder.ReadString(33993))
            ' Workbook updates are batched from here until the EndUpdate in Finally.
            AppStartup.SourceWorkbook.BeginUpdate()
            ' Set straight after BeginUpdate, so any Exit Sub or exception after this point still
            ' ends the batch in Finally.
            batchOpen = True
            ' Each of the four branches reads the version year, runs its own validate, recalculate
            ' and process steps, then calls EndUpdate on the control.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                ' Only the first four characters of the cell's displayed text are kept, so 2019-20
                ' becomes 2019. This branch reads row index 30, and the other branches read row
                ' index 29.
                AppStartup.VersionText = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString(), 4)
                ' This cell decides below whether salary verification runs.
                _exportFilePath = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
                ' An empty cell gives an empty version. The user is told and the method exits, and
                ' Finally still closes the workbook batch.
                If AppStartup.VersionText = "" Then
                    Dim ab As MsgBoxResult = MsgBox(StringDecoder.ReadString(89306), vbOKOnly, Nothing)
                    Exit Sub
                End If

                ' Validation, recalculation and report processing all come before salary
                ' verification and ValidateSheetRows, so those later checks see the data after
                ' processing.
                Call ValidateWorksheetData()
                Call AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(89147), StringDecoder.ReadString(89147))
                Call RecalculateRows()
                Call AppStartup.WriteLog(StringDecoder.ReadString(48771), StringDecoder.ReadString(48771), StringDecoder.ReadString(89355))
                Call ProcessReportSheet()
                Call AppStartup.WriteLog(StringDecoder.ReadString(89414), StringDecoder.ReadString(89414), StringDecoder.ReadString(89427))


                ' Salary verification runs only when the export path matches this fixed value; in
                ' every other case the method goes on to row validation.
                If _exportFilePath = StringDecoder.ReadString(15050) Then
                    ' VersionText is a string, so each comparison converts it to a number. "2018"
                    ' and later use verifySalaryNew_2018_Old, 2013 to 2017 use verifySalaryNew, and
                    ' 2012 or earlier use verifySalary. Text that is not a number throws and lands
                    ' in the Catch below.
                    If AppStartup.VersionText >= 2018 Then
                        verifySalaryNew_2018_Old()
                        Call AppStartup.WriteLog(StringDecoder.ReadString(34006), StringDecoder.ReadString(34006), StringDecoder.ReadString(89482))
                    ElseIf AppStartup.VersionText > 2012 And AppStartup.VersionText < 2018 Then
                        verifySalaryNew()
                    Else
                        verifySalary()
                    End If
                End If

                Call AppStartup.WriteLog(StringDecoder.ReadString(89543), StringDecoder.ReadString(89543), StringDecoder.ReadString(89414))
                ' The version year is passed as text, just as it was read from the cell.
                Call ValidateSheetRows(AppStartup.VersionText)
                Call AppStartup.CloseWaitMessage()
                Call AppStartup.WriteLog(StringDecoder.ReadString(34006), StringDecoder.ReadString(34006), StringDecoder.ReadString(34006))

                ' The report sheet is looked up by name only after all processing is done, and
                ' then its columns are formatted.
                AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(29510))

                ' Two ranges are right-aligned and given the same number format; a third range
                ' gets a different format.
                AppStartup.ReportSheet.Range(StringDecoder.ReadString(50473)).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                AppStartup.ReportSheet.Range(StringDecoder.ReadString(50490)).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                AppStartup.ReportSheet.Range(StringDecoder.ReadString(50473)).NumberFormat = StringDecoder.ReadString(50616)
                AppStartup.ReportSheet.Range(StringDecoder.ReadString(50490)).NumberFormat = StringDecoder.ReadString(50616)
                AppStartup.ReportSheet.Range(StringDecoder.ReadString(50543)).NumberFormat = StringDecoder.ReadString(50560)

                Call AppStartup.WriteLog(StringDecoder.ReadString(89543), StringDecoder.ReadString(89543), StringDecoder.ReadString(89543))
                ' This ends the control's batch. The workbook's own batch is still closed by
                ' Finally after the Try ends.
                SpreadsheetControl1.EndUpdate()
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                ' The version year is read from row index 29, and the same empty check as above
                ' follows.
                AppStartup.VersionText = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
                If AppStartup.VersionText = "" Then
                    Dim ab As MsgBoxResult = MsgBox(StringDecoder.ReadString(89306), vbOKOnly, Nothing)
                    Exit Sub
                End If
                ' Here Get_FileLocation and ProcessChallanSheet take the place of the first
                ' branch's validation and report steps, and ValidateHeaderBlock does the final
                ' check.
                Call Get_FileLocation()
                Call AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(89147), StringDecoder.ReadString(89147))
                Call RecalculateRows()
                Call AppStartup.WriteLog(StringDecoder.ReadString(48771), StringDecoder.ReadString(48771), StringDecoder.ReadString(48771))
                Call ProcessChallanSheet()
                Call AppStartup.WriteLog(StringDecoder.ReadString(89414), StringDecoder.ReadString(89414), StringDecoder.ReadString(89414))
                Call ValidateHeaderBlock(AppStartup.VersionText)
                Call AppStartup.CloseWaitMessage()
                Call AppStartup.WriteLog(StringDecoder.ReadString(34006), StringDecoder.ReadString(34006), StringDecoder.ReadString(34006))
                SpreadsheetControl1.EndUpdate()
                ' Closes the host's active session once the control's batch has ended; the
                ' workbook batch is closed after this, in Finally.
                MyHost.Forms.ActiveSession.Close()

            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                AppStartup.VersionText = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
                If AppStartup.VersionText = "" Then
                    Dim ab As MsgBoxResult = MsgBox(StringDecoder.ReadString(89306), vbOKOnly, Nothing)
                    Exit Sub
                End If
                ' Clears the error list a second time, right before ValidateAndLoadSheet adds its
                ' results.
                LVErrorList.Items.Clear()
                ' Uses ProcessSheet and ValidateHeaderBlock, but no call to CloseWaitMessage
                ' appears in this branch.
                Call ValidateAndLoadSheet()
                Call AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(89147), StringDecoder.ReadString(89147))
                Call RecalculateRows()
                Call AppStartup.WriteLog(StringDecoder.ReadString(48771), StringDecoder.ReadString(48771), StringDecoder.ReadString(48771))
                Call ProcessSheet()
                Call AppStartup.WriteLog(StringDecoder.ReadString(89414), StringDecoder.ReadString(89414), StringDecoder.ReadString(89414))
                Call ValidateHeaderBlock(AppStartup.VersionText)
                SpreadsheetControl1.EndUpdate()
                Call AppStartup.WriteLog(StringDecoder.ReadString(34006), StringDecoder.ReadString(34006), StringDecoder.ReadString(34006))
                MyHost.Forms.ActiveSession.Close()
            Else
                ' Handles every DownloadUrl value that matches none of the three before.
                AppStartup.VersionText = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
                If AppStartup.VersionText = "" Then
                    MsgBox(StringDecoder.ReadString(89306), vbOKOnly, Nothing)
                    Exit Sub
                End If
                ' Only this branch calls BeginUpdate on the control itself. It is paired with the
                ' EndUpdate after ValidateEntries, or with the one in the Catch.
                SpreadsheetControl1.BeginUpdate()

                LVErrorList.Items.Clear()
                ' ValidateAssessmentSheet takes the place of a recalculation step; ProcessSheet
                ' and ValidateEntries follow it.
                Call ValidateAssessmentSheet()
                Call AppStartup.WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(89147), StringDecoder.ReadString(89556))
                Call AppStartup.WriteLog(StringDecoder.ReadString(48771), StringDecoder.ReadString(48771), StringDecoder.ReadString(89617))
                Call AppStartup.WriteLog(StringDecoder.ReadString(48771), StringDecoder.ReadString(48771), StringDecoder.ReadString(89355))
                Call ProcessSheet()
                Call AppStartup.WriteLog(StringDecoder.ReadString(89414), StringDecoder.ReadString(89414), StringDecoder.ReadString(89670))
                ' ValidateEntries gets the same four-character version text that was read above.
                Call ValidateEntries(AppStartup.VersionText)
                Call AppStartup.WriteLog(StringDecoder.ReadString(34006), StringDecoder.ReadString(34006), StringDecoder.ReadString(89727))
                Call SpreadsheetControl1.EndUpdate()
                ' The session closes only after EndUpdate has returned without an error; a failure
                ' goes to the Catch instead.
                MyHost.Forms.ActiveSession.Close()

            End If

        Catch ex As Exception
            ' Ends the control's batch and closes the wait window so neither stays open after a
            ' failure. The exception is then logged against this form, shown, and not rethrown.
            Call SpreadsheetControl1.EndUpdate()
            Call AppStartup.CloseWaitMessage()
            ' The log entry is made against this form's name with a fixed message text, and the
            ' exception's own message is then shown to the user.
            Call AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(89023))
            MsgBox(ex.Message)
        Finally
            ' The workbook's batch ends on every exit once it has begun.
            If batchOpen Then AppStartup.SourceWorkbook.EndUpdate()
        End Try

    End Sub


#End Region

End Class
