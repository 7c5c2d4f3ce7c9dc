Imports ExcelTestVB
Imports DevExpress.Spreadsheet
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Xml

Namespace Global.Activation
''' <summary>
''' Module-level state for the application. Forms, worksheets, workbooks, flags and version numbers
''' are public fields that the methods below and other code read and write, so their values depend
''' on which methods have already run.
''' </summary>
Module AppStartup
    Public BatchItems As RowCounter.Record()
    Public BatchRows As RowCounter.Record()
    Public BatchGroups As RowCounter.Record()
    Public BatchLines As RowCounter.Record()
    Public TaxSections As RowCounter.SheetRow()
    Public ReceiptSections As RowCounter.SheetRow()
    Public IsReady As Boolean
    Public ExchangeRate As Double
    Public ActiveWorkItem As RowCounter.HeaderRecord
    Public ActiveSheet3 As RowCounter.HeaderRecord
    Public VideoForm As ExcelTestVB.FrmVideo
    Public DownloadVideoForm As ExcelTestVB.Frm_DownloadVideo
    Public FileMergerForm As ExcelTestVB.FrmFileMerger
    Public IsBusy As Boolean
    Public CurrentFolder As String
    Public DateForm As ExcelTestVB.frmcsidate
    Public AuditSections As RowCounter.SheetRow()
    Public AuditItems As RowCounter.Record()
    Public LastMessage As String
    Public SummarySections As RowCounter.SheetRow()
    Public SummaryItems As RowCounter.Record()
    Public SelectedTan As String
    Public StartTime As DateTime
    Public RetryCount As Integer
    Public MainWorkItem As RowCounter.HeaderRecord
    Public BackupWorkItem As RowCounter.HeaderRecord
    Public HistoryItems As RowCounter.Record()
    Public TempWorkItem As RowCounter.HeaderRecord
    Public HistoryRows As RowCounter.Record()
    Public HistorySections As RowCounter.SheetRow()
    Public ValueSlots As RowCounter.SalaryRow()
    Public IsAutoMode As Boolean
    Public IsVerbose As Boolean
    Public IsDebugMode As Boolean
    Public IsUploading As Boolean
    Public IsCancelled As Boolean
    Public IsCompleted As Boolean
    Public HasErrors As Boolean
    Public ErrorCount As Integer
    Public TaxRate As Double
    Public Threshold As Double
    Public Total As Double
    Public ReceiptNumberForm As ExcelTestVB.FrmReceiptno
    Public ExcelUtilityForm As ExcelTestVB.Frm_ExcelUtility
    Public RecentFiles As ExcelTestVB.RecentFileList
    Public SearchDeducteeForm As ExcelTestVB.frm_SearchDeductee
    Public AboutForm As ExcelTestVB.FormAbout
    Public MainForm As ExcelTestVB.FrmMain
    Public IsRunning As Boolean
    Public OutputPath As String
    Public InputPath As String
    Public SheetIndex As Integer
    Public PeriodText As String
    Public CompanyName As String
    Public TemplatePath As String
    Public SourceFile As String
    Public ActiveFilePath As String
    Public DownloadUrl As String
    Public LicenseKey As String
    Public VersionText As String
    Public IsVersionChecked As Boolean
    Public StatusText As String
    Public ErrorText As String
    Public WaitForm As ExcelTestVB.frm_wait
    Public IsWaiting As Boolean

#Region "Declaration"
    Public SummarySheet As Worksheet
    Public DataSheet As Worksheet
    Public ReportSheet As Worksheet
    Public ArchiveSheet As Worksheet
    Public SettingsSheet As Worksheet
    Public ControlSheet As Worksheet
#End Region

    Public Const MaxRetries As Integer = 20
    Public Const ModeFirst As Integer = 1
    Public Const ModeSecond As Integer = 2

    Public SourceWorkbook As IWorkbook
    Public TargetWorkbook As IWorkbook
    Public ConfigPath As String
    Private cachedText As String
    Public IsInitialized As Boolean
    Public KeyState As KeyboardStateBuffer
    ''' <summary>
    ''' ApplyDownloadedUpdate sets this to True when the downloaded version is higher. Nothing here
    ''' sets it back to False, so it stays True for the rest of the run.
    ''' </summary>
    Public IsUpdateRequired As Boolean
    Public IsDownloadNeeded As Boolean
    ''' <summary>
    ''' Version numbers are Doubles, so they compare numerically: 2.2 is greater than 2.176 even
    ''' though it has fewer digits.
    ''' </summary>
    Public LocalVersion As Double
    Public RemoteVersion As Double
    ''' <summary>
    ''' ApplyDownloadedUpdate copies RemoteVersion into this before it decides whether to install.
    ''' </summary>
    Public PreviousVersion As Double
    Public IsRestartPending As Boolean
    Public UpdateFolder As String
    ''' <summary>
    ''' ApplyDownloadedUpdate opens this writer only to create or empty the marker file, and closes
    ''' it straight away.
    ''' </summary>
    Public LogWriter As StreamWriter
    Public LogReader As StreamReader
    Public PostActivityClient As BrasatiaPostActivity.PostActivity

    ''' <summary>
    ''' nCmdShow takes one of the Win32 show-state values, for example 0 hides the window.
    ''' </summary>
    Public Declare Function ShowWindow Lib "user32" (ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Long
    ''' <summary>
    ''' keybd_event synthesizes a key press or release. A dwFlags value of 2 (KEYEVENTF_KEYUP) marks
    ''' a release and 0 marks a press.
    ''' </summary>
    Public Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)

    '' Get the key pressed at application level
    Public Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Long) As Integer
    ''' <summary>
    ''' GetKeyState reports the state as of the last message the calling thread read, while
    ''' GetAsyncKeyState reads the state at call time. In both, a set high bit means the key is
    ''' down, so a negative Integer result means pressed.
    ''' </summary>
    Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer
    ''' <summary>
    ''' GetKeyboardState fills the buffer with every virtual key's state, using the bit meanings
    ''' described for KeyboardStateBuffer. SetKeyboardState writes such a buffer back for the
    ''' calling thread.
    ''' </summary>
    Public Declare Function GetKeyboardState Lib "user32" (ByRef pbKeyState As KeyboardStateBuffer) As Integer
    Public Declare Function SetKeyboardState Lib "user32" (ByRef lppbKeyState As KeyboardStateBuffer) As Integer

    Public IsStarted As Boolean = False
    ''' <summary>
    ''' ApplyDownloadedUpdate sets this to the version read from the downloaded file.
    ''' </summary>
    Public CurrentVersion As Double = 0.0
    Public UpdateMessage As String = ""
    ''' <summary>
    ''' ApplyDownloadedUpdate sets this to the version read from the installed file. It stays 0.0
    ''' when that file is absent.
    ''' </summary>
    Public DownloadedVersion As Double = 0.0
    ''' <summary>
    ''' This initializer runs as part of the module's shared initialization, not when ActiveWorkbook
    ''' is first used, so it touches MyHost.Forms.Frm_ExcelUtility early. An exception here makes
    ''' later uses of the module's fields fail with a type-initialization error.
    ''' </summary>
    Public ActiveWorkbook As IWorkbook = MyHost.Forms.Frm_ExcelUtility.SpreadsheetControl1.Document
    ''' <summary>
    ''' StartUpdateDownload fills this just before it builds the update URL from it.
    ''' </summary>
    Private updateServerUrl As String = String.Empty
    Public ElapsedSeconds As Double = 0.0

    ''' <summary>
    ''' Creates the shared wait form lazily. The first call shows a new form with the message, and
    ''' later calls only update the text of the open form, until CloseWaitMessage clears WaitForm.
    ''' </summary>
    Public Sub ShowWaitMessage(ByVal message As String)
        If WaitForm Is Nothing Then
            WaitForm = New ExcelTestVB.frm_wait()
            WaitForm.Show(message)
            Exit Sub
        End If
        WaitForm.UpdateValues(message)
    End Sub

    ''' <summary>
    ''' Closes the wait form unless it is already disposed. WaitForm is always cleared, so the next
    ''' ShowWaitMessage call builds a fresh form instead of reusing a closed one.
    ''' </summary>
    Public Sub CloseWaitMessage()
        If WaitForm IsNot Nothing Then
            If Not WaitForm.IsDisposed Then
                WaitForm.Close()
            End If
        End If
        WaitForm = Nothing
    End Sub

    ''' <summary>
    ''' Fixed build number as a Double. As a number, 2.176 compares lower than 2.18 and higher than
    ''' 2.17.
    ''' </summary>
    Public Function GetBuildVersion() As Double
        Return 2.176
    End Function

    ''' <summary>
    ''' Starts from a built-in default and replaces it with the text of the first matching element
    ''' in an XML settings file under the startup folder. A missing, empty or unreadable file leaves
    ''' the default in place.
    ''' </summary>
    Public Function ReadDefaultPath() As String
        Dim defaultPath As String = StringDecoder.ReadString(95113)
        Try
            Dim fullpath As String = Application.StartupPath + StringDecoder.ReadString(95120)
            Dim XMLFileDoc As New XmlDocument
            ' With no resolver, Load does not fetch DTDs or external entities that the file
            ' references.
            XMLFileDoc.XmlResolver = Nothing
            Dim pathNodes As XmlNodeList
            Try
                If File.Exists(fullpath) Then
                    Dim F As New FileInfo(fullpath)
                    ' An empty file is skipped because Load would throw on it, and the document
                    ' then stays empty.
                    If F.Length > 0 Then
                        XMLFileDoc.Load(fullpath)
                    End If
                End If
            Catch ex As Exception
            End Try
            ' On an empty or unloaded document this finds no nodes, so the default survives. With
            ' several matches, only the first one is used.
            pathNodes = XMLFileDoc.GetElementsByTagName(StringDecoder.ReadString(95167))
            If pathNodes.Count > 0 Then
                defaultPath = pathNodes(0).InnerText
            End If
        Catch ex As Exception
            ' Logs errors raised outside the inner load, and still returns whatever defaultPath
            ' holds.
            WriteLog(StringDecoder.ReadString(95174) + ex.Message, StringDecoder.ReadString(95195), StringDecoder.ReadString(95210))
        End Try
        Return defaultPath
    End Function

    ''' <summary>
    ''' Queries a late-bound object for a collection and reads one property of its first item. The
    ''' result is True only when that value parses to 64.
    ''' </summary>
    Public Function IsOs64Bit() As Boolean
        Dim processors As Object = CallByName(GetObject(StringDecoder.ReadString(95237)), StringDecoder.ReadString(86795), CallType.Get, StringDecoder.ReadString(95256))
        ' The loop returns on its first item whichever way the test goes, so later items are never
        ' examined. An empty collection ends the loop, and the function returns the Boolean
        ' default, False.
        For Each processor As Object In processors
            ' CStr followed by CDbl lets string and numeric values compare the same way. A value
            ' that cannot be parsed throws, and that exception is not caught in this function.
            If CDbl(CStr(CallByName(processor, StringDecoder.ReadString(95315), CallType.Get))) = 64 Then
                Return True
            Else
                Return False
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns a number code: 12 when a marker file is found, otherwise a code chosen by matching a
    ''' registered version string. It returns 0 when nothing matches or an error occurs.
    ''' </summary>
    Public Function GetOfficeVersionCode() As Integer
        Try
            Dim systemPath As String
            Dim value As Integer = 0
            ' systemPath is the Windows system folder, for example C:\Windows\system32.
            systemPath = Environment.GetFolderPath(Environment.SpecialFolder.System)
            If IsOs64Bit() Then
                ' On 64-bit systems the file is looked for under the drive of the system folder.
                ' Left(systemPath, 2) of C:\Windows\system32 is C:, and the string from
                ' StringDecoder is appended to that.
                If File.Exists(Left(systemPath, 2) + StringDecoder.ReadString(95340)) Then
                    value = 12
                Else
                    ' The value is read late-bound through CallByName, so it is an Object, and
                    ' each comparison below is a late-bound comparison.
                    Dim registeredVersion As Object = CallByName(CreateObject(StringDecoder.ReadString(13661)), StringDecoder.ReadString(13688), CallType.Get, StringDecoder.ReadString(95393))
                    ' The first match wins. Two different strings both lead to 11 and no string
                    ' leads to 13, so the codes are 8 to 12 and 14 to 17.
                    If registeredVersion = StringDecoder.ReadString(95454) Then
                        value = 11
                    ElseIf registeredVersion = StringDecoder.ReadString(95493) Then
                        value = 8
                    ElseIf registeredVersion = StringDecoder.ReadString(95532) Then
                        value = 9
                    ElseIf registeredVersion = StringDecoder.ReadString(95571) Then
                        value = 10
                    ElseIf registeredVersion = StringDecoder.ReadString(95612) Then
                        value = 11
                    ElseIf registeredVersion = StringDecoder.ReadString(95653) Then
                        value = 12
                    ElseIf registeredVersion = StringDecoder.ReadString(95694) Then
                        value = 14
                    ElseIf registeredVersion = StringDecoder.ReadString(95735) Then
                        value = 15
                    ElseIf registeredVersion = StringDecoder.ReadString(95776) Then
                        value = 16
                    ElseIf registeredVersion = StringDecoder.ReadString(95817) Then
                        value = 17
                    End If
                End If
            ElseIf File.Exists(systemPath + StringDecoder.ReadString(95858)) Then
                value = 12
            Else
                ' Same lookup and table as the 64-bit branch, so a change to one list has to be
                ' made in both.
                Dim registeredVersion As Object = CallByName(CreateObject(StringDecoder.ReadString(13661)), StringDecoder.ReadString(13688), CallType.Get, StringDecoder.ReadString(95393))
                If registeredVersion = StringDecoder.ReadString(95454) Then
                    value = 11
                ElseIf registeredVersion = StringDecoder.ReadString(95493) Then
                    value = 8
                ElseIf registeredVersion = StringDecoder.ReadString(95532) Then
                    value = 9
                ElseIf registeredVersion = StringDecoder.ReadString(95571) Then
                    value = 10
                ElseIf registeredVersion = StringDecoder.ReadString(95612) Then
                    value = 11
                ElseIf registeredVersion = StringDecoder.ReadString(95653) Then
                    value = 12
                ElseIf registeredVersion = StringDecoder.ReadString(95694) Then
                    value = 14
                ElseIf registeredVersion = StringDecoder.ReadString(95735) Then
                    value = 15
                ElseIf registeredVersion = StringDecoder.ReadString(95776) Then
                    value = 16
                ElseIf registeredVersion = StringDecoder.ReadString(95817) Then
                    value = 17
                End If
            End If
            ' value starts at 0, so an unmatched version string returns 0.
            Return value
        Catch ex As Exception
            ' After logging, execution falls off the end of the function, which then returns the
            ' Integer default 0, the same as no match.
            WriteLog(ex, StringDecoder.ReadString(95877), StringDecoder.ReadString(95892))
        End Try
    End Function

    ''' <summary>
    ''' Windows Forms dialogs need a single-threaded apartment, so the entry point is marked
    ''' STAThread.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        Try
            WriteLog(StringDecoder.ReadString(6437), StringDecoder.ReadString(95877), StringDecoder.ReadString(95923))
            ' Records the argument count. Element 0 is the program path, so a count of 1 means no
            ' arguments were given.
            TextHelper.WriteEntry(Environment.GetCommandLineArgs().Length.ToString(), StringDecoder.ReadString(19432))
            ' Without arguments, the About dialog is shown modally and the program ends when it
            ' closes.
            If Environment.GetCommandLineArgs().Length <= 1 Then
                AboutForm = New ExcelTestVB.FormAbout()
                AboutForm.ShowDialog()
                Return
            End If
            WriteLog(StringDecoder.ReadString(33917), StringDecoder.ReadString(95877), StringDecoder.ReadString(95936))
            TextHelper.WriteEntry(TextHelper.ToText(Environment.GetCommandLineArgs()(1)), StringDecoder.ReadString(19432))
            ' The check above returns for a count of 1 or less, so this test always holds here.
            If Environment.GetCommandLineArgs().Length >= 2 Then
                WriteLog(StringDecoder.ReadString(33993), StringDecoder.ReadString(95877), StringDecoder.ReadString(95949))
                ' The first argument must name an existing file. Otherwise Main returns without
                ' showing anything.
                If File.Exists(TextHelper.ToText(Environment.GetCommandLineArgs()(1))) Then
                    Dim utilityForm As New ExcelTestVB.Frm_ExcelUtility()
                    WriteLog(StringDecoder.ReadString(89147), StringDecoder.ReadString(95877), StringDecoder.ReadString(95962))
                    ' Arguments 1 to 3 are read here, so a call with only one or two arguments
                    ' throws IndexOutOfRangeException. The Catch below shows that exception as a
                    ' message box.
                    utilityForm.SendOption(Environment.GetCommandLineArgs()(1), Environment.GetCommandLineArgs()(2), Environment.GetCommandLineArgs()(3))
                    utilityForm.ShowDialog()
                    ShowWaitMessage("")
                    ' Environment.Exit ends the process with exit code 0 right after the dialog
                    ' closes, without returning through the message loop.
                    Environment.Exit(0)
                End If
            End If
        Catch ex As Exception
            ' Any failure during startup, including the argument indexing above, is shown to the
            ' user, and Main then returns.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a ping to the host from StringDecoder answers within 3000 ms. Failing
    ''' that, it returns True when a download to a fixed file under the startup folder leaves a
    ''' non-empty file. The download is only tried when the ping does not succeed.
    ''' </summary>
    Public Function EnsureUpdaterDownloaded() As Boolean
        Dim result As Boolean
        Dim serverHost As String = StringDecoder.ReadString(23459)
        Dim pinger As New Ping()
        Try
            ' A ping exception, for example an unknown host, counts as no reply.
            If pinger.Send(serverHost, 3000).Status = IPStatus.Success Then
                result = True
            End If
        Catch ex As Exception
            result = False
        End Try
        If Not result Then
            Try
                ' Sets TLS 1.2 on the process-wide ServicePointManager, so later web requests in
                ' the same process use it too.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                Dim client As New WebClient()
                If Not Directory.Exists(Application.StartupPath + StringDecoder.ReadString(23484)) Then
                    Directory.CreateDirectory(Application.StartupPath + StringDecoder.ReadString(23484))
                End If
                ' The old file is removed first so that a failed download cannot pass the size
                ' check below. A delete failure is ignored.
                If File.Exists(Application.StartupPath + StringDecoder.ReadString(23495)) Then
                    Try
                        File.Delete(Application.StartupPath + StringDecoder.ReadString(23495))
                    Catch ex As Exception
                    End Try
                End If
                Try
                    Dim proxyHost As String = ""
                    Dim proxyPort As Integer = 0
                    Dim proxyUser As String = ""
                    Dim proxyPassword As String = ""
                    ' If ReadProxySettings fails before assigning the ByRef values, for instance
                    ' on an unreadable XML file, these initial empty values stay, which means no
                    ' proxy is used.
                    ReadProxySettings(Application.StartupPath, proxyHost, proxyPort, proxyUser, proxyPassword)
                    ' A proxy is used only when both a host and a positive port are set. Its
                    ' address is the StringDecoder prefix, then the host, then the separator
                    ' string, then the port.
                    If proxyHost.Length > 0 And proxyPort > 0 Then
                        Dim proxy As New WebProxy(StringDecoder.ReadString(6509) + proxyHost + StringDecoder.ReadString(6524) + CStr(proxyPort))
                        ' Explicit credentials are used only when both user name and password are
                        ' non-empty. Otherwise the current Windows user's default credentials are
                        ' sent to the proxy.
                        If proxyUser <> "" And proxyPassword <> "" Then
                            ' Only the user name goes to the log, not the password.
                            WriteLog(StringDecoder.ReadString(6588) + proxyUser, StringDecoder.ReadString(95975), StringDecoder.ReadString(96018))
                            Dim credentials As New NetworkCredential(proxyUser, proxyPassword)
                            proxy.UseDefaultCredentials = False
                            proxy.Credentials = credentials
                        Else
                            proxy.Credentials = CredentialCache.DefaultCredentials
                        End If
                        client.Proxy = proxy
                    End If
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    ' DownloadFile blocks until the file is written and throws on any HTTP or
                    ' network error, which the Catch below logs.
                    client.DownloadFile(StringDecoder.ReadString(23576), Application.StartupPath + StringDecoder.ReadString(23495))
                    client = Nothing
                Catch ex As Exception
                    WriteLog(StringDecoder.ReadString(96057) + ex.Message, StringDecoder.ReadString(95975), StringDecoder.ReadString(96018))
                End Try
                GC.Collect()
                ' Success is judged only by the file: it must exist and hold at least one byte, so
                ' an empty response counts as failure.
                If File.Exists(Application.StartupPath + StringDecoder.ReadString(23495)) Then
                    Dim downloadedFile As New FileInfo(Application.StartupPath + StringDecoder.ReadString(23495))
                    If downloadedFile.Length > 0 Then
                        result = True
                    Else
                        result = False
                    End If
                Else
                    result = False
                End If
            Catch ex As Exception
                ' Failures outside the inner download, such as creating the folder, are logged and
                ' reported as False.
                WriteLog(StringDecoder.ReadString(13594) + ex.Message, StringDecoder.ReadString(95975), StringDecoder.ReadString(96018))
                result = False
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads proxy host, port, user name and password from an XML file in folderPath into the ByRef
    ''' arguments. Each value falls back on its own to an empty string or 0 when its node is missing
    ''' or unreadable, and all four are reset when the file does not exist. The declared Object
    ''' return is never assigned, so callers get Nothing and use the ByRef values instead.
    ''' </summary>
    Public Function ReadProxySettings(ByVal folderPath As String, ByRef host As String, ByRef port As Integer, ByRef userName As String, ByRef password As String) As Object
        Dim settingsFile As String = folderPath + StringDecoder.ReadString(9067)
        Try
            If File.Exists(settingsFile) Then
                Dim settings As New XmlDocument()
                settings.XmlResolver = Nothing
                settings.Load(settingsFile)
                Try
                    ' SelectSingleNode returns Nothing for a missing node. Reading InnerXml from
                    ' Nothing throws, which lands in this Catch and clears host.
                    host = settings.SelectSingleNode(StringDecoder.ReadString(9124)).InnerXml
                Catch ex As Exception
                    host = ""
                End Try
                Try
                    ' Convert.ToInt32 throws on text that is not a whole number, for example 80a.
                    ' The port then becomes 0, and EnsureUpdaterDownloaded uses no proxy.
                    port = Convert.ToInt32(settings.SelectSingleNode(StringDecoder.ReadString(9143)).InnerXml)
                Catch ex As Exception
                    port = 0
                End Try
                Try
                    ' User name and password use InnerText, so XML entities such as &amp; are
                    ' unescaped. Host and port use InnerXml, which keeps them escaped.
                    userName = settings.SelectSingleNode(StringDecoder.ReadString(9162)).InnerText
                Catch ex As Exception
                    userName = ""
                End Try
                Try
                    password = settings.SelectSingleNode(StringDecoder.ReadString(9189)).InnerText
                Catch ex As Exception
                    password = ""
                End Try
            Else
                host = ""
                port = 0
                userName = ""
                password = ""
            End If
        Catch ex As Exception
            ' A Load failure skips all four assignments and leaves the ByRef values as the caller
            ' passed them.
            WriteLog(ex.Message, StringDecoder.ReadString(95975), StringDecoder.ReadString(9216))
        End Try
    End Function

    ''' <summary>
    ''' Prepares an empty download folder under the startup path and starts an asynchronous download
    ''' of the update file. The call returns at once, and UpdateDownloadCompleted carries on when
    ''' the download ends.
    ''' </summary>
    Public Sub StartUpdateDownload()
        Try
            updateServerUrl = StringDecoder.ReadString(86814)
            Dim updateUrl As String = Nothing
            Dim targetFile As String = Nothing
            updateUrl = updateServerUrl + StringDecoder.ReadString(86869)
            Dim updateUri As Uri
            Try
                ' An existing folder is deleted with its contents and created again, so files from
                ' an earlier run do not remain. Any error here is ignored and the download is
                ' still attempted.
                If Directory.Exists(Application.StartupPath + StringDecoder.ReadString(86944)) Then
                    Try
                        Dim folder As New DirectoryInfo(Application.StartupPath + StringDecoder.ReadString(86944))
                        folder.Delete(True)
                        Directory.CreateDirectory(Application.StartupPath + StringDecoder.ReadString(86944))
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        Directory.CreateDirectory(Application.StartupPath + StringDecoder.ReadString(86944))
                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
            End Try
            targetFile = Application.StartupPath + StringDecoder.ReadString(86955)
            ' New Uri throws on a malformed address. The outer Catch swallows that exception and
            ' no download starts.
            updateUri = New Uri(updateUrl)
            Dim client As New WebClient()
            ' The handler is attached before the download starts, so the completion event cannot
            ' be missed.
            AddHandler client.DownloadFileCompleted, AddressOf UpdateDownloadCompleted
            ' DownloadFileAsync raises DownloadFileCompleted on success, on failure and on
            ' cancellation alike.
            client.DownloadFileAsync(updateUri, targetFile)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Apply the downloaded file once the download has finished
    ''' </summary>
    Private Sub UpdateDownloadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' The event arguments are not examined. Whether the download worked shows up in
        ' ApplyDownloadedUpdate, which returns early when the file cannot be loaded as XML.
        Try
            ApplyDownloadedUpdate()
            ' The wait form is closed after ApplyDownloadedUpdate returns. Application.Exit also
            ' returns to its caller, so this line still runs after the updater has been started.
            CloseWaitMessage()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the version in the downloaded XML file with the one in the installed XML file and
    ''' moves a pending file into place. When the download is newer and the user agrees, it backs up
    ''' the active file, kills running processes with a given name, starts the replacement and
    ''' exits.
    ''' </summary>
    Private Sub ApplyDownloadedUpdate()
        Dim currentFile As String = Application.StartupPath + StringDecoder.ReadString(50261)
        Dim downloadedFile As String = Nothing
        Try
            ' downloadedFile is set only when the file named by StringDecoder.ReadString(87000) is
            ' absent. Otherwise it stays Nothing, the Load below fails, and the method takes the
            ' early exit.
            If Not File.Exists(Application.StartupPath + StringDecoder.ReadString(87000)) Then
                downloadedFile = Application.StartupPath + StringDecoder.ReadString(86955)
            End If
            Dim xmlnewdoc As New XmlDocument()
            Dim xmlolddoc As New XmlDocument()
            xmlnewdoc.XmlResolver = Nothing
            xmlolddoc.XmlResolver = Nothing
            Dim oldVersion As Double = 0.0
            Try
                ' If the downloaded file cannot be parsed, the marker file is removed and the
                ' method returns without changing any version field.
                xmlnewdoc.Load(downloadedFile)
            Catch ex As Exception
                If File.Exists(Application.StartupPath + StringDecoder.ReadString(87035)) Then
                    File.Delete(Application.StartupPath + StringDecoder.ReadString(87035))
                End If
                Exit Sub
            End Try
            Try
                ' A missing installed file is not an error; oldVersion then stays 0.0.
                If File.Exists(currentFile) Then
                    xmlolddoc.Load(currentFile)
                End If
            Catch ex As Exception
                If File.Exists(Application.StartupPath + StringDecoder.ReadString(87035)) Then
                    File.Delete(Application.StartupPath + StringDecoder.ReadString(87035))
                End If
                Exit Sub
            End Try
            ' Only the first element with this tag is read. Double.Parse uses the current culture,
            ' so text such as 2.18 parses as expected only where the decimal separator is a dot.
            Dim newVersion As Double = Double.Parse(xmlnewdoc.GetElementsByTagName(StringDecoder.ReadString(50310))(0).InnerText)
            CurrentVersion = newVersion
            If File.Exists(currentFile) Then
                oldVersion = Double.Parse(xmlolddoc.GetElementsByTagName(StringDecoder.ReadString(50310))(0).InnerText)
                DownloadedVersion = oldVersion
            End If
            ' Example: a downloaded 2.18 against an installed 2.176 sets IsUpdateRequired. With no
            ' installed file, oldVersion is 0.0, so any positive version sets it. An equal version
            ' leaves the flag unchanged.
            If newVersion > oldVersion Then
                IsUpdateRequired = True
            End If
            PreviousVersion = RemoteVersion
            ' Moves a pending file into place: the target is deleted, the source is copied over
            ' it, and the source is then deleted. This runs whether or not an update is required.
            If File.Exists(Application.StartupPath + StringDecoder.ReadString(87083)) Then
                If File.Exists(Application.StartupPath + StringDecoder.ReadString(87126)) Then
                    File.Delete(Application.StartupPath + StringDecoder.ReadString(87126))
                End If
                File.Copy(Application.StartupPath + StringDecoder.ReadString(87083), Application.StartupPath + StringDecoder.ReadString(87126))
                File.Delete(Application.StartupPath + StringDecoder.ReadString(87083))
            End If
            If IsUpdateRequired Then
                ' The question appears on the default desktop, with Yes as the default button.
                Dim answer As DialogResult = MessageBox.Show(StringDecoder.ReadString(87167), StringDecoder.ReadString(29410), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                WriteLog(StringDecoder.ReadString(96110), StringDecoder.ReadString(96125), StringDecoder.ReadString(30708))
                If answer = DialogResult.Yes Then
                    ' Opening a StreamWriter with append False creates the marker file or
                    ' truncates it, and closing it at once leaves an empty file.
                    LogWriter = New StreamWriter(Application.StartupPath + StringDecoder.ReadString(87035), False)
                    LogWriter.Close()
                    LogWriter = Nothing
                    ' For D:\Data\Book.xlsx, folderName is D:\Data, fileName is Book.xlsx and
                    ' baseName is Book.
                    Dim folderName As String = Path.GetDirectoryName(ActiveFilePath)
                    Dim fileName As String = Path.GetFileName(ActiveFilePath)
                    Dim baseName As String = Path.GetFileNameWithoutExtension(ActiveFilePath)
                    Dim fs As Scripting.FileSystemObject = New Scripting.FileSystemObject
                    If Not fs.FolderExists(folderName + StringDecoder.ReadString(87307)) Then
                        fs.CreateFolder(folderName + StringDecoder.ReadString(87307))
                    End If
                    ' Backup naming: the first backup keeps the original file name. When that name
                    ' is already taken and the backup folder holds exactly one file, a fixed
                    ' suffix is added to the base name. Otherwise a numbered name is used.
                    If Not fs.FileExists(folderName + StringDecoder.ReadString(87358) + fileName) Then
                        File.Copy(ActiveFilePath, folderName + StringDecoder.ReadString(87358) + fileName)
                    ElseIf Directory.GetFiles(folderName + StringDecoder.ReadString(87307)).Count() > 0 Then
                        If Directory.GetFiles(folderName + StringDecoder.ReadString(87307)).Count() = 1 Then
                            File.Copy(ActiveFilePath, folderName + StringDecoder.ReadString(87358) + baseName + StringDecoder.ReadString(87411))
                        Else
                            Dim counter As Integer = 0
                            Dim backupFolder As New DirectoryInfo(folderName + StringDecoder.ReadString(87307))
                            Dim backupFiles As FileInfo() = backupFolder.GetFiles()
                            Dim copied As Boolean = False
                            ' Example: with three files in the backup folder, counter tries 1, 2
                            ' and 3 and copies to the first numbered name not yet taken. If all
                            ' three names exist, the copy below uses 4.
                            For Each backupFile As FileInfo In backupFiles
                                counter += 1
                                If Not fs.FileExists(folderName + StringDecoder.ReadString(87358) + baseName + CStr(counter) + StringDecoder.ReadString(87424)) Then
                                    File.Copy(ActiveFilePath, folderName + StringDecoder.ReadString(87358) + baseName + CStr(counter) + StringDecoder.ReadString(87424))
                                    copied = True
                                    Exit For
                                End If
                            Next
                            If Not copied Then
                                File.Copy(ActiveFilePath, folderName + StringDecoder.ReadString(87358) + baseName + CStr(counter + 1) + StringDecoder.ReadString(87424))
                                copied = True
                            End If
                        End If
                    End If
                    ' Same move as above; it only acts if the source file has appeared again since
                    ' the first move.
                    If File.Exists(Application.StartupPath + StringDecoder.ReadString(87083)) Then
                        If File.Exists(Application.StartupPath + StringDecoder.ReadString(87126)) Then
                            File.Delete(Application.StartupPath + StringDecoder.ReadString(87126))
                        End If
                        File.Copy(Application.StartupPath + StringDecoder.ReadString(87083), Application.StartupPath + StringDecoder.ReadString(87126))
                        File.Delete(Application.StartupPath + StringDecoder.ReadString(87083))
                    End If
                    If File.Exists(Application.StartupPath + StringDecoder.ReadString(87126)) Then
                        ' Kill throws when a process cannot be ended. The outer Catch then shows
                        ' the message, and the replacement is not started.
                        For Each runningProcess As Process In Process.GetProcessesByName(StringDecoder.ReadString(87435))
                            runningProcess.Kill()
                        Next
                        If Not File.Exists(Application.StartupPath + StringDecoder.ReadString(87035)) Then
                            ' Creates the marker file if it was removed since it was written empty
                            ' above.
                            File.Create(Application.StartupPath + StringDecoder.ReadString(87035))
                        End If
                        Process.Start(Application.StartupPath + StringDecoder.ReadString(87126))
                        ' Application.Exit asks all forms to close and then returns; the process
                        ' ends once the message loops stop.
                        Application.Exit()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes an empty marker file, moves a pending file over its target, kills processes with a
    ''' given name and starts the target. It then ends the program with End.
    ''' </summary>
    Public Sub ReplaceUpdaterFile()
        Try
            ' The marker file is written even when no replacement happens below.
            Dim marker As New StreamWriter(Application.StartupPath + StringDecoder.ReadString(87035), False)
            marker.Close()
            If File.Exists(Application.StartupPath + StringDecoder.ReadString(96146)) Then
                If File.Exists(Application.StartupPath + StringDecoder.ReadString(96185)) Then
                    File.Delete(Application.StartupPath + StringDecoder.ReadString(96185))
                End If
                ' Copy then delete is used rather than a move, so the source is removed only after
                ' the copy has succeeded.
                File.Copy(Application.StartupPath + StringDecoder.ReadString(96146), Application.StartupPath + StringDecoder.ReadString(96185))
                File.Delete(Application.StartupPath + StringDecoder.ReadString(96146))
            End If
            If File.Exists(Application.StartupPath + StringDecoder.ReadString(96185)) Then
                For Each runningProcess As Process In Process.GetProcessesByName(StringDecoder.ReadString(96222))
                    runningProcess.Kill()
                Next
                ' Process.Start returns without waiting, and the End statement after it terminates
                ' this process immediately without closing forms in the normal way.
                Process.Start(Application.StartupPath + StringDecoder.ReadString(96185))
                End
            End If
        Catch ex As Exception
            ' Any failure, such as a locked file or a process that cannot be killed, is logged,
            ' and the application keeps running.
            WriteLog(StringDecoder.ReadString(96249) + ex.Message, StringDecoder.ReadString(95195), StringDecoder.ReadString(96266))
        End Try
    End Sub

    ''' <summary>
    ''' Starts a program from the startup folder with fixed arguments in a normal window, then ends
    ''' this process with End. If Process.Start throws, End is skipped and the error is logged
    ''' instead.
    ''' </summary>
    Public Sub LaunchUpdaterProcess()
        Try
            Process.Start(New ProcessStartInfo() With {.FileName = Application.StartupPath + StringDecoder.ReadString(96297), .Arguments = StringDecoder.ReadString(96338), .WindowStyle = ProcessWindowStyle.Normal})
            End
        Catch ex As Exception
            WriteLog(StringDecoder.ReadString(96249) + ex.Message, StringDecoder.ReadString(95195), StringDecoder.ReadString(96357))
        End Try
    End Sub

    ''' <summary>
    ''' Picks one of two settings files at the root of the system drive, preferring the first name.
    ''' It returns the first line of the chosen file, or a fixed path under the same root when that
    ''' file is missing.
    ''' </summary>
    Public Function GetLicenseFilePath() As String
        Dim licensePath As String = Nothing
        Dim settingsFile As String
        ' Left(..., 3) keeps the drive root: for a SystemDirectory of C:\Windows\system32, the
        ' path root is C:\, which is three characters long.
        If (New Scripting.FileSystemObject).FileExists(Left(Path.GetPathRoot(Environment.SystemDirectory & Path.DirectorySeparatorChar), 3) + StringDecoder.ReadString(61387)) Then
            settingsFile = Left(Path.GetPathRoot(Environment.SystemDirectory & Path.DirectorySeparatorChar), 3) + StringDecoder.ReadString(61387)
        Else
            settingsFile = Left(Path.GetPathRoot(Environment.SystemDirectory & Path.DirectorySeparatorChar), 3) + StringDecoder.ReadString(61410)
        End If
        ' licensePath is still Nothing here, and concatenating Nothing adds no text, so this entry
        ' carries only the prefix.
        WriteLog(StringDecoder.ReadString(96398), StringDecoder.ReadString(96415), StringDecoder.ReadString(96450) + licensePath)
        ' The existence test uses the trimmed, upper-cased path while the StreamReader opens the
        ' original path. Windows file names are case-insensitive, so both name the same file.
        If (New Scripting.FileSystemObject).FileExists(settingsFile.Trim().ToUpper()) Then
            Dim reader As New StreamReader(settingsFile)
            ' ReadLine returns only the first line, and returns Nothing for an empty file.
            licensePath = reader.ReadLine()
            reader.Close()
            reader.Dispose()
            WriteLog(StringDecoder.ReadString(96499), StringDecoder.ReadString(96415), StringDecoder.ReadString(96450) + licensePath)
        Else
            licensePath = Left(Path.GetPathRoot(Environment.SystemDirectory & Path.DirectorySeparatorChar), 3) + StringDecoder.ReadString(96512)
            WriteLog(StringDecoder.ReadString(96662), StringDecoder.ReadString(96415), StringDecoder.ReadString(96450) + licensePath)
        End If
        Return licensePath
    End Function

    ''' <summary>
    ''' Returns True when either of two file names exists in folderPath. The folder and the name are
    ''' joined with &amp;, with no separator added.
    ''' </summary>
    Public Function HasLicenseFile(ByVal folderPath As String) As Boolean
        ' On any runtime error, control jumps to L0, which returns the function's implicit return
        ' value. That value is never assigned, so an error yields False.
        On Error GoTo L0
        Dim found As Boolean = False
        Dim fs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        If fs.FileExists(folderPath & StringDecoder.ReadString(96675)) = True Then
            found = True
        ElseIf fs.FileExists(folderPath & StringDecoder.ReadString(96698)) = True Then
            found = True
        Else
            found = False
        End If

        Return found
L0:
        Return HasLicenseFile
    End Function

    ''' <summary>
    ''' Finds the first license flag that is True, checking them in a fixed order, and maps it to a
    ''' latest allowed year. It returns True when Val(yearText) is at or below that year, and False
    ''' when no flag is set.
    ''' </summary>
    Public Function IsVersionSupported(ByVal yearText As String) As Boolean

        Dim Res As Boolean = False
        ' The caps fall by one per step, from 2019 down to 2005. Example: with only
        ' ComponentEnabled10 set, 2015 gives True and 2016 gives False.
        If LicenseValidator.ComponentEnabled14 Then
            ' Val reads leading digits and stops at the first other character: Val of 2019-20 is
            ' 2019, and Val of FY is 0. So text without leading digits passes every cap.
            If (Val(yearText) > 2019) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.AllowOverwrite Then
            If (Val(yearText) > 2018) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled12 Then
            If (Val(yearText) > 2017) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled11 Then
            If (Val(yearText) > 2016) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled10 Then
            If (Val(yearText) > 2015) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled9 Then
            If (Val(yearText) > 2014) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled8 Then
            If (Val(yearText) > 2013) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled7 Then
            If (Val(yearText) > 2012) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.IsValid Then
            If (Val(yearText) > 2011) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled6 Then
            If (Val(yearText) > 2010) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled5 Then
            If (Val(yearText) > 2009) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled4 Then
            If (Val(yearText) > 2008) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled3 Then
            If (Val(yearText) > 2007) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled2 Then
            If (Val(yearText) > 2006) Then
                Res = False
            Else
                Res = True
            End If
        ElseIf LicenseValidator.ComponentEnabled1 Then
            If (Val(yearText) > 2005) Then
                Res = False
            Else
                Res = True
            End If
        Else
            Res = False
        End If

        Return Res
    End Function

    ''' <summary>
    ''' Deletes each of eleven strings from text. The innermost Replace runs first, so the removals
    ''' happen in the order the strings appear from left to right. A later removal can act on text
    ''' that an earlier removal joined together.
    ''' </summary>
    Public Function RemoveInvalidChars(ByVal text As String) As String
        Return Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(text, StringDecoder.ReadString(6524), ""), StringDecoder.ReadString(96721), ""), StringDecoder.ReadString(356), ""), StringDecoder.ReadString(96724), ""), StringDecoder.ReadString(96727), ""), StringDecoder.ReadString(20720), ""), StringDecoder.ReadString(96730), ""), StringDecoder.ReadString(96733), ""), StringDecoder.ReadString(206), ""), StringDecoder.ReadString(17030), ""), StringDecoder.ReadString(29794), "")
    End Function

    ''' <summary>
    ''' Builds a name from Environment.OSVersion. Win32Windows is told apart by the minor number,
    ''' and Win32NT by the major and then the minor number. Combinations not listed, such as NT 6.3
    ''' or other platforms, return Nothing. NT majors beyond 6 share the catch-all name with
    ''' Win32Windows.
    ''' </summary>
    Public Function GetWindowsVersionName() As String
        Dim osName As String = Nothing
        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32S
                osName = StringDecoder.ReadString(96736)
            Case PlatformID.Win32Windows
                Select Case Environment.OSVersion.Version.Minor
                    Case 0
                        osName = StringDecoder.ReadString(96751)
                    Case 10
                        osName = StringDecoder.ReadString(96762)
                    Case 90
                        osName = StringDecoder.ReadString(96773)
                    Case Else
                        osName = StringDecoder.ReadString(96784)
                End Select
            Case PlatformID.Win32NT
                ' Without a compatibility manifest, newer Windows releases report 6.2 here, so
                ' they are named as that version.
                Select Case Environment.OSVersion.Version.Major
                    Case 3
                        osName = StringDecoder.ReadString(96799)
                    Case 4
                        osName = StringDecoder.ReadString(96814)
                    Case 5
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                osName = StringDecoder.ReadString(96827)
                            Case 1
                                osName = StringDecoder.ReadString(96842)
                            Case 2
                                osName = StringDecoder.ReadString(96853)
                        End Select
                    Case 6
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                osName = StringDecoder.ReadString(96868)
                            Case 1
                                osName = StringDecoder.ReadString(96879)
                            Case 2
                                osName = StringDecoder.ReadString(96896)
                        End Select
                    Case Else
                        osName = StringDecoder.ReadString(96784)
                End Select
            Case PlatformID.WinCE
                osName = StringDecoder.ReadString(96915)
        End Select
        Return osName
    End Function

    ''' <summary>
    ''' Case-insensitive replace of every occurrence, starting at the first character; a count of -1
    ''' means no limit. Example: replacing ab in xAbyAB with - gives x-y-.
    ''' </summary>
    Public Function ReplaceText(ByRef text As String, ByRef findText As String, ByRef replacement As String) As Object
        Return Replace(text, findText, replacement, 1, -1, CompareMethod.Text)
    End Function

    ''' <summary>
    ''' Removes one string, trims, then prepends width minus length copies of the pad string. Text
    ''' already at or over width is returned unchanged, not cut.
    ''' </summary>
    Public Function PadLeftTo(ByVal text As String, ByVal width As Integer) As String
        Dim result As String
        Dim index As Integer
        Dim padding As String = ""
        text = Trim(CStr(ReplaceText(text, StringDecoder.ReadString(21327), "")))
        If Len(text) < width Then
            ' Example: the text 42 with width 5 gets three copies of the pad string in front.
            For index = 1 To width - Len(text)
                padding += StringDecoder.ReadString(21330)
            Next
            result = padding + text
        Else
            result = text
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same shape as FormatTextToWidth, with one extra step: for widths over 12, short text is
    ''' first formatted as a number with two decimals and no digit grouping.
    ''' </summary>
    Public Function FormatAmountToWidth(ByVal text As String, ByVal width As Integer) As String
        Dim result As String
        text = Trim(CStr(ReplaceText(text, StringDecoder.ReadString(21327), "")))
        If Len(text) < width Then
            If width > 12 Then
                ' FormatNumber throws InvalidCastException on text that is not numeric, and the
                ' exception is not caught here.
                text = FormatNumber(text, 2, TriState.UseDefault, TriState.UseDefault, TriState.False)
                ' If the formatted text lacks the string from 34631, a fixed suffix is appended.
                ' The next line then removes every occurrence of that 34631 string.
                If InStr(1, text, StringDecoder.ReadString(34631)) <= 0 Then
                    text += StringDecoder.ReadString(17424)
                End If
            End If
            text = CStr(ReplaceText(text, StringDecoder.ReadString(34631), ""))
            ' Pads on the left with spaces to width, then replaces every occurrence of the 29794
            ' string in the whole result with the 21330 string. IIf evaluates both branches, so
            ' the padded form is always computed, and Space throws if formatting made the text
            ' longer than width.
            result = CStr(IIf(Len(text) = width, text, ReplaceText(Space(width - Len(text)) + text, StringDecoder.ReadString(29794), StringDecoder.ReadString(21330))))
        Else
            ' Long input is stripped and cut to width with Mid. If stripping alone brought it to
            ' width or below, the padded form replaces the cut.
            text = CStr(ReplaceText(text, StringDecoder.ReadString(34631), ""))
            result = Mid(CStr(ReplaceText(text, StringDecoder.ReadString(34631), "")), 1, width)
            If Len(text) <= width Then
                result = CStr(IIf(Len(text) = width, text, ReplaceText(Space(width - Len(text)) + text, StringDecoder.ReadString(29794), StringDecoder.ReadString(21330))))
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Makes text fit width: shorter text is left-padded, and longer text keeps its first width
    ''' characters after the stripping step.
    ''' </summary>
    Public Function FormatTextToWidth(ByVal text As String, ByVal width As Integer) As String
        Dim result As String
        text = Trim(CStr(ReplaceText(text, StringDecoder.ReadString(21327), "")))
        If Len(text) < width Then
            text = CStr(ReplaceText(text, StringDecoder.ReadString(34631), ""))
            ' Example: for width 6 and the text 123, Space(3) is put in front before the
            ' replacement.
            result = CStr(IIf(Len(text) = width, text, ReplaceText(Space(width - Len(text)) + text, StringDecoder.ReadString(29794), StringDecoder.ReadString(21330))))
        Else
            text = CStr(ReplaceText(text, StringDecoder.ReadString(34631), ""))
            result = Mid(CStr(ReplaceText(text, StringDecoder.ReadString(34631), "")), 1, width)
            If Len(text) <= width Then
                result = CStr(IIf(Len(text) = width, text, ReplaceText(Space(width - Len(text)) + text, StringDecoder.ReadString(29794), StringDecoder.ReadString(21330))))
            End If
        End If
        Return result
    End Function

    Public Function GetUnusedValue(ByVal value As String) As String
    End Function

    ''' <summary>
    ''' Looks up a code by comparing the trimmed, upper-cased input with each key in turn. The keys
    ''' themselves are not upper-cased, so only keys stored in upper case can match. Unmatched input
    ''' gets the string from 29794.
    ''' </summary>
    Public Function GetStateCode(ByVal value As String) As String
        Dim code As String
        ' A value of Nothing throws NullReferenceException on ToUpper.
        Dim key As String = value.ToUpper().Trim()
        If key = StringDecoder.ReadString(1424) Then
            code = StringDecoder.ReadString(45674)
        ElseIf key = StringDecoder.ReadString(1479) Then
            code = StringDecoder.ReadString(45712)
        ElseIf key = StringDecoder.ReadString(1508) Then
            code = StringDecoder.ReadString(45738)
        ElseIf key = StringDecoder.ReadString(1543) Then
            code = StringDecoder.ReadString(45786)
        ElseIf key = StringDecoder.ReadString(1554) Then
            code = StringDecoder.ReadString(45824)
        ElseIf key = StringDecoder.ReadString(1565) Then
            code = StringDecoder.ReadString(45864)
        ElseIf key = StringDecoder.ReadString(1586) Then
            ' Two different keys lead to the same code, here and in the next branch.
            code = StringDecoder.ReadString(45986)
        ElseIf key = StringDecoder.ReadString(1627) Then
            code = StringDecoder.ReadString(45986)
        ElseIf key = StringDecoder.ReadString(1650) Then
            code = StringDecoder.ReadString(46152)
        ElseIf key = StringDecoder.ReadString(1661) Then
            code = StringDecoder.ReadString(37229)
        ElseIf key = StringDecoder.ReadString(1668) Then
            code = StringDecoder.ReadString(37273)
        ElseIf key = StringDecoder.ReadString(1683) Then
            code = StringDecoder.ReadString(37297)
        ElseIf key = StringDecoder.ReadString(1698) Then
            code = StringDecoder.ReadString(37317)
        ElseIf key = StringDecoder.ReadString(1731) Then
            code = StringDecoder.ReadString(37333)
        ElseIf key = StringDecoder.ReadString(1762) Then
            code = StringDecoder.ReadString(37393)
        ElseIf key = StringDecoder.ReadString(1781) Then
            code = StringDecoder.ReadString(37417)
        ElseIf key = StringDecoder.ReadString(1794) Then
            code = StringDecoder.ReadString(37437)
        ElseIf key = StringDecoder.ReadString(1817) Then
            code = StringDecoder.ReadString(37463)
        ElseIf key = StringDecoder.ReadString(1846) Then
            code = StringDecoder.ReadString(37483)
        ElseIf key = StringDecoder.ReadString(1869) Then
            code = StringDecoder.ReadString(37531)
        ElseIf key = StringDecoder.ReadString(1882) Then
            code = StringDecoder.ReadString(37575)
        ElseIf key = StringDecoder.ReadString(1901) Then
            code = StringDecoder.ReadString(37605)
        ElseIf key = StringDecoder.ReadString(1916) Then
            code = StringDecoder.ReadString(37631)
        ElseIf key = StringDecoder.ReadString(1933) Then
            code = StringDecoder.ReadString(21447)
        ElseIf key = StringDecoder.ReadString(1946) Then
            code = StringDecoder.ReadString(37668)
        ElseIf key = StringDecoder.ReadString(1969) Then
            code = StringDecoder.ReadString(21322)
        ElseIf key = StringDecoder.ReadString(1982) Then
            code = StringDecoder.ReadString(22217)
        ElseIf key = StringDecoder.ReadString(2001) Then
            code = StringDecoder.ReadString(37724)
        ElseIf key = StringDecoder.ReadString(2014) Then
            code = StringDecoder.ReadString(37744)
        ElseIf key = StringDecoder.ReadString(2033) Then
            code = StringDecoder.ReadString(37762)
        ElseIf key = StringDecoder.ReadString(2048) Then
            code = StringDecoder.ReadString(37782)
        ElseIf key = StringDecoder.ReadString(2075) Then
            code = StringDecoder.ReadString(37830)
        ElseIf key = StringDecoder.ReadString(2098) Then
            code = StringDecoder.ReadString(37852)
        ElseIf key = StringDecoder.ReadString(2123) Then
            code = StringDecoder.ReadString(37884)
        ElseIf key = StringDecoder.ReadString(2146) Then
            code = StringDecoder.ReadString(37902)
        ElseIf key = StringDecoder.ReadString(66717) Then
            code = StringDecoder.ReadString(37968)
        ElseIf key = StringDecoder.ReadString(2165) Or key = StringDecoder.ReadString(66736) Then
            code = StringDecoder.ReadString(32070)
        Else
            code = StringDecoder.ReadString(29794)
        End If
        Return code
    End Function

    ''' <summary>
    ''' Maps a description to a code. Input is trimmed and both sides are upper-cased, so case never
    ''' matters. No match returns Nothing rather than an empty string.
    ''' </summary>
    Public Function GetDeductorTypeCode(ByVal value As String) As String
        Dim code As String = Nothing
        If Trim(UCase(value)) = UCase(StringDecoder.ReadString(96928)) Then
            code = StringDecoder.ReadString(34644)
        ElseIf UCase(Trim(value)) = UCase(StringDecoder.ReadString(96965)) Then
            code = StringDecoder.ReadString(34677)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(96998)) Then
            code = StringDecoder.ReadString(34671)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97059)) Then
            code = StringDecoder.ReadString(34686)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97116)) Then
            code = StringDecoder.ReadString(34823)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97179)) Then
            code = StringDecoder.ReadString(34826)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97238)) Then
            code = StringDecoder.ReadString(59294)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97301)) Then
            code = StringDecoder.ReadString(955)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97360)) Then
            code = StringDecoder.ReadString(49354)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97375)) Then
            code = StringDecoder.ReadString(29797)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97432)) Then
            code = StringDecoder.ReadString(29837)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97487)) Then
            code = StringDecoder.ReadString(34674)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97546)) Then
            code = StringDecoder.ReadString(49374)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97601)) Then
            code = StringDecoder.ReadString(34641)
        ElseIf UCase(Trim(value)) = UCase(StringDecoder.ReadString(97640)) Then
            code = StringDecoder.ReadString(35637)
        ElseIf Trim(UCase(value)) = UCase(StringDecoder.ReadString(97669)) Then
            code = StringDecoder.ReadString(35727)
        End If
        Return code
    End Function

    ''' <summary>
    ''' Appends one line to a log file in the application folder: timestamp, module name, method
    ''' name and message, each followed by the same separator string. A failure such as a locked
    ''' file is caught here and does not reach the caller.
    ''' </summary>
    Public Sub WriteLog(ByVal message As String, ByVal moduleName As String, ByVal methodName As String)
        Dim writer As StreamWriter = Nothing
        Try
            writer = New StreamWriter(MyHost.Application.Info.DirectoryPath + StringDecoder.ReadString(97678), True)
            ' CStr(DateTime.Now) formats with the current culture, so the timestamp layout differs
            ' between machines.
            writer.WriteLine(CStr(DateTime.Now) + StringDecoder.ReadString(97713) + moduleName + StringDecoder.ReadString(97713) + methodName + StringDecoder.ReadString(97713) + message + StringDecoder.ReadString(97713))
            ' Close flushes the appended text. It is reached only when WriteLine succeeded;
            ' otherwise the Catch closes the writer.
            writer.Close()
        Catch ex As Exception
            If writer IsNot Nothing Then
                writer.Close()
                writer.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Exception overload: writes the same layout with exception.Message to a different log file.
    ''' The exception is passed ByRef but is not changed.
    ''' </summary>
    Public Sub WriteLog(ByRef exception As Exception, ByVal moduleName As String, ByVal methodName As String)
        Dim writer As StreamWriter = Nothing
        Try
            writer = New StreamWriter(MyHost.Application.Info.DirectoryPath + StringDecoder.ReadString(97718), True)
            writer.WriteLine(CStr(DateTime.Now) + StringDecoder.ReadString(97713) + moduleName + StringDecoder.ReadString(97713) + methodName + StringDecoder.ReadString(97713) + exception.Message + StringDecoder.ReadString(97713))
            writer.Close()
        Catch ex As Exception
            If writer IsNot Nothing Then
                writer.Close()
                writer.Dispose()
            End If
        End Try
    End Sub

    ' Every element represents a key. High order bit represents if the key is down while the low order bit represents if the key is toggled
    Public Structure KeyboardStateBuffer
        ''' <summary>
        ''' VBFixedArray(255) gives an upper bound of 255, so there are 256 entries, one per
        ''' virtual-key code from 0 to 255.
        ''' </summary>
        <VBFixedArray(255)> Public KeyStates() As Byte
    End Structure

    ''' <summary>
    ''' A record of an index and three text fields. Because it is a structure, assigning it copies
    ''' the values.
    ''' </summary>
    Public Structure DeducteeRecord
        Public Index As Short
        Public Name As String
        Public Address As String
        Public Description As String
    End Structure

End Module
End Namespace
