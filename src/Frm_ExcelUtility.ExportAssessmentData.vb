' Runs the export of assessment data from the active spreadsheet to a file the user picks. It
' first makes sure LicenseValidator is registered. It then reads the version, export path, name
' and consolidation flag from fixed cells of AppStartup.DataSheet, picking the cells by
' AppStartup.DownloadUrl, and refuses versions newer than the license flags allow. Next it resets
' AppStartup's shared arrays, imports the sheet, asks for a target file, copies companion files
' next to it, and can start an external tool and wait for it. GetTextdata runs last, and each
' refusal shows a message box and leaves through Exit Sub, while any exception is logged and shown
' by the outer Catch.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Has the standard event-handler signature so it can be wired to a control event. sender and e
    ''' are passed on unchanged to btnReValidate_Click at the end.
    ''' </summary>
    Private Sub ExportAssessmentData(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim licensePath, inputFilePath As String
        Try
            ' This FileSystemObject serves the license folder check, the candidate input files and
            ' the ErrorText lookup. A second instance created further down handles the later reads
            ' and copies.
            Dim fso As Scripting.FileSystemObject
            fso = New Scripting.FileSystemObject
            ' IsConfigured is set True before registration starts. Every registration failure sets
            ' it back to False before leaving, and the later IsConfigured check also stops the
            ' export if anything else cleared it.
            LicenseValidator.IsConfigured = True
            licensePath = AppStartup.GetLicenseFilePath()
            ' Takes the first three characters of the root of the system directory. For a system
            ' directory of C:\Windows\system32 the root is C:\, so driveLetter becomes C:\.
            ' Candidate input files are looked up under this root.
            Dim driveLetter As String = Strings.Left(Path.GetPathRoot(Environment.SystemDirectory & Path.DirectorySeparatorChar), 3)
            ' WriteLog takes three strings here: a message carrying a flag value, a context that
            ' includes DownloadUrl, and a third tag. The same pattern recurs through the method as
            ' progress tracing.
            AppStartup.WriteLog(StringDecoder.ReadString(60992) & CStr(LicenseValidator.IsInitialized), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61110))
            ' Registration runs only when LicenseValidator is not yet initialized. A second export
            ' in the same session skips straight to the IsConfigured check.
            If Not LicenseValidator.IsInitialized Then
                AppStartup.WriteLog(StringDecoder.ReadString(60992) & CStr(LicenseValidator.IsInitialized), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61167))
                ' RegisterComponent gets mode 0 when the license folder exists and mode 1 when it
                ' does not. Either failure clears IsInitialized and IsConfigured and ends the
                ' export.
                If fso.FolderExists(licensePath) Then
                    AppStartup.WriteLog(StringDecoder.ReadString(60992) & CStr(LicenseValidator.IsInitialized), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61182))
                    If Not LicenseValidator.RegisterComponent(licensePath, 0) Then
                        AppStartup.WriteLog(StringDecoder.ReadString(61197) & CStr(LicenseValidator.IsInitialized), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61110))
                        LicenseValidator.IsInitialized = False
                        MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                        LicenseValidator.IsConfigured = False
                        Exit Sub
                    End If
                Else
                    ' In the folder-missing path, inputFilePath falls back to one of two fixed
                    ' names under the drive root. The first name is preferred when that file
                    ' exists.
                    If fso.FileExists(driveLetter & StringDecoder.ReadString(61387)) Then
                        inputFilePath = driveLetter & StringDecoder.ReadString(61387)
                    Else
                        inputFilePath = driveLetter & StringDecoder.ReadString(61410)
                    End If
                    If Not LicenseValidator.RegisterComponent(licensePath, 1) Then
                        LicenseValidator.IsInitialized = False
                        AppStartup.WriteLog(StringDecoder.ReadString(60992) & CStr(LicenseValidator.IsInitialized), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61433))
                        MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                        LicenseValidator.IsConfigured = False
                        Exit Sub
                    End If
                End If
            End If
            AppStartup.WriteLog(StringDecoder.ReadString(61197) & CStr(LicenseValidator.IsInitialized), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61110))
            ' Guards against registration having succeeded while IsConfigured was cleared
            ' elsewhere.
            If Not LicenseValidator.IsConfigured Then
                Exit Sub
            End If

            ' DownloadUrl selects the sheet layout. The first value reads the version from row 30
            ' and the consolidation flag from cell (19,4). The other three values read row 29 and
            ' cell (13,5). If DownloadUrl matches none of them, VersionText, _exportFilePath, the
            ' label and FlagConsolidate keep their earlier values.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                ' Left keeps only four characters, so display text such as 2019-20 becomes 2019,
                ' which the year limits below convert with CDbl.
                AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString(), 4)
                _exportFilePath = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
                lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString()
                ' UCase and Trim make the comparison ignore case and surrounding spaces. Any other
                ' text sets FlagConsolidate to False.
                If UCase(Trim(AppStartup.DataSheet.Cells(19, 4).DisplayText.ToString())) = StringDecoder.ReadString(214) Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
                _exportFilePath = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
                lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString()
                If UCase(Trim(AppStartup.DataSheet.Cells(13, 5).DisplayText.ToString())) = StringDecoder.ReadString(214) Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
                _exportFilePath = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
                lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString()
                If UCase(Trim(AppStartup.DataSheet.Cells(13, 5).DisplayText.ToString())) = StringDecoder.ReadString(214) Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            End If

            Dim fileSystem As Scripting.FileSystemObject
            fileSystem = New Scripting.FileSystemObject
            Dim saveFileDialog1 As New SaveFileDialog()

            ' When a candidate file exists, its first line replaces inputFilePath, and the first
            ' name wins over the second. ReadLine returns Nothing for an empty file, which leaves
            ' inputFilePath as Nothing.
            If fileSystem.FileExists(driveLetter & StringDecoder.ReadString(61387)) Then
                Dim sr As New StreamReader(driveLetter & StringDecoder.ReadString(61387))
                inputFilePath = sr.ReadLine
                sr.Close()
                sr.Dispose()
            ElseIf fileSystem.FileExists(driveLetter & StringDecoder.ReadString(61410)) Then
                Dim sr As New StreamReader(driveLetter & StringDecoder.ReadString(61410))
                inputFilePath = sr.ReadLine
                sr.Close()
                sr.Dispose()
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(61448) & CStr(LicenseValidator.IsTestMode), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61489) & AppStartup.VersionText)
            AppStartup.WriteLog(StringDecoder.ReadString(61568) & CStr(LicenseValidator.IsDirty), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61609) & AppStartup.VersionText)
            AppStartup.WriteLog(StringDecoder.ReadString(61684) & CStr(LicenseValidator.IsLocked), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(61609) & AppStartup.VersionText)

            ' The first true flag in this chain sets the latest allowed year, so flags must
            ' stay in this order. IsLocked allows up to 2023, IsDirty up to 2022, and so on
            ' down to ComponentEnabled1 at 2005. With no flag set the export is refused. CDbl
            ' throws on a non-numeric VersionText, and the outer Catch logs it and tells the user.
            If LicenseValidator.IsLocked Then
                ' Each comparison is strictly greater-than, so the limit year itself passes. Under
                ' IsLocked, 2023 is accepted and 2024 is refused. Under ComponentEnabled1, 2005
                ' passes and 2006 is refused.
                If CDbl(AppStartup.VersionText) > 2023 Then
                    MsgBox(StringDecoder.ReadString(61725), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.IsDirty Then
                If CDbl(AppStartup.VersionText) > 2022 Then
                    MsgBox(StringDecoder.ReadString(61852), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.IsTestMode Then
                If CDbl(AppStartup.VersionText) > 2021 Then
                    MsgBox(StringDecoder.ReadString(61979), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.IsSecureChannel Then
                If CDbl(AppStartup.VersionText) > 2020 Then
                    MsgBox(StringDecoder.ReadString(62106), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled14 Then
                If CDbl(AppStartup.VersionText) > 2019 Then
                    MsgBox(StringDecoder.ReadString(62233), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.AllowOverwrite Then
                If CDbl(AppStartup.VersionText) > 2018 Then
                    MsgBox(StringDecoder.ReadString(62360), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled12 Then
                If CDbl(AppStartup.VersionText) > 2017 Then
                    MsgBox(StringDecoder.ReadString(62490), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled11 Then
                If CDbl(AppStartup.VersionText) > 2016 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled10 Then
                If CDbl(AppStartup.VersionText) > 2015 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled9 Then
                If CDbl(AppStartup.VersionText) > 2014 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled8 Then
                If CDbl(AppStartup.VersionText) > 2013 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled7 Then
                If CDbl(AppStartup.VersionText) > 2012 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.IsValid Then
                If CDbl(AppStartup.VersionText) > 2011 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled6 Then
                If CDbl(AppStartup.VersionText) > 2010 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled5 Then
                If CDbl(AppStartup.VersionText) > 2009 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled4 Then
                If CDbl(AppStartup.VersionText) > 2008 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled3 Then
                If CDbl(AppStartup.VersionText) > 2007 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled2 Then
                If CDbl(AppStartup.VersionText) > 2006 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            ElseIf LicenseValidator.ComponentEnabled1 Then
                If CDbl(AppStartup.VersionText) > 2005 Then
                    MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            Else
                MsgBox(StringDecoder.ReadString(61298), MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            ' And does not short-circuit, and the export is refused only when both TaxRate and
            ' Total are zero. A nonzero value in either one lets it continue.
            If AppStartup.TaxRate = 0 And AppStartup.Total = 0 Then
                MsgBox(StringDecoder.ReadString(62617), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' LoadSheetData runs before the status check, so any of the AppStartup flags it sets
            ' are already current when they are tested.
            LoadSheetData()
            ' Or evaluates every operand. The export continues when at least one AppStartup flag
            ' is True or cell (1,2) shows the expected text. Otherwise it stops with a message.
            If Not (AppStartup.IsUploading Or AppStartup.IsCancelled Or AppStartup.IsVerbose Or AppStartup.IsAutoMode Or AppStartup.HasErrors Or AppStartup.DataSheet.Cells(1, 2).DisplayText = StringDecoder.ReadString(62722)) Then
                MsgBox(StringDecoder.ReadString(62759), MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            Dim validationFile, datesFile, validationFileName As String
            Dim sourceDir As String = Path.GetDirectoryName(AppStartup.ActiveFilePath)
            Dim fileNameOnly As String = ""
            ' When ErrorText names an existing file and a file of the same name sits in the active
            ' workbook's folder, ErrorText is redirected to that copy. Otherwise ErrorText is left
            ' as it was.
            If fso.FileExists(AppStartup.ErrorText) Then
                fileNameOnly = Path.GetFileName(AppStartup.ErrorText)
                If fso.FileExists(sourceDir & StringDecoder.ReadString(17030) & fileNameOnly) Then
                    AppStartup.ErrorText = sourceDir & StringDecoder.ReadString(17030) & fileNameOnly
                End If
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(62820), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))
            ' ReDim without Preserve discards the old contents and leaves each array with the
            ' single index 0. The import routines below therefore start from empty shared state on
            ' every export.
            ReDim AppStartup.BatchRows(0)
            ReDim AppStartup.BatchGroups(0)
            ReDim AppStartup.HistoryRows(0)
            ReDim AppStartup.HistorySections(0)
            ReDim AppStartup.AuditSections(0)
            ReDim AppStartup.TaxSections(0)
            ReDim AppStartup.ReceiptSections(0)
            ReDim AppStartup.BatchItems(0)

            ' The Or branch and the Else branch both call ImportSheet, so every DownloadUrl other
            ' than the first layout value is imported by ImportSheet.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                LoadSpreadsheetData()
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                ImportSheet()
            Else
                ImportSheet()
            End If
            AppStartup.CloseWaitMessage()

            ' The cells for the input and output paths and the default file name follow the same
            ' layout split. If no value matches, the dialog opens with no preset name or filter
            ' and the paths keep their old values.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                AppStartup.InputPath = Trim(AppStartup.DataSheet.Cells(49, 1).DisplayText.ToString())
                ' OutputPath comes from the cell's Value, while InputPath uses DisplayText, so
                ' formatting applies only to InputPath.
                AppStartup.OutputPath = Trim(AppStartup.DataSheet.Cells(50, 1).Value.ToString())
                saveFileDialog1.FileName = StringDecoder.ReadString(62924)
                saveFileDialog1.Filter = StringDecoder.ReadString(62947)
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                AppStartup.InputPath = Trim(AppStartup.DataSheet.Cells(47, 1).DisplayText.ToString())
                AppStartup.OutputPath = Trim(AppStartup.DataSheet.Cells(48, 1).Value.ToString())
                saveFileDialog1.FileName = StringDecoder.ReadString(63000)
                saveFileDialog1.Filter = StringDecoder.ReadString(62947)
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                AppStartup.InputPath = Trim(AppStartup.DataSheet.Cells(47, 1).DisplayText.ToString())
                AppStartup.OutputPath = Trim(AppStartup.DataSheet.Cells(48, 1).Value.ToString())
                saveFileDialog1.FileName = StringDecoder.ReadString(63023)
                saveFileDialog1.Filter = StringDecoder.ReadString(62947)
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                AppStartup.InputPath = Trim(AppStartup.DataSheet.Cells(47, 1).DisplayText.ToString())
                AppStartup.OutputPath = Trim(AppStartup.DataSheet.Cells(48, 1).Value.ToString())
                saveFileDialog1.FileName = StringDecoder.ReadString(63046)
                saveFileDialog1.Filter = StringDecoder.ReadString(62947)
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(63067), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))
            ' On Cancel StatusText is cleared. The length check below stops the export
            ' when it is empty.
            If saveFileDialog1.ShowDialog() = DialogResult.OK Then
                AppStartup.StatusText = saveFileDialog1.FileName
            Else
                AppStartup.StatusText = ""
            End If
            If Len(AppStartup.StatusText) <= 0 Then
                MsgBox(StringDecoder.ReadString(63138), MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(63175), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))
            ' Replace with start 1, count -1 and Binary comparison swaps every case-sensitive
            ' occurrence of the marker in inputFilePath. This builds the validation and dates file
            ' paths from the same base.
            validationFile = Replace(inputFilePath, StringDecoder.ReadString(19507), StringDecoder.ReadString(63238), 1, -1, CompareMethod.Binary)
            datesFile = Replace(inputFilePath, StringDecoder.ReadString(19507), StringDecoder.ReadString(63263), 1, -1, CompareMethod.Binary)
            validationFileName = StringDecoder.ReadString(63238)
            ' The reversed text is searched for the separator so that InStr finds its last
            ' occurrence, and Left keeps everything before it. For a 20-character path where InStr
            ' returns 6, the first 14 characters remain. If no separator is found, InStr gives 0
            ' and the whole text is kept.
            _panNumberText = Strings.Left(AppStartup.StatusText, Len(AppStartup.StatusText) - InStr(1, StrReverse(AppStartup.StatusText), StringDecoder.ReadString(17030), CompareMethod.Binary))
            Dim targetDir As Object = Strings.Left(AppStartup.StatusText, Len(AppStartup.StatusText) - InStr(1, StrReverse(AppStartup.StatusText), StringDecoder.ReadString(17030), CompareMethod.Binary))
            AppStartup.WriteLog(StringDecoder.ReadString(63300), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))

            Dim appFolder As String
            ' This inner Try keeps a failed copy from stopping the export. The error is logged and
            ' the method carries on to the next steps.
            Try
                If fileSystem.FileExists(validationFile) Then
                    ' The True argument lets CopyFile overwrite a file that already exists at the
                    ' target.
                    fileSystem.CopyFile(validationFile, targetDir & StringDecoder.ReadString(17030) & validationFileName, True)
                Else
                    validationFile = Replace(inputFilePath, StringDecoder.ReadString(19507), validationFileName, 1, -1, CompareMethod.Binary)
                    fileSystem.CopyFile(validationFile, targetDir & StringDecoder.ReadString(17030) & validationFileName, True)
                End If
                ' The dates file is copied only when it exists, and a missing file is skipped
                ' silently.
                If fileSystem.FileExists(datesFile) Then
                    fileSystem.CopyFile(datesFile, targetDir & StringDecoder.ReadString(17194), True)
                End If
            Catch copyEx As Exception
                AppStartup.WriteLog(copyEx, Me.Name, StringDecoder.ReadString(63363))
            End Try

            AppStartup.WriteLog(StringDecoder.ReadString(63418), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))
            ' Two key events go through AppStartup.keybd_event, but only while Console.CapsLock
            ' reports Caps Lock on. The second call differs from the first only in its flags
            ' argument.
            If Console.CapsLock Then
                AppStartup.keybd_event(20, 69, 1, 0)
                AppStartup.keybd_event(20, 69, 3, 0)
            End If
            AppStartup.WriteLog(StringDecoder.ReadString(63418), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))
            AppStartup.WriteLog(StringDecoder.ReadString(63481), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))

            If IsneeddownloadCSI() Then
                ' Button2 makes No the default, so pressing Enter declines the download. Both the
                ' No answer and a False result from IsneeddownloadCSI leave UpdateFolder empty.
                Dim answer As DialogResult = MessageBox.Show(StringDecoder.ReadString(63550) & Environment.NewLine & StringDecoder.ReadString(63732), StringDecoder.ReadString(63932), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                Dim startInfo As New ProcessStartInfo()
                Dim tanNumber As Object = AppStartup.DataSheet.Cells(0, 1).DisplayText.ToString()
                AppStartup.SelectedTan = AppStartup.DataSheet.Cells(0, 1).DisplayText.ToString()
                If answer = DialogResult.Yes Then
                    inputFilePath = AppStartup.GetLicenseFilePath()
                    appFolder = Replace(inputFilePath, StringDecoder.ReadString(19507), "", 1, -1, CompareMethod.Binary)
                    AppStartup.UpdateFolder = Strings.Left(AppStartup.StatusText, Len(AppStartup.StatusText) - InStr(1, StrReverse(AppStartup.StatusText), StringDecoder.ReadString(17030), CompareMethod.Binary))
                    ' When the helper file is missing under the application folder, frmcsidate is
                    ' shown modally instead. IsBusy is reset to False first, so the export
                    ' continues only if the dialog sets it back to True.
                    If Not File.Exists(appFolder & StringDecoder.ReadString(63974)) Then
                        Thread.Sleep(2000)
                        AppStartup.IsBusy = False
                        AppStartup.DateForm = New frmcsidate()
                        Dim dateResult As DialogResult = AppStartup.DateForm.ShowDialog()
                        If Not AppStartup.IsBusy Then
                            Exit Sub
                        End If
                    Else
                        inputFilePath = AppStartup.GetLicenseFilePath()
                        appFolder = Replace(inputFilePath, StringDecoder.ReadString(19507), "", 1, -1, CompareMethod.Binary)
                        AppStartup.UpdateFolder = Strings.Left(AppStartup.StatusText, Len(AppStartup.StatusText) - InStr(1, StrReverse(AppStartup.StatusText), StringDecoder.ReadString(17030), CompareMethod.Binary))
                        Thread.Sleep(2000)
                        startInfo.FileName = appFolder & StringDecoder.ReadString(64057)
                        ' The argument string joins the literal values 0, 2017 and 0, the TAN from
                        ' cell (0,1), and UpdateFolder wrapped on both sides by the same decoded
                        ' string.
                        startInfo.Arguments = 0 & StringDecoder.ReadString(29794) & 2017 & StringDecoder.ReadString(29794) & 0 & StringDecoder.ReadString(64092) & tanNumber & StringDecoder.ReadString(29794) & StringDecoder.ReadString(64054) & AppStartup.UpdateFolder & StringDecoder.ReadString(64054)
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        Process.Start(startInfo)
                        AppStartup.UpdateFolder &= StringDecoder.ReadString(15772)
                        Thread.Sleep(3000)
                        Dim toolRunning As Boolean
                        ' Each loop calls CheckUrlAvailable repeatedly with no delay until it
                        ' returns False. The first loop uses the same name as the started program,
                        ' the second a different one, so the export blocks until both report
                        ' False.
                        Do
                            toolRunning = CheckUrlAvailable(StringDecoder.ReadString(64057))
                        Loop While toolRunning
                        Dim helperRunning As Boolean
                        Do
                            helperRunning = CheckUrlAvailable(StringDecoder.ReadString(64109))
                        Loop While helperRunning
                    End If
                    ' In the Yes path UpdateFolder is finally set from targetDir plus the suffix,
                    ' replacing whatever the branches above assigned.
                    AppStartup.UpdateFolder = targetDir & StringDecoder.ReadString(15772)
                Else
                    AppStartup.UpdateFolder = ""
                End If
            Else
                AppStartup.UpdateFolder = ""
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(64134), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))
            Dim exportText As New StringBuilder()
            AppStartup.ShowWaitMessage("")
            AppStartup.WriteLog(StringDecoder.ReadString(64201), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))
            ' GetTextdata runs between a wait message and its closing. boolCreated is checked
            ' right after it, and when it is False the method exits before closing
            ' LicenseValidator.LogWriter.
            exportText.Append(GetTextdata())
            AppStartup.WriteLog(StringDecoder.ReadString(64258), StringDecoder.ReadString(61095) & AppStartup.DownloadUrl, StringDecoder.ReadString(62893))
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(StringDecoder.ReadString(64311), StringDecoder.ReadString(64384), StringDecoder.ReadString(62893))
            If Not boolCreated Then
                MsgBox(StringDecoder.ReadString(62759), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' LogWriter is closed and disposed only on the success path, before the confirmation
            ' message names the chosen file in StatusText.
            LicenseValidator.LogWriter.Close()
            LicenseValidator.LogWriter.Dispose()
            MsgBox(StringDecoder.ReadString(64409) & AppStartup.StatusText & StringDecoder.ReadString(64460), MsgBoxStyle.OkOnly)
            ' The validation handler is run again with the original sender and event arguments
            ' once the export succeeds.
            btnReValidate_Click(sender, e)
        Catch ex As Exception
            ' CloseWaitMessage is called first so that a wait message left open by a failure
            ' during import or text building does not stay on screen.
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(64384))
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
