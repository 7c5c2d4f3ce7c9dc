' Reads a path line from a .dat file at the system drive root and derives two executable paths and
' a folder from it by text replacement. It then picks a worksheet in SpreadsheetControl1 from
' AppStartup.DownloadUrl, reads a four-character version from a sheet cell, and asks the user for
' an Excel file whose path it writes back into the sheet. Depending on whether that version is
' above 2009, it launches one of the two executables. It then polls for that program's window and
' brings it to the front. Finally it starts Timer2 and enables the verify and text buttons.
Option Strict Off
Imports System.IO
Imports System.Threading
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub RunVerificationWorkflow()
        Dim hwnd As IntPtr
        Dim filename As String
        Dim FileObj As New Scripting.FileSystemObject
        Dim Opfiledlg As New OpenFileDialog
        Try
            ' The first three characters of the root form the drive prefix, so a system directory
            ' of C:\Windows\System32 gives C:\ActivationSimple7.dat, with the Reports file as
            ' fallback.
            If FileObj.FileExists(Strings.Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 3) & "ActivationSimple7.dat") = True Then
                filename = Strings.Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 3) & "ActivationSimple7.dat"
            Else
                filename = Strings.Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 3) & "ActivationSimpleReports7.dat"
            End If
            Dim r As StreamReader
            If FileObj.FileExists(filename) = True Then
                r = New StreamReader(filename)
                ' Only the first line is read; if neither file exists, _sourceLine keeps whatever
                ' value it already had.
                _sourceLine = r.ReadLine
                r.Close()
                r.Dispose()
            End If
            ' Replace compares case-sensitively by default, so a line containing FILL is not
            ' matched here, which is why the uppercase retry below exists.
            _deducteePanText = Replace(_sourceLine, "Fill", "filely")
            _employeePanText = Replace(_sourceLine, "Fill", "EST3940")
            _folderPath = Replace(_sourceLine, "Estpath.dat", "")


            If FileObj.FileExists(_deducteePanText) = False Then
                _deducteePanText = Replace(_sourceLine, UCase("Fill"), "filely")
                _employeePanText = Replace(_sourceLine, UCase("Fill"), "EST3940")
                _folderPath = Replace(_sourceLine, "Estpath.dat", "")
            End If
            Dim workbook As IWorkbook = Me.SpreadsheetControl1.Document


            ' Worksheets(name) throws if the sheet is missing, which ends the whole workflow in
            ' the outer Catch.
            If AppStartup.DownloadUrl = "N" Then
                AppStartup.DataSheet = workbook.Worksheets("Page 1 of 6")
            Else
                AppStartup.DataSheet = workbook.Worksheets("2094MF")
            End If


            ' Cells indices are zero-based, so (30, 1) is B31. Strings.Left in both branches
            ' takes at most four characters and does not throw on shorter text.
            If AppStartup.DownloadUrl = "2019" Then
                AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
                ' Only the 2019 layout reads B32 into _exportFilePath.
                _exportFilePath = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
            Else
                AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
            End If
            _quarterText = AppStartup.StatusText
            _filePathToSend = _quarterText
            ' When no file exists at StatusText, the dialog is pre-filled with a year-specific
            ' default name, and the chosen path replaces _quarterText.
            If FileObj.FileExists(_quarterText) = False Then
                If AppStartup.DownloadUrl = "2019" Then
                    Opfiledlg.FileName = "26Q19.XLS"
                ElseIf AppStartup.DownloadUrl = "2020" Then
                    Opfiledlg.FileName = "26Q20.xlsx"
                ElseIf AppStartup.DownloadUrl = "2021" Then
                    Opfiledlg.FileName = "26Q21.xlsx"
                Else
                    Opfiledlg.FileName = "26QFORM.xls"
                End If

                Opfiledlg.Filter = "Excel Workbooks (*.xls)|*.xls"
                If Opfiledlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    _quarterText = Opfiledlg.FileName
                End If
            Else
                Dim boolPathExist As Boolean
                boolPathExist = CBool(AppStartup.LicenseKey)
            End If
            ' With an empty ErrorText this second dialog always overwrites _quarterText;
            ' cancelling leaves it empty and the routine exits after the message.
            If AppStartup.ErrorText = "" Then
                Opfiledlg.Title = "Open Solvency Excel File"
                Opfiledlg.FileName = ""
                Opfiledlg.Filter = "Excel Workbooks (*.xls)|*.xls"
                _quarterText = ""
                If Opfiledlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    _quarterText = Opfiledlg.FileName
                End If
                If (Len(_quarterText) <= 0) Then
                    MsgBox(StringDecoder.ReadString(90546), MsgBoxStyle.OkOnly, Nothing)
                    Exit Sub

                End If
                workbook.BeginUpdate()

                If AppStartup.DownloadUrl = "2019" Then
                    ' Zero-based indices: (23, 4) is E24 for 2019 and (15, 5) is F16 otherwise.
                    AppStartup.DataSheet.Cells(23, 4).SetValue(_quarterText)
                Else
                    AppStartup.DataSheet.Cells(15, 5).SetValue(_quarterText)
                End If
                workbook.EndUpdate()
            End If

            Dim StartInfo As New ProcessStartInfo
            System.Threading.Thread.Sleep(2000)

            If Len(_quarterText) > 0 Then
                ' InStr on the reversed path finds the last separator counted from the end, so a
                ' 20-character path with the separator 4th from the end keeps 16 lowercased
                ' characters; if none is found InStr returns 0 and the whole path is kept.
                _baseFileName = LCase(Strings.Left(_quarterText, Len(_quarterText) - InStr(1, StrReverse(_quarterText), StringDecoder.ReadString(17030))))
                _filePathToSend = _baseFileName + StringDecoder.ReadString(15772)
            End If

            ' Makes relative paths used after this point resolve against the application's own
            ' folder.
            System.IO.Directory.SetCurrentDirectory(Application.StartupPath)

            ' CDbl throws on non-numeric text such as an empty cell; version 2010 launches the
            ' filely path, 2009 the EST3940 path.
            If CDbl(AppStartup.VersionText) > 2009 Then
                AppStartup.WriteLog(StringDecoder.ReadString(90619) + _deducteePanText, "", "")
                StartInfo.FileName = _deducteePanText
                StartInfo.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(StartInfo)
            Else
                StartInfo.FileName = _employeePanText
                StartInfo.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(StartInfo)
            End If

            Thread.Sleep(CInt(GetDelayTimeFromFile()))

            Try
                ' Repeats every two seconds until the expected window title is found.
                While hwnd = IntPtr.Zero

                    If CDbl(AppStartup.VersionText) > 2009 Then
                        hwnd = FindWindow(vbNullString, StringDecoder.ReadString(90640))
                        If (Val(hwnd) > 0) Then
                            Dim ab As Long
                            ' Command 1 is the Win32 show-normal value, restoring the window
                            ' before it is made foreground.
                            ab = AppStartup.ShowWindow(CInt(hwnd), 1)
                            Dim b As Boolean
                            b = SetForegroundWindow(hwnd)
                            Exit While
                        End If
                    Else
                        hwnd = FindWindow(vbNullString, StringDecoder.ReadString(90731))
                        If Val(hwnd) > 0 Then
                            Dim result As Long
                            result = AppStartup.ShowWindow(CInt(hwnd), 1)
                            Dim boolRes As Boolean
                            boolRes = SetForegroundWindow(hwnd)
                            Exit While
                        End If

                    End If
                    System.Threading.Thread.Sleep(2000)

                End While

            Catch ex As Exception

                ' Launch or window errors are only logged, so the timer and buttons below are
                ' still enabled.
                AppStartup.WriteLog(ex, "EstDwnld", "Error in launching Flaxiprojectq")   'just log not handle error message

            End Try


            ' These sleeps block the calling thread; afterwards Timer2 ticks every 2.5 seconds.
            System.Threading.Thread.Sleep(10000)
            Timer2.Interval = 2500
            Timer2.Enabled = True
            BtnVerifyData.Enabled = True
            btn_GenerateText.Enabled = True


        Catch ex As Exception
            ' Any failure outside the inner Try lands here and leaves the buttons and timer
            ' unchanged.
            AppStartup.WriteLog(ex, Me.Name, "PortalOpen")
        End Try

    End Sub
End Class
