Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Windows.Forms
Imports DevExpress.Spreadsheet
Imports System.IO
Imports DevExpress.XtraSpreadsheet
Imports VB = Microsoft.VisualBasic
Imports DevExpress.XtraEditors
Imports DevExpress.Office
Imports DevExpress.Spreadsheet.Extensions
Imports System.Data
Imports System.Data.OleDb
Imports System.Object
Imports System.Runtime.InteropServices
Imports DevExpress.Spreadsheet.Functions
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Math
Imports System.Guid
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.Filtering
Imports WatiN.Core
Imports DevExpress.Data.Filtering
Imports MySql.Data.MySqlClient
Imports WatiN.Core.Constraints
Imports MySql.Data
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Function CountDeducteeRows(ByVal c2 As Double) As Double
        Dim dvAadhar As DataView = New DataView(_sourceTable)
        ' Counts rows of _sourceTable whose c2 equals the given value and whose c12 falls in a
        ' fixed text range. c12 is compared as a string, character by character, so "E124" passes
        ' because it sorts between the two bounds even though it is shorter. The count is
        ' converted with Val, so the Double result is a whole number, and 0 when nothing matches.
        dvAadhar.RowFilter = "c2='" & c2 & "' and c12 >= 'E1223' and c12 <= 'E1295'"
        Dim Countrecord As Integer = dvAadhar.Count
        Return Val(Countrecord)
    End Function
    Private Function CountDeducteeRowsSecond(ByVal c2 As Double) As Double
        Dim dvAadhar As DataView = New DataView(_sourceTable)
        ' Uses the same filter as CountDeducteeRows, so both methods return the same count for the
        ' same c2.
        dvAadhar.RowFilter = "c2='" & c2 & "' and c12 >= 'E1223' and c12 <= 'E1295'"
        Dim Countrecord As Integer = dvAadhar.Count
        Return Val(Countrecord)
    End Function

    Public Function GetTotalDeducteeWithNilRecord(ByVal ChallanSerialNo As Double) As Double
        Dim count As Double
        ' Sets the shared AppStartup.SummarySheet as a side effect, choosing the worksheet by
        ' DownloadUrl; any code that reads SummarySheet afterwards sees this choice.
        Dim wk As IWorkbook = SpreadsheetControl1.Document
        If AppStartup.DownloadUrl = "27Q" Then
            AppStartup.SummarySheet = wk.Worksheets("27Q_Annexure_II")
        Else
            AppStartup.SummarySheet = wk.Worksheets("TDS_Deposited")
        End If
        Dim salar_last As Integer = AppStartup.SummarySheet.GetDataRange.BottomRowIndex

        If AppStartup.DownloadUrl = "24Q" Then
        ElseIf AppStartup.DownloadUrl = "27Q" Then
        End If
        ' The result is the number of _sourceTable rows whose C2 equals ChallanSerialNo, found by
        ' a LINQ count and not by the sheet. Field(Of Double) throws when C2 holds DBNull, and the
        ' equality test is exact, so 3.0 matches but 3.0001 does not.
        count = Val((From row In _sourceTable
                    Where row.Field(Of Double)("C2") = ChallanSerialNo Select row).Count)
        Return count
    End Function
    Public Function CountofGrossIncomeForC4() As Double
        Dim count As Double = 0
        Dim drCount() As Data.DataRow = Nothing
        ' Counts _resultTable rows with Scheme_Code 'C4' and returns 0 when there are none.
        ' CreateBatchHeader writes this count for one type and export path.
        drCount = _resultTable.Select("Scheme_Code='C4'")
        If drCount.Count > 0 Then
            count = drCount.Count
        End If
        Return count
    End Function
    Public Function CountofGrossIncomeForC5() As Double
        ' Always 0, so the count field that CreateBatchHeader fills from this method is always
        ' written as "0".
        Return 0
    End Function
    Private Function GetGrossIncomeSum() As Double
        ' Compute sums Amount over the rows with Scheme_Code 'C4' and yields DBNull when no row
        ' matches. The value then passes through ToSafeString and Val, and Val turns text that
        ' does not start with a number into 0.
        Return Val(LicenseValidator.ToSafeString(_resultTable.Compute("SUM(Amount)", "Scheme_Code='C4'")))
    End Function
    Private Function GetGrossIncomeTotal() As Double
        ' Uses the same expression as GetGrossIncomeSum, so both return the same total.
        Return Val(LicenseValidator.ToSafeString(_resultTable.Compute("SUM(Amount)", "Scheme_Code='C4'")))
    End Function
    Public Function TotalChallanDepositAmount() As Double
        Dim total As Double = 0
        Dim colIndex As Integer = 0
        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets("Challan_Details")
        ' Stores the last data row index of Challan_Details in the shared AppStartup.TaxRate,
        ' which also serves as the loop bound below.
        AppStartup.TaxRate = AppStartup.ReportSheet.GetDataRange.BottomRowIndex
        If AppStartup.DownloadUrl = "24Q" Then
            colIndex = 7
        Else
            colIndex = 8
        End If
        ' Cells are zero-based, so the sum starts at sheet row 4 and reads column H (index 7) for
        ' 24Q and column I (index 8) otherwise. For example, a bottom index of 5 adds rows 4 to 6.
        ' A blank cell gives Val 0.
        For i As Integer = 3 To CInt(AppStartup.TaxRate)
            total += Val(AppStartup.ReportSheet.Cells(i, colIndex).DisplayText)
        Next
        Return total
    End Function
    Public Function PreAddZero(ByVal str As String, ByVal num As Integer) As String
        Dim result As String
        Dim i As Integer
        Dim zeros As String = ""
        ' Removes every space, then left-pads the text with zeros up to num characters. For
        ' example, "12 3" with num 5 becomes "00123". Longer text is returned whole and is not
        ' cut, and a num of 0 or less leaves the text unchanged.
        str = Trim(Replace(str, " ", ""))
        If Len(str) < num Then
            For i = 1 To num - Len(str)
                zeros &= "0"
            Next
            result = zeros & str
        Else
            result = str
        End If
        Return result
    End Function
    Private Function CheckUrlAvailable(ByVal url As String) As Boolean
        ' Runs a WMI Win32_PingStatus query through late binding. With On Error Resume Next, any
        ' failure leaves the result False, since that is the function's default value.
        On Error Resume Next
        Dim query As String = "SELECT * FROM Win32_PingStatus WHERE Address = '" & url & "'"
        Dim wmiService As Object = GetObject("winmgmts:")
        Dim pingResult As Object = wmiService.ExecQuery(query)
        CheckUrlAvailable = False
        For Each pingReply As Object In pingResult
            Dim statusCode As Object = pingReply.StatusCode
            ' The result is True when any reply reports StatusCode 0. A reply with no numeric
            ' status is skipped.
            If IsNumeric(statusCode) Then
                If CLng(statusCode) = 0 Then
                    CheckUrlAvailable = True
                End If
            End If
        Next
    End Function
    Private Sub PrepareTempFolder()
        _updateServerUrl = "https://updates.example/tds/"
        Dim serverFile As String = Nothing
        Dim localFile As String = Nothing
        serverFile = _updateServerUrl & "Web-eTDS.xml"
        Try
            ' Recreates the downloadfile folder empty under the startup path. Errors from the
            ' delete or the create are swallowed, so the download below still runs.
            If Directory.Exists(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile") Then
                Try
                    Dim oldFolder As DirectoryInfo = New DirectoryInfo(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile")
                    oldFolder.Delete(True)
                    Dim di As DirectoryInfo = Directory.CreateDirectory(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile")
                Catch ex As Exception
                End Try
            Else
                Try
                    Dim di As DirectoryInfo = Directory.CreateDirectory(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile")
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
        ' The remote version file is saved locally as Web-eTSC.xml, which is the path
        ' CheckForUpdate loads as its version source.
        localFile = System.Windows.Forms.Application.StartupPath & "\" & "Web-eTSC.xml"
        DownloadFile(serverFile, localFile)
    End Sub

    Private Sub CheckForUpdate()
        ' BackUpFolder is used here as a file path: it is loaded as XML, copied to and started as
        ' a process.
        Dim myBackupPath As String = System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder"
        Dim versionPath As String = System.Windows.Forms.Application.StartupPath & "\" & "Web-eTSC.xml"
        If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "Web-eTDS.xml") = False Then
            versionPath = System.Windows.Forms.Application.StartupPath & "\" & "Web-eTSC.xml"
        End If
        Dim doc As New XmlDocument
        ' A null XmlResolver stops the loader from resolving external DTDs and entities.
        doc.XmlResolver = Nothing
        Dim doc2 As New XmlDocument
        doc2.XmlResolver = Nothing
        Try
            doc.Load(versionPath)
        Catch ex As Exception
            ' If the version file cannot be loaded, the Web-eTDS.txt marker is removed and the
            ' method returns without checking for an update.
            If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "Web-eTDS.txt") Then
                File.Delete(System.Windows.Forms.Application.StartupPath & "\" & "Web-eTDS.txt")
            End If
            Exit Sub
        End Try
        Try
            If System.IO.File.Exists(myBackupPath) Then
                doc2.Load(myBackupPath)
            End If
        Catch ex As Exception
            If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "Web-eTDS.txt") Then
                File.Delete(System.Windows.Forms.Application.StartupPath & "\" & "Web-eTDS.txt")
            End If
            Exit Sub
        End Try
        ' Double.Parse reads the first version element and throws when it is missing or not
        ' numeric under the current culture. DownloadedVersion keeps its earlier value when there
        ' is no backup file.
        AppStartup.CurrentVersion = Double.Parse(doc.GetElementsByTagName("version")(0).InnerText)
        If System.IO.File.Exists(myBackupPath) Then
            AppStartup.DownloadedVersion = Double.Parse(doc2.GetElementsByTagName("version")(0).InnerText)
        End If
        ' IsUpdateRequired is only ever set to True here, never back to False, so a True value set
        ' before this call stays.
        If AppStartup.CurrentVersion > AppStartup.DownloadedVersion Then
            AppStartup.IsUpdateRequired = True
        End If
        AppStartup.PreviousVersion = AppStartup.RemoteVersion
        If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile\Web-eTDS.xml") Then
            ' The old file is deleted first because File.Copy without overwrite throws when the
            ' destination already exists.
            If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder") Then
                File.Delete(System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder")
            End If
            File.Copy(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile\Web-eTDS.xml", System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder")
            File.Delete(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile\Web-eTDS.xml")
        End If
        If AppStartup.IsUpdateRequired Then
            If MessageBox.Show("Do you want to Update the Software ?", "Web-e-TDS Updation", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                ' Creating and closing the writer leaves an empty Web-eTDS.txt marker, truncating
                ' any existing one.
                AppStartup.LogWriter = New System.IO.StreamWriter(System.Windows.Forms.Application.StartupPath & "\" & "Web-eTDS.txt", False)
                AppStartup.LogWriter.Close()
                AppStartup.LogWriter = Nothing
                Dim Archievepath_Excel As String = System.IO.Path.GetDirectoryName(AppStartup.ActiveFilePath)
                Dim Archievefilename As String = System.IO.Path.GetFileName(AppStartup.ActiveFilePath)
                Dim Archievefilenameonly As String = System.IO.Path.GetFileNameWithoutExtension(AppStartup.ActiveFilePath)
                Dim FileObj As New Scripting.FileSystemObject
                If FileObj.FolderExists(Archievepath_Excel & "\UpdateExeArchieve") = False Then
                    FileObj.CreateFolder(Archievepath_Excel & "\UpdateExeArchieve")
                End If
                ' The first archive copy keeps its name. When exactly one archived file exists,
                ' the copy is named with a 1 suffix.
                If Not FileObj.FileExists(Archievepath_Excel & "\UpdateExeArchieve\" & Archievefilename) Then
                    File.Copy(AppStartup.ActiveFilePath, Archievepath_Excel & "\UpdateExeArchieve\" & Archievefilename)
                ElseIf Directory.GetFiles(Archievepath_Excel & "\UpdateExeArchieve").Count > 0 Then
                    If Directory.GetFiles(Archievepath_Excel & "\UpdateExeArchieve").Count = 1 Then
                        File.Copy(AppStartup.ActiveFilePath, Archievepath_Excel & "\UpdateExeArchieve\" & Archievefilenameonly & "1.xlsx")
                    Else
                        Dim i As Integer = 0
                        Dim d As DirectoryInfo = New DirectoryInfo(Archievepath_Excel & "\UpdateExeArchieve")
                        Dim files As FileInfo() = d.GetFiles()
                        Dim find As Boolean = False
                        ' Tries the suffixes 1 to N, where N is the number of files in the folder,
                        ' and uses the first one that is free. For example, with 3 files the code
                        ' tries name1, name2 and name3, and if all three exist it writes
                        ' name4.xlsx.
                        For Each archivedFile As FileInfo In files
                            i += 1
                            If Not FileObj.FileExists(Archievepath_Excel & "\UpdateExeArchieve\" & Archievefilenameonly & i & ".xlsx") Then
                                File.Copy(AppStartup.ActiveFilePath, Archievepath_Excel & "\UpdateExeArchieve\" & Archievefilenameonly & i & ".xlsx")
                                find = True
                                Exit For
                            End If
                        Next
                        If find = False Then
                            File.Copy(AppStartup.ActiveFilePath, Archievepath_Excel & "\UpdateExeArchieve\" & Archievefilenameonly & i + 1 & ".xlsx")
                            find = True
                        End If
                    End If
                End If
                If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile\Web-eTDS.xml") Then
                    If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder") Then
                        File.Delete(System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder")
                    End If
                    File.Copy(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile\Web-eTDS.xml", System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder")
                    File.Delete(System.Windows.Forms.Application.StartupPath & "\" & "downloadfile\Web-eTDS.xml")
                End If
                If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder") Then
                    ' Every process named Web-e-TDS is killed, the marker file is made to exist,
                    ' and the BackUpFolder file is started as a process before this application
                    ' exits.
                    For Each P As Process In System.Diagnostics.Process.GetProcessesByName("Web-e-TDS")
                        P.Kill()
                    Next
                    If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\" & "Web-eTDS.txt") = False Then
                        System.IO.File.Create(System.Windows.Forms.Application.StartupPath & "\" & "Web-eTDS.txt").Close()
                    End If
                    System.Diagnostics.Process.Start(System.Windows.Forms.Application.StartupPath & "\" & "BackUpFolder")
                    System.Windows.Forms.Application.Exit()
                End If
                ' _isBusy2 records the user's answer: True when the update was accepted, False
                ' when it was declined.
                _isBusy2 = True
            Else
                _isBusy2 = False
            End If
        End If
        AppStartup.CloseWaitMessage()
    End Sub


    Private Sub DownloadFile(ByVal url As String, ByVal cFile As String)
        Dim cWebGet As New CNetGet
        ' A URL containing the fixed marker is fetched over the network through CNetGet. Any other
        ' value is treated as a file path and copied with overwrite, and copy errors are ignored.
        If url.ToLower.Contains("eufaedu") Then
            _isFileSaved = False
            Dim sAddress As String = ""
            Dim nPort As Integer = 0
            Dim sUserId As String = ""
            Dim sPassword As String = ""
            Try
                Dim pLAN As New BrasatiaDownload.Ext.Protocols.ProxyLAN
                Call ReadConfigFile(System.Windows.Forms.Application.StartupPath, sAddress, nPort, sUserId, sPassword)
                ' The proxy is set only when both an address and a positive port are read from the
                ' config file. Otherwise it is reset, and errors while reading the config are
                ' swallowed.
                If (sAddress.Length > 0 And nPort > 0) Then
                    Call AppStartup.WriteLog("Web-e-TDS", Me.Name, "Proxy informaiton IP=" + sAddress.ToString + " , Port=" + nPort.ToString + ",Username=" + sUserId)
                    pLAN.setProxy(sAddress, nPort, sUserId, sPassword)
                Else
                    pLAN.ResetProxy()
                End If
            Catch ex As Exception
            End Try
            ' This turns off the Expect: 100-continue header for every later request in the
            ' process, not only this download.
            System.Net.ServicePointManager.Expect100Continue = False
            Try
                Call AppStartup.ShowWaitMessage("Read URL Started :")
                Call cWebGet.Init()
                Call cWebGet.ReadUrl(url, cFile)
                Call AppStartup.CloseWaitMessage()
            Catch ex As Exception
                ' A failed read closes the wait message and is logged. No exception reaches the
                ' caller, which cannot tell whether cFile was written.
                Call AppStartup.CloseWaitMessage()
                Call AppStartup.WriteLog("Web-e-TDS", Me.Name, "Read URL failed: " + ex.Message)
            End Try
        Else
            Try
                File.Copy(url, cFile, True)
            Catch ex As Exception
            End Try
        End If
    End Sub
End Class
