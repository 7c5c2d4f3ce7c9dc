' Validates the workbook loaded in the form's spreadsheet control, reads a four-character year
' from one of its sheets, and then launches an external Designer.exe with a comma-separated
' argument string. Before anything else it requires two files to exist: a workbook path derived
' from the license file path, and the path held in AppStartup.StatusText. Along the way it writes
' shared state: AppStartup.DataSheet, AppStartup.VersionText and LicenseValidator.ProxyPassword.
' Later steps read that state, so the order of steps matters. The fifth argument comes from the
' first line of the first .ini file found in a fixed search list, or is "0" when none is found.
Imports ExcelTestVB.Form_Main
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Forms
Imports System.Threading
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs as one linear sequence of checks, and each failed check shows a message box and exits.
    ''' DataSheet must be assigned before VersionText is read from it, and VersionText must be set
    ''' before the year test. The launch happens only when the year is 2013 or later and the mapping
    ''' test at the outer If finds its file absent.
    ''' </summary>
    Public Sub TDSADPFile()
        Dim fso As New Scripting.FileSystemObject
        Dim strDataFilePath As String
        Dim strExcelWorkBookName As String
        Dim strFilePath As String
        Dim strbankCode As String
        ' Starts at "0" so that paths that skip the .ini lookup still pass "0" as the fifth
        ' argument. One example is a computer-name mismatch in the bank branch.
        Dim strMissingChallan As String = "0"
        ' strDataFilePath first holds the license file path. It serves as the base for the
        ' workbook name, for the license readers and as a prefix for the .ini names. It is
        ' reassigned before the launch.
        strDataFilePath = AppStartup.GetLicenseFilePath()
        ' Replace only inserts the workbook name where the path contains ChrW(8234). Without that
        ' character the string is returned unchanged, and the existence test below checks the
        ' license path itself.
        strExcelWorkBookName = Replace(strDataFilePath, ChrW(8234), "\TDS Online Return Status.xlsx")
        If Not fso.FileExists(strExcelWorkBookName) Then
            MsgBox("TDS mapping not found. Please download new version")
            Exit Sub
        End If
        ' The workbook is whatever document is currently loaded in SpreadsheetControl1. No file is
        ' opened here.
        Dim CurrentWorkBook1 As IWorkbook = SpreadsheetControl1.Document
        ' The sheet name depends only on whether DownloadUrl equals "YES". Both "NO" and any other
        ' value select "Sheet 1", though they read the year from different rows below.
        If AppStartup.DownloadUrl = "YES" Then
            AppStartup.DataSheet = CurrentWorkBook1.Worksheets("FORM TRACES")
        Else
            AppStartup.DataSheet = CurrentWorkBook1.Worksheets("Sheet 1")
        End If
        Dim stritdmapping As String


        ' This path is checked for existence here. Later it is also passed unchanged as the sixth
        ' argument field.
        stritdmapping = AppStartup.StatusText
        If Not fso.FileExists(stritdmapping) Then
            Dim ret As MsgBoxResult = MsgBox("TDS mapping not found. Please download new version")
            Exit Sub
        End If
        ' The year cell moves with the sheet layout. DevExpress cell indexes are zero-based,
        ' so Cells(30, 1) is B31, Cells(29, 1) is B30 and Cells(28, 1) is B29. The first four
        ' characters are taken, or fewer when the text is shorter. For example, "2014-15"
        ' gives "2014".
        If AppStartup.DownloadUrl = "YES" Then
            AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
        ElseIf AppStartup.DownloadUrl = "NO" Then
            AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString, 4)
        Else
            ' This branch covers every DownloadUrl value other than "YES" and "NO", including an
            ' empty one.
            AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(28, 1).DisplayText.ToString, 4)
        End If
        ' The whole launch path runs only when the name built from stritdmapping does not exist.
        ' If that file is present, the sub ends silently, with no message and no launch.
        If Not fso.FileExists(Replace(stritdmapping, ChrW(17431), "IT Dept Mapping 2014-15")) Then
            ' Blocks the UI thread for three seconds. The form does not repaint during the pause.
            Thread.Sleep(3000)
            ' Val reads leading digits only. "2014" gives 2014 and passes, "2012" gives 2012 and
            ' is rejected. An empty or non-numeric year gives 0 and is also rejected.
            If Val(AppStartup.VersionText) < 2013 Then
                Dim ret As MsgBoxResult = MsgBox("ADP works only with accounts created in 2013-2014 and later year data")
                Exit Sub
            Else
                ' ProxyPassword is a shared field on LicenseValidator. It holds the first line of
                ' the license file and picks which of the three lookup branches below runs.
                LicenseValidator.ProxyPassword = LicenseValidator.ReadFirstLine(strDataFilePath)
                ' When the first line is blank or only spaces, the value comes from
                ' ReadSelectedLine instead, using the given prompt text and the same license path.
                If Len(Trim(LicenseValidator.ProxyPassword)) <= 0 Then
                    LicenseValidator.ProxyPassword = LicenseValidator.ReadSelectedLine("OrgCode not updated ", strDataFilePath)
                End If
                ' The first branch runs only when the value equals the fixed bank name exactly.
                ' Otherwise control falls to the IsBusy test and then to the plain license-path
                ' lookup.
                If LicenseValidator.ProxyPassword = "FENRANIX BANK" Then
                    ' The bank code read from the XML tag is compared with the machine name a few
                    ' lines down.
                    strbankCode = LicenseValidator.ReadXmlTagWithErrorPrompt(strDataFilePath)
                    Dim blnBankTrue As Boolean = RowCounter.chkoffice1(strbankCode, "FENRANIX_BANK", strDataFilePath)
                    ' When this flag is not set, the user sees the template message and the sub
                    ' exits with no launch. When it is set, the launch proceeds even if the lookup
                    ' below is skipped.
                    If LicenseChecks.IsSingleFlagSet() Then
                        ' UCase on both sides makes the comparison ignore case, so "pc01" matches
                        ' "PC01". On a mismatch no .ini file is read, and strMissingChallan stays
                        ' "0".
                        If UCase(MyHost.Computer.Name) = UCase(strbankCode) Then
                            ' The license path has ChrW(8234) removed and the string from
                            ' StringDecoder appended. When that file exists, the search covers a
                            ' Data files folder first and then the license-prefixed names.
                            ' Otherwise only the license-prefixed names are tried.
                            If File.Exists(Replace(strDataFilePath, ChrW(8234), "") & StringDecoder.ReadString(77162)) Then
                                ' The folder comes from an XML tag in the license file. The
                                ' trailing backslash lets the .ini names be appended directly.
                                strFilePath = LicenseValidator.ReadXmlTagFromFile(strDataFilePath) & "\Data files\"
                                ' Precedence is fixed: the first existing file wins and later
                                ' names are never checked. Nine names are tried under the Data
                                ' files folder, then eleven names with the license path as a
                                ' prefix.
                                If fso.FileExists(strFilePath & "ADP Config.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "ADP Config.ini")
                                    ' Only the first line is read. An empty file makes ReadLine
                                    ' return Nothing, which the later string concatenation turns
                                    ' into an empty fifth field.
                                    strMissingChallan = textstream.ReadLine()
                                    ' The reader is closed right after the single read, so the
                                    ' file is not held open while Designer.exe runs.
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strFilePath & "DRCR_Config.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "DRCR_Config.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strFilePath & "Control Registration.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "Control Registration.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strFilePath & "Form24G.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "Form24G.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strFilePath & "form26QFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "form26QFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strFilePath & "form27QFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "form27QFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strFilePath & "Form27EQFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "Form27EQFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strFilePath & "form24QFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "form24QFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strFilePath & "Form26EQFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strFilePath & "Form26EQFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "ADP Config.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "ADP Config.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "DRCR_Config.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "DRCR_Config.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "Control Registration.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "Control Registration.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "Form24G.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "Form24G.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "form26QFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "form26QFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "form27QFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "form27QFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "Form27EQFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "Form27EQFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "form24QFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "form24QFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "Form26EQFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "Form26EQFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "form26CFileCopy.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "form26CFileCopy.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                ElseIf fso.FileExists(strDataFilePath & "Form from DeductorRequest.ini") Then
                                    Dim textstream As New StreamReader(strDataFilePath & "Form from DeductorRequest.ini")
                                    strMissingChallan = textstream.ReadLine()
                                    textstream.Close()
                                    textstream.Dispose()
                                Else
                                    ' No candidate exists, so the fifth argument is "0".
                                    strMissingChallan = "0"
                                End If
                            ElseIf fso.FileExists(strDataFilePath & "ADP Config.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "ADP Config.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "DRCR_Config.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "DRCR_Config.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "Control Registration.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "Control Registration.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "Form24G.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "Form24G.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "form26QFileCopy.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "form26QFileCopy.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "form27QFileCopy.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "form27QFileCopy.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "Form27EQFileCopy.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "Form27EQFileCopy.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "form24QFileCopy.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "form24QFileCopy.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "Form26EQFileCopy.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "Form26EQFileCopy.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "form26CFileCopy.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "form26CFileCopy.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            ElseIf fso.FileExists(strDataFilePath & "Form from DeductorRequest.ini") Then
                                Dim textstream As New StreamReader(strDataFilePath & "Form from DeductorRequest.ini")
                                strMissingChallan = textstream.ReadLine()
                                textstream.Close()
                                textstream.Dispose()
                            Else
                                strMissingChallan = "0"
                            End If
                        End If
                    Else
                        ' Reached when the bank name matched but the flag test failed. This is the
                        ' only exit inside the bank branch, so every other path through it reaches
                        ' the launch.
                        Dim ret As MsgBoxResult = MsgBox("Template available only for FENRANIX BANK")
                        Exit Sub
                    End If
                ElseIf LicenseValidator.IsBusy Then
                    ' This is the same existence test as in the bank branch, made through
                    ' FileSystemObject instead of File.Exists.
                    If fso.FileExists(Replace(strDataFilePath, ChrW(8234), "") & StringDecoder.ReadString(77162)) Then
                        strFilePath = LicenseValidator.ReadXmlTagFromFile(strDataFilePath) & "\Data files\"
                    Else
                        ' Takes the system drive and builds a fixed folder under it. For example,
                        ' "C:\Windows\system32" gives root "C:\", Left keeps "C:", and the result
                        ' is "C:\Return Prepare utility\".
                        strFilePath = Strings.Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 2) & "\Return Prepare utility\"
                    End If
                    ' Eleven names are tried under the chosen folder, in the same order as the
                    ' license-prefixed lists, and the first existing one supplies the line.
                    If fso.FileExists(strFilePath & "ADP Config.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "ADP Config.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "DRCR_Config.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "DRCR_Config.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "Control Registration.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "Control Registration.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "Form24G.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "Form24G.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "form26QFileCopy.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "form26QFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "form27QFileCopy.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "form27QFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "Form27EQFileCopy.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "Form27EQFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "form24QFileCopy.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "form24QFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "Form26EQFileCopy.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "Form26EQFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "form26CFileCopy.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "form26CFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strFilePath & "Form from DeductorRequest.ini") Then
                        Dim textstream As New StreamReader(strFilePath & "Form from DeductorRequest.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    Else
                        strMissingChallan = "0"
                    End If
                Else
                    ' This is the default branch when neither the bank name nor IsBusy applies. It
                    ' uses the eleven names prefixed directly with the license path.
                    If fso.FileExists(strDataFilePath & "ADP Config.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "ADP Config.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "DRCR_Config.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "DRCR_Config.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "Control Registration.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "Control Registration.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "Form24G.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "Form24G.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "form26QFileCopy.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "form26QFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "form27QFileCopy.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "form27QFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "Form27EQFileCopy.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "Form27EQFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "form24QFileCopy.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "form24QFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "Form26EQFileCopy.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "Form26EQFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "form26CFileCopy.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "form26CFileCopy.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    ElseIf fso.FileExists(strDataFilePath & "Form from DeductorRequest.ini") Then
                        Dim textstream As New StreamReader(strDataFilePath & "Form from DeductorRequest.ini")
                        strMissingChallan = textstream.ReadLine()
                        textstream.Close()
                        textstream.Dispose()
                    Else
                        strMissingChallan = "0"
                    End If
                End If

                ' From here on, strDataFilePath no longer holds the license path. It holds the
                ' workbook folder with ChrW(19507) removed, ending in a backslash. That value is
                ' the prefix for Designer.exe and the seventh argument field.
                strDataFilePath = Replace(Path.GetDirectoryName(strExcelWorkBookName), ChrW(19507), "") & "\"
                Dim pinfo As New ProcessStartInfo()
                ' Waits six seconds on the UI thread. DoEvents then processes the window messages
                ' queued during the wait before the external process starts.
                System.Threading.Thread.Sleep(6000)
                Application.DoEvents()
                ' Designer.exe is expected in the same folder as the workbook. Process.Start
                ' raises an exception if the file cannot be started.
                pinfo.FileName = strDataFilePath & "Designer.exe"
                ' The receiver gets eight comma-separated fields: 0, 2017, 0, 0, the .ini line,
                ' the mapping path, the workbook folder and 0. For example, a line "5" gives
                ' "0,2017,0,0,5,<mapping>,D:\App\,0". No quoting is applied, so a comma inside any
                ' value adds fields and shifts the later positions.
                pinfo.Arguments = CStr(0) & "," & CStr(2017) & "," & CStr(0) & "," & CStr(0) & "," & strMissingChallan & "," & stritdmapping & "," & strDataFilePath & ",0"
                pinfo.WindowStyle = ProcessWindowStyle.Normal
                ' The sub starts Designer.exe and returns at once. It does not wait for the
                ' process to exit or read its result.
                Dim pProcess As Process = System.Diagnostics.Process.Start(pinfo)
            End If
        End If
    End Sub

End Class
