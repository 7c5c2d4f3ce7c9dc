' Runs an external validation tool for the active workbook and loads the workbook's template when
' the form starts. RunValidationAndReport finds a settings file, picks the worksheet, and reads
' the version cell. It asks the user for the executable and the CPJ file when they cannot be
' found, then starts TFiles.exe with a quoted argument list. It then waits on timers and URL
' checks. The fields _sourceLine, _quarterText, _filePathToSend, _deducteePanText,
' _employeePanText and _folderPath carry values from the settings step to the launch step.
' Timer1_Tick loads the workbook once, and the DocumentLoaded handler refreshes the control after
' that load.
#Region "References"
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Net.Mail
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports System.Threading
Imports System.Data.SqlClient
Imports System.IO.Path
Imports System.Resources
Imports Activation
#End Region

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Global Variable"

#End Region

#Region "Convert To Text File"
    Private Sub RunValidationAndReport()
        Dim CollactedDetails As String
        Dim fso As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oFile1 As New OpenFileDialog
        Try
            ' The first three characters of the system drive root, such as "C:\", are used. The
            ' FVU folder is checked first, and the tds folder is the fallback, which is used even
            ' if it does not exist either.
            If fso.FileExists(Strings.Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory & System.IO.Path.DirectorySeparatorChar), 3) & "FVU\FVU_EXE.ini") Then
                CollactedDetails = Strings.Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory & System.IO.Path.DirectorySeparatorChar), 3) & "FVU\FVU_EXE.ini"
            Else
                CollactedDetails = Strings.Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory & System.IO.Path.DirectorySeparatorChar), 3) & "tds\FVU_EXE.ini"
            End If

            ' Only the first line of the ini file is read. If the file is missing, _sourceLine
            ' keeps whatever value it held before, so the replacements below work on that earlier
            ' value.
            Dim strm As StreamReader
            If fso.FileExists(CollactedDetails) Then
                strm = New StreamReader(CollactedDetails)
                _sourceLine = strm.ReadLine()
                strm.Close()
                strm.Dispose()
            End If

            ' The "[[FVU]]" placeholder gives two candidate paths, AMT and TAR. The version check
            ' further down decides which one is passed to the tool.
            _deducteePanText = Replace(_sourceLine, "[[FVU]]", "AMT")
            _employeePanText = Replace(_sourceLine, "[[FVU]]", "TAR")
            _folderPath = Replace(_sourceLine, StringDecoder.ReadString(90307), "")
            If Not fso.FileExists(_deducteePanText) Then
                _deducteePanText = Replace(_sourceLine, UCase("[[FVU]]"), "AMT")
                _employeePanText = Replace(_sourceLine, UCase("[[FVU]]"), "TAR")
                _folderPath = Replace(_sourceLine, StringDecoder.ReadString(90307), "")
            End If

            Dim IDoc As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document
            If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                AppStartup.DataSheet = IDoc.Worksheets("TDSC")
            Else
                AppStartup.DataSheet = IDoc.Worksheets("TDS")
            End If
            If AppStartup.DownloadUrl = "TCS" Then
                ' Cell indices are zero-based, so this reads row 31, column B. Strings.Left, as
                ' in the other branch, returns the shorter text when it has fewer than four.
                AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
                ' Read only in TCS mode, from row 32, column B.
                _exportFilePath = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString
            Else
                ' For the other modes the version is read one row higher, from row 30, column B.
                AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString, 4)
            End If
            ' StatusText is treated as the path of the validation executable. _filePathToSend
            ' starts with the same text and is replaced after the directory is derived.
            _quarterText = AppStartup.StatusText
            _filePathToSend = _quarterText

            ' This flag goes at the end of the argument string. It becomes "Yes" only when the
            ' executable exists and LicenseKey converts to True. A LicenseKey that CBool cannot
            ' convert throws, and the Catch below logs it and ends the run.
            Dim NoErrorFound As String = "No"
            If Not fso.FileExists(_quarterText) Then

                ' The suggested file name depends on the DownloadUrl mode. If the dialog is
                ' cancelled, _quarterText keeps the path that was not found.
                If AppStartup.DownloadUrl = "TCS" Then
                    oFile1.FileName = "FVU_EXE"
                ElseIf AppStartup.DownloadUrl = "OTD" Then
                    oFile1.FileName = "OTD_FVU"
                ElseIf AppStartup.DownloadUrl = "DDT" Then
                    oFile1.FileName = "DDT_FVU"
                Else
                    oFile1.FileName = "Tds_FVU"
                End If

                oFile1.Filter = "Exe Files|*.EXE"

                If oFile1.ShowDialog() = DialogResult.OK Then
                    _quarterText = oFile1.FileName
                End If
            ElseIf Not CBool(AppStartup.LicenseKey) Then
                NoErrorFound = "No"
            Else
                NoErrorFound = "Yes"
            End If

            ' If the CPJ file named in ErrorText exists, a file with the same name beside the
            ' active workbook is preferred.
            Dim MainDir As String = System.IO.Path.GetDirectoryName(AppStartup.ActiveFilePath)
            Dim FNm As String = ""
            If fso.FileExists(AppStartup.ErrorText) Then
                FNm = System.IO.Path.GetFileName(AppStartup.ErrorText)
                If fso.FileExists(MainDir & "\" & FNm) Then
                    AppStartup.ErrorText = MainDir & "\" & FNm
                End If
            End If
            ' When ErrorText names no existing file, FNm stays empty. The test then checks MainDir
            ' & "\", which is a folder and not a file, so the user is always asked for a CPJ in
            ' that case.
            If AppStartup.ErrorText = "" Or Not fso.FileExists(MainDir & "\" & FNm) Then
                oFile1.Title = "Open CPJ of Month to be validated"
                oFile1.FileName = ""
                oFile1.Filter = "CPJ Files|*.CPJ"
                AppStartup.ErrorText = ""
                If oFile1.ShowDialog() = DialogResult.OK Then
                    AppStartup.ErrorText = oFile1.FileName
                End If
                ' Cancelling the dialog leaves ErrorText empty, so the method shows a message and
                ' stops before any process is started.
                If Len(AppStartup.ErrorText) <= 0 Then
                    MsgBox("You have not selected the CPJ file!!!.", MsgBoxStyle.OkOnly)
                    Exit Sub
                Else
                    ' The chosen CPJ path is written into the sheet. TCS uses row 24, column E,
                    ' and the other modes use row 16, column F.
                    IDoc.BeginUpdate()
                    If AppStartup.DownloadUrl = "TCS" Then
                        AppStartup.DataSheet.Cells(23, 4).SetValue(AppStartup.ErrorText)
                    Else
                        AppStartup.DataSheet.Cells(15, 5).SetValue(AppStartup.ErrorText)
                    End If
                    IDoc.EndUpdate()
                End If
            End If

            Dim proc As New Diagnostics.ProcessStartInfo()
            System.Threading.Thread.Sleep(2000)
            If Len(_quarterText) > 0 Then
                ' This keeps everything before the last backslash, without the backslash itself,
                ' in lower case. For example, "C:\FVU\Tds_FVU.exe" has 18 characters and the
                ' backslash is found at position 12 of the reversed text, so Left gives the first
                ' 6 characters, "c:\fvu". With no backslash, InStr returns 0 and the whole text is
                ' kept.
                _baseFileName = LCase((Strings.Left(_quarterText, Len(_quarterText) - InStr(1, StrReverse(_quarterText), "\", CompareMethod.Binary))))
                _filePathToSend = _baseFileName & "FVUError.Txt"
            End If
            ' A missing error file is passed to the tool as an empty quoted argument.
            If Not fso.FileExists(_filePathToSend) Then
                _filePathToSend = ""
            End If
            ' The working directory is reset to the application folder before the tool is
            ' launched.
            System.IO.Directory.SetCurrentDirectory(Application.StartupPath)

            ' For example, VersionText "2020" takes this branch and passes 2017 and the AMT path,
            ' while "2009" or lower passes 2009 and the TAR path. Text that CDbl cannot parse
            ' throws and is logged by the Catch.
            If CDbl(AppStartup.VersionText) > 2009 Then
                AppStartup.WriteLog(StringDecoder.ReadString(90619) & _deducteePanText, "", "")
                proc.FileName = _folderPath & "TFiles.exe"
                proc.Arguments = CStr(0) & StringDecoder.ReadString(29794) & CStr(2017) & " " & CStr(0) & " """ & _quarterText _
                & """ """ & _filePathToSend & """ """ & AppStartup.ErrorText & """ """ & _deducteePanText _
                & StringDecoder.ReadString(90926) & NoErrorFound
                proc.WindowStyle = ProcessWindowStyle.Normal
                ' The process is not waited on. Fixed sleeps and the URL loops below take the
                ' place of waiting for it.
                Dim Exe As Process = Process.Start(proc)
            Else
                AppStartup.WriteLog(StringDecoder.ReadString(90619) & _employeePanText, "", "")
                proc.FileName = _folderPath & "TFiles.exe"
                proc.Arguments = CStr(0) & StringDecoder.ReadString(29794) & CStr(2009) & " " & CStr(0) & " """ & _quarterText _
                & """ """ & _filePathToSend & """ """ & AppStartup.ErrorText & """ """ & _employeePanText _
                & StringDecoder.ReadString(90926) & NoErrorFound
                proc.WindowStyle = ProcessWindowStyle.Normal
                Dim Exe As Process = Process.Start(proc)
            End If

            System.Threading.Thread.Sleep(10000)

            ' The buttons are re-enabled only on this path. An exception thrown earlier skips
            ' these lines.
            BtnVerifyData.Enabled = True
            btn_GenerateText.Enabled = True
            ' The UI thread stays responsive while CheckUrlAvailable returns True for each address
            ' in turn. The method does not return until both checks return False.
            Do While CheckUrlAvailable(StringDecoder.ReadString(64057))
                Application.DoEvents()
            Loop
            Do While CheckUrlAvailable(StringDecoder.ReadString(64109))
                Application.DoEvents()
            Loop
        Catch ex As Exception
            ' Every failure above, including cancelled dialogs that lead to bad paths and failed
            ' conversions, ends up only in the log.
            AppStartup.WriteLog(ex, Me.Name, "ExceltoText")
        End Try
    End Sub

    ''' <summary>
    ''' The menu item and the button both run the same validation.
    ''' </summary>
    Public Sub btnReValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValidateTextFileToolStripMenuItem.Click, btnReValidate.Click
        RunValidationAndReport()
    End Sub

#End Region

#Region "Tick Event"
    ''' <summary>
    ''' The timer switches itself off at the start, so the workbook load and the startup steps run
    ''' only once each time the timer is enabled.
    ''' </summary>
    Public Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        AppStartup.ShowWaitMessage("")
        Timer1.Enabled = False
        Me.WindowState = FormWindowState.Maximized
        pnlErrorList.Visible = False

        Dim SS As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(0)
        AppStartup.WriteLog("Loading Template Document", StringDecoder.ReadString(29042), StringDecoder.ReadString(90972))

        ' Loading raises DocumentLoaded, which runs RefreshSpreadsheet.
        SpreadsheetControl1.Document.LoadDocument(AppStartup.ActiveFilePath, DevExpress.Spreadsheet.DocumentFormat.Xlsm)
        GC.Collect()

        AppStartup.WriteLog("Loaded Template Document", StringDecoder.ReadString(29042), StringDecoder.ReadString(90972))
        TextHelper.ConfigureApplicationDefaultSettings("tds_Challan", "DROP")

        ' The flag is cleared here. Excel_Load then runs only if the flag is still False after the
        ' optional startup sequence below.
        _isExcelLoaded = False

        _isBusy = False

        _officeVersionCode = AppStartup.GetOfficeVersionCode()

        AppStartup.WriteLog("Loading List Of Validations to be performed", StringDecoder.ReadString(29042), StringDecoder.ReadString(90972))

        ' The startup sequence runs only when a CPJ path is already known.
        If AppStartup.ErrorText <> "" Then
            AppStartup.ShowWaitMessage("")
            RunStartupSequence()
        End If
        If Not _isExcelLoaded Then
            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(29251), StringDecoder.ReadString(30708))
            Excel_Load()
            AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(29251), StringDecoder.ReadString(30708))
        End If
        AppStartup.CloseWaitMessage()
        AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(51390), StringDecoder.ReadString(30708))
        AppStartup.StartUpdateDownload()
        AppStartup.CloseWaitMessage()
        AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(51390), StringDecoder.ReadString(30708))
    End Sub

#End Region

#Region "Class Object"

    Public Sub btnADP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ADPToolStripMenuItem.Click, btnADP.Click
        Try
            TDSADPFile()
        Catch ex As Exception
            AppStartup.WriteLog(ex, Me.Name, "TDSADPFile")
        End Try
    End Sub

#End Region

#Region "Pan No And Name Of Party Change"
    ''' <summary>
    ''' Closing the error list moves and resizes groupBox2 back to a fixed position and height.
    ''' </summary>
    Private Sub HideErrorListPanel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblClose.Click

        pnlErrorList.Visible = False
        groupBox2.Top = 629
        groupBox2.Height = 80

    End Sub
#End Region

#Region "Click Event"
    ''' <summary>
    ''' Choosing the challan filter resets the deductee filter to "All", so only one filter is
    ''' active at a time.
    ''' </summary>
    Private Sub SelectChallanDefaults(ByVal sender As Object, ByVal e As EventArgs) Handles cboChallanNo.Click

        rbochallanno.Checked = True
        cboDeductee.Text = "All"

    End Sub
    ''' <summary>
    ''' This mirrors the challan handler: it selects the party-name filter and resets the challan
    ''' box.
    ''' </summary>
    Private Sub SelectPartyNameDefaults(ByVal sender As Object, ByVal e As EventArgs) Handles cboDeductee.Click

        rdoNameofParty.Checked = True
        cboChallanNo.Text = StringDecoder.ReadString(32821)

    End Sub
    Private Sub SelectPanDefault(ByVal sender As Object, ByVal e As EventArgs)

        rdoPAN.Checked = True

    End Sub
    Private Sub UppercasePan(ByVal sender As Object, ByVal e As EventArgs)

        txtPAN.Text = txtPAN.Text.ToUpper

    End Sub
#End Region

#Region "Link Form"
    ''' <summary>
    ''' Each click on the form itself creates a new About form and shows it as a modal dialog.
    ''' </summary>
    Private Sub ShowAboutForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        AppStartup.AboutForm = New FormAbout()
        AppStartup.AboutForm.ShowDialog()

    End Sub
#End Region

    ''' <summary>
    ''' This runs after every document load, including the one in Timer1_Tick, and the refresh is
    ''' logged on both sides.
    ''' </summary>
    Private Sub RefreshSpreadsheet(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpreadsheetControl1.DocumentLoaded
        AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(91043), StringDecoder.ReadString(30708))
        SpreadsheetControl1.Refresh()
        AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(91043), StringDecoder.ReadString(30708))
    End Sub

End Class
