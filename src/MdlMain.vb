' Holds the application's shared state and the helpers the forms call. The state covers the
' challan, deductee and salary record arrays, the deductor, the worksheets and workbooks, the form
' references and the mode flags. Main either shows the about dialog or opens the Excel utility
' form on a file given on the command line. StartWaiting and FinishWaiting drive one shared wait
' form, which ValidateFVU and the network helpers also close on failure. ValidateFVU finds java
' through GetCommandOutputNew, takes the version from GetFVUVersion and runs the validation jar.
' DownloadUpdatedXML feeds compareXML, which may back up the open workbook, launch the updater and
' exit. The other helpers pad fixed-width fields, map names to codes and append to log files.
Imports ExcelTestVB.mdlData
Imports ExcelTestVB.UtilityFunction
Imports DevExpress.Spreadsheet
Imports System.Runtime.InteropServices
Imports Scripting
Imports WebControlCS.ThemeType
Imports System.Net.NetworkInformation
Imports BrasatiaPostActivity
Imports System.Xml
Imports System.Security.Cryptography
Imports System.IO
Imports System.Net
Imports System.ComponentModel

''' <summary>
''' Module members are shared, so each field below is one application-wide instance; a form that
''' reassigns Challan or Deductor changes it for every other caller.
''' </summary>
Module MdlMain
    ''' <summary>
    ''' Record arrays stay Nothing until some code assigns or ReDims them, so readers must test for
    ''' Nothing before using Length or UBound.
    ''' </summary>
    Public Challan() As ChallanInfo
    Public TmpChallan() As ChallanInfo
    Public Challan3() As ChallanInfo
    Public Challan2() As ChallanInfo
    Public Deductee() As DeducteeInfo
    Public TmpDeductee() As DeducteeInfo
    Public IsPremiumClient As Boolean

    Public TotalDeducteeCount As Double
    Public Deductor As DeductorInfo
    Public IsOpenfromRecentfile As Boolean = False

    Public Obj_Frm_Video As FrmVideo
    Public obj_Frm_DowloadVideo As Frm_DownloadVideo


    Public obj_FrmFileMerger As FrmFileMerger
    Public IsCSINeeded As Boolean
    Public IsFirstTimeCSI As String
    Public obj_frmcsidate As frmcsidate
    Public DeducteeC5() As DeducteeInfo
    Public ChallanC5() As ChallanInfo
    Public DatabaseComp_Main As String
    Public DeducteeC9() As DeducteeInfo
    Public ChallanC9() As ChallanInfo

    Public TANNoForCSI As String
    Public CSIfromdate As Date
    Public CSITodate As Date
    Public InvalidCSIDwnldCounter As Integer

    Public DeductorForC1 As DeductorInfo
    Public DeductorForC2 As DeductorInfo
    Public ChallanC2() As ChallanInfo

    Public DeductorForC3 As DeductorInfo
    Public ChallanC3() As ChallanInfo
    Public DeducteeC3() As DeducteeInfo

    Public salaryc5() As SalaryDetail

    ''' <summary>
    ''' A comma list with a single As clause gives every name that type, so all four flags here are
    ''' Boolean; the same holds for the String and Double lists further down.
    ''' </summary>
    Public isPANModify, isModify, isDeducteeAddition, isChallanModify As Boolean
    Public isChallanAdd, isSalaryAdd, isSalaryC4 As Boolean
    Public ChallanNo As Integer
    Public dlTotalNoChallan, dlDeducteeTotal, dlTotalNoDeductee As Double
    ''' <summary>
    ''' Declared without As, so the field is typed Object and holds the Office2003 value imported
    ''' from ThemeType.
    ''' </summary>
    Public MyTheme = Office2003


    Public obj_FrmReceiptno As FrmReceiptno
    Public Obj_Frm_Wait As Frm_Wait


    Public obj_FrmExcelUtility As Frm_ExcelUtility
    Public obj_RecentFile As RecentFileList
    Public obj_frmsearchdeductee As frm_SearchDeductee


    Public obj_frmAbout As FormAbout
    Public obj_FrmMain As FrmMain
    Public frmReceiptclose As Boolean
    Public strReceiptvalue, strRecYesNo As String
    Public var_Temp As Double = 0.0
    Public GlobalConsolPath As String = ""
    Public varsion_config As Double = 0.0
    Public IsStartLiveUpdate As Boolean = False
    ''' <summary>
    ''' Set when the module is first touched, through the default instance of Frm_ExcelUtility; Main
    ''' creates its own instance with New, and that instance's document is a different object.
    ''' </summary>
    Public workbook1 As IWorkbook = Frm_ExcelUtility.SpreadsheetControl1.Document
    Private CommonPath As String = String.Empty
    Public varsion As Double = 0.0
    Public varserver As Double
    Public varclient As Double
    Public glb_ver As Double
    Public IsIntCon As Boolean

    Public TotalError As Integer
    Public Global_TAN, Global_FYear, Global_FVUYear, Global_CDKey, Global_RegNo As String
    Public TDSCSIFile, FileName, FormName As String
    ''' <summary>
    ''' Shared writer that compareXML uses to create the Direct.txt marker; StartLiveUpdate declares
    ''' a local SW that hides this field.
    ''' </summary>
    Public SW As StreamWriter
    Public SR As StreamReader
    Public govsec, AccYear As String
    Public issuceed As Boolean
    Public savewhere As String
    Public SaveConsilidat As String
    Public isTanApplied As Boolean
    Public objPostActivity_IncomTax As PostActivity

    ''' <summary>
    ''' Only the first call creates and shows the wait form with the message. While obj_Frm_Wait is
    ''' still set, later calls just pass the new text to UpdateValues, so reuse depends on
    ''' FinishWaiting clearing the reference.
    ''' </summary>
    Public Sub StartWaiting(ByVal strMess As String)
        If obj_Frm_Wait Is Nothing Then
            obj_Frm_Wait = New Frm_Wait
            obj_Frm_Wait.Show(strMess)
        Else
            obj_Frm_Wait.UpdateValues(strMess)
        End If

    End Sub
    ''' <summary>
    ''' Closes the form only when it exists and is not disposed, but clears the reference in every
    ''' case, so the next StartWaiting builds a new form; calling it with no form open just leaves
    ''' the reference Nothing.
    ''' </summary>
    Public Sub FinishWaiting()
        If Not obj_Frm_Wait Is Nothing AndAlso Not obj_Frm_Wait.IsDisposed Then
            obj_Frm_Wait.Close()
        End If
        obj_Frm_Wait = Nothing
    End Sub

    Public sheet As Worksheet
    Public sheetDeductor As Worksheet
    Public sheetChallan As Worksheet
    Public SheetSalary As Worksheet
    Public Tmpsheet As Worksheet
    Public SheetSalary194P As Worksheet
    Public SheetFormName As String
    Private NewDatabase_Comp As String
    Public IsManualCSIFile As Boolean
    ''' <summary>
    ''' Win32 imports from user32; keybd_event with VK_CAPITAL and the KEYEVENTF flags below can
    ''' synthesize Caps Lock presses, and GetKeyboardState fills a KeyboardBytes buffer.
    ''' </summary>
    Public Declare Function ShowWindow Lib "user32" _
  (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Long


    Public Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Int32, ByVal dwExtraInfo As Int32)
    Public Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Long) As Integer
    Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer
    Public Declare Function GetKeyboardState Lib "user32" (ByRef kbArray As KeyboardBytes) As Integer
    Public Declare Function SetKeyboardState Lib "user32" (ByRef kbArray As KeyboardBytes) As Integer
    ''' <summary>
    ''' Marshalling buffer for GetKeyboardState and SetKeyboardState; the array field starts as
    ''' Nothing, so Initialize must run before the structure is passed to either call.
    ''' </summary>
    Public Structure KeyboardBytes
        <VBFixedArray(255)> Public kbByte() As Byte

        Public Sub Initialize()
            ' ReDim with upper bound 255 gives 256 elements, indexes 0 to 255, one per virtual-key
            ' code.
            ReDim kbByte(255)
        End Sub
    End Structure

    Public Structure arrSetting
        Public LindungLayar As Short
        Public PassLindungLayar As String
        Public MenitDelay As String
        Public IntervalMenit As String
    End Structure

    ''' <summary>
    ''' VK_CAPITAL is the Win32 virtual-key code for Caps Lock; KEYEVENTF_EXTENDEDKEY (1) and
    ''' KEYEVENTF_KEYUP (2) are the dwFlags bits for keybd_event.
    ''' </summary>
    Public Const VK_CAPITAL As Integer = &H14
    Public Const KEYEVENTF_EXTENDEDKEY As Integer = 1
    Public Const KEYEVENTF_KEYUP As Integer = 2

    Public kbArray As KeyboardBytes
    Public workbook As IWorkbook
    Public tmpworkbook As IWorkbook
    Public IsUpdateNeeded As Boolean
    Public CompareForcely As Boolean

    ''' <summary>
    ''' Fixed value; GetFVUVersion forces the same "2.188" for any year of 2009 or earlier.
    ''' </summary>
    Public Function GetOLDFVUVersion() As Double
        Return 2.188
    End Function

    ''' <summary>
    ''' Starts from the default "9.2" and replaces it with the text of the first FVU element in
    ''' Config\tds_utility.xml. It then clamps the result by Global_FVUYear: above 2009 the version
    ''' is raised to at least 9.2, otherwise it is forced to 2.188. Example: XML "8.5" with year
    ''' "2021" gives "9.2"; XML "9.4" gives "9.4"; year "2008" gives "2.188" whatever the XML says.
    ''' </summary>
    Function GetFVUVersion() As String
        Dim Strversion = "9.2"
        Try
            Dim strpath As String = Application.StartupPath & "\Config\tds_utility.xml"
            Dim objxmlDoc As New XmlDocument
            ' With no resolver, external entities and DTDs referenced by the file are not fetched
            ' while loading.
            objxmlDoc.XmlResolver = Nothing
            Dim NodeList As XmlNodeList
            Try
                ' A missing or zero-length file is never loaded, and load errors are swallowed, so
                ' the document stays empty, GetElementsByTagName finds nothing and the default
                ' survives.
                If File.Exists(strpath) AndAlso (New System.IO.FileInfo(strpath).Length > 0) Then
                    objxmlDoc.Load(strpath)
                End If
            Catch ex As Exception

            End Try
            NodeList = objxmlDoc.GetElementsByTagName("FVU")
            If NodeList.Count > 0 Then
                Strversion = NodeList(0).InnerText
            End If
        Catch ex As Exception
            CreateLog("Exemption=" + ex.Message, "mdlMain", "GetFVUVersion")
        End Try

        ' Val of an empty or non-numeric Global_FVUYear is 0, so an unset year takes the 2.188
        ' branch.
        If Val(Global_FVUYear) > 2009 Then
            If Val(Strversion) < Val("9.2") Then
                Strversion = "9.2"
            End If

        Else
            Strversion = "2.188"
        End If
        CreateLog("Fvu version - " & Strversion, "mdlMain", "GetFVUVersion")
        Return Strversion
    End Function

    ''' <summary>
    ''' Returns True as soon as the jar has run to exit, whatever it found; the validation outcome
    ''' is whatever the jar writes to the .err and .fvu files. Only an exception, such as a failed
    ''' process start, returns False.
    ''' </summary>
    Public Function ValidateFVU(TextFilepath As String, JarUtilityPath As String, TDSCSIFile As String, Consolidatefile As String) As Boolean
        Dim IsValidate As Boolean = False
        Try
            StartWaiting("Validating...")
            ' Makes relative paths used by the launched process resolve against the application
            ' folder.
            Directory.SetCurrentDirectory(Application.StartupPath)
            ' The whole path is lowercased before every ".txt" is replaced, so "C:\Data\Q1.TXT"
            ' gives "c:\data\q1.err" and "c:\data\q1.fvu".
            Dim errpath As String = TextFilepath.ToLower.Replace(".txt", ".err")
            Dim fvuFilePath As String = TextFilepath.ToLower.Replace(".txt", ".fvu")


            ' Takes the first line printed by "where java", which is the first java on the PATH.
            ' When none is found, the line is error text, and File.Exists rejects it.
            Dim JavaPath As String = GetCommandOutputNew("cmd", "/c where java")

            CreateLog("JavaPath =" + JavaPath, "MdlMain", "ValidateFVU")
            If Not File.Exists(JavaPath) Then
                FinishWaiting()
                MessageBox.Show("Java may not installed in your system.Please install and try again.")
                Return False
            End If

            Dim si As New ProcessStartInfo(JavaPath)
            ' The jar reads its arguments by position: jar file, input text, error file, FVU
            ' output, "0", FVU version, "0", CSI file, consolidated file. Each is wrapped in
            ' quotes so paths with spaces stay one argument.
            si.Arguments = "-jar  """ & JarUtilityPath & """ """ & TextFilepath & """ """ & errpath & """ """ & fvuFilePath & """ ""0"" """ & GetFVUVersion() & """" & " ""0"" """ & TDSCSIFile & """ """ & Consolidatefile & """"
            si.WindowStyle = ProcessWindowStyle.Hidden
            CreateLog("Argument =" + si.Arguments, "MdlMain", "ValidateFVU")
            Dim p As New Process() With {.StartInfo = si}
            p.Start()
            ' Blocks the calling (UI) thread with no timeout until the jar exits.
            p.WaitForExit()
            IsValidate = True
            FinishWaiting()
            p.Close()
            p.Dispose()
        Catch ex As Exception
            FinishWaiting()
            CreateLog("Exception=" + ex.Message, "MdlMain", "ValidateFVU")
        End Try
        Return IsValidate
    End Function


    ''' <summary>
    ''' Runs a program hidden with both streams redirected and returns its first line of standard
    ''' output. If that line is empty or unreadable, it returns the first line of standard error
    ''' instead; if starting the process fails, it returns the exception message.
    ''' </summary>
    Function GetCommandOutputNew(ByVal FileName As String, ByVal Parameters As String) As String
        Dim Result As String = String.Empty
        Try
            Dim proc As New Process
            proc.StartInfo.FileName = FileName
            proc.StartInfo.Arguments = Parameters
            proc.StartInfo.RedirectStandardOutput = True
            proc.StartInfo.RedirectStandardError = True
            proc.StartInfo.UseShellExecute = False
            proc.StartInfo.CreateNoWindow = True
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            proc.StartInfo.ErrorDialog = False
            proc.Start()
            ' The 2000 ms wait only bounds this call; ReadLine below still blocks until a line
            ' arrives or the stream closes.
            proc.WaitForExit(2000)

            Try
                Result = proc.StandardOutput.ReadLine()
            Catch ex As Exception
                CreateLog("StandardError Exception = " & ex.Message, "mdl_GlobalFunction", "GetCommandOutputNew")
                Result = proc.StandardError.ReadLine()
            End Try

            If String.IsNullOrEmpty(Result) Then
                Result = proc.StandardError.ReadLine()
            End If
        Catch ex As Exception
            ' Failure here also closes any wait form the caller opened, as with ValidateFVU.
            FinishWaiting()
            CreateLog("Exception = " & ex.Message, "mdl_GlobalFunction", "GetCommandOutputNew")
            Result = ex.Message
        End Try
        ' A Nothing result, for example when both streams end without a line, comes back as an
        ' empty string.
        Return IIf(Result Is Nothing, String.Empty, Result).ToString
    End Function

    ''' <summary>
    ''' Late-bound WMI query on Win32_Processor that decides from the first processor returned: an
    ''' AddressWidth of 64 gives True, anything else False. An empty result never enters the loop,
    ''' so the Boolean default False is returned.
    ''' </summary>
    Public Function GetOsBitness() As Boolean
        Dim objs = GetObject("Winmgmts:").execquery("SELECT * FROM Win32_Processor")
        For Each obj In objs
            If CDbl(CStr(obj.AddressWidth)) = 64 Then Return True
            Return False
        Next
    End Function

    ''' <summary>
    ''' Returns 12 when King.dll exists in the system folder tried for the OS bitness. Otherwise it
    ''' reads the default value of HKCR\Excel.Application\CurVer and maps the ProgID suffix, so
    ''' "Excel.Application.16" gives 16 and "Excel.Application.5" gives 11. Unlisted values give 0,
    ''' and an exception is logged and also yields 0, the Integer default.
    ''' </summary>
    Public Function GetExcelVersion() As Integer
        Try
            Dim defaultNumber As Integer
            defaultNumber = 0
            Dim strSysFilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
            If GetOsBitness() Then
                ' Left(..., 2) keeps the drive and colon, so "C:\Windows\system32" becomes
                ' "C:\Windows\SysWOW64\King.dll".
                If (File.Exists(Left(strSysFilePath, 2) + "\Windows\SysWOW64\King.dll")) Then
                    defaultNumber = 12
                Else
                    Dim StrVersion = CreateObject("WScript.Shell").RegRead("HKCR\Excel.Application\CurVer\") ' Get Current version
                    If StrVersion = "Excel.Application.5" Then defaultNumber = 11
                    If StrVersion = "Excel.Application.8" Then defaultNumber = 8
                    If StrVersion = "Excel.Application.9" Then defaultNumber = 9
                    If StrVersion = "Excel.Application.10" Then defaultNumber = 10
                    If StrVersion = "Excel.Application.11" Then defaultNumber = 11
                    If StrVersion = "Excel.Application.12" Then defaultNumber = 12
                    If StrVersion = "Excel.Application.14" Then defaultNumber = 14
                    If StrVersion = "Excel.Application.15" Then defaultNumber = 15
                    If StrVersion = "Excel.Application.16" Then defaultNumber = 16
                    If StrVersion = "Excel.Application.17" Then defaultNumber = 17
                End If
            Else
                If (File.Exists(strSysFilePath + "\King.dll")) Then
                    defaultNumber = 12
                Else
                    Dim StrVersion = CreateObject("WScript.Shell").RegRead("HKCR\Excel.Application\CurVer\") ' Get Current version
                    If StrVersion = "Excel.Application.5" Then defaultNumber = 11
                    If StrVersion = "Excel.Application.8" Then defaultNumber = 8
                    If StrVersion = "Excel.Application.9" Then defaultNumber = 9
                    If StrVersion = "Excel.Application.10" Then defaultNumber = 10
                    If StrVersion = "Excel.Application.11" Then defaultNumber = 11
                    If StrVersion = "Excel.Application.12" Then defaultNumber = 12
                    If StrVersion = "Excel.Application.14" Then defaultNumber = 14
                    If StrVersion = "Excel.Application.15" Then defaultNumber = 15
                    If StrVersion = "Excel.Application.16" Then defaultNumber = 16
                    If StrVersion = "Excel.Application.17" Then defaultNumber = 17
                End If
            End If
            Return defaultNumber
        Catch ex1 As Exception
            CreateLog(ex1, "MdlMain", "GetExcelVersion")
        End Try
    End Function


    ''' <summary>
    ''' STAThread puts the main thread in a single-threaded apartment, which WinForms dialogs and
    ''' the COM objects used here need.
    ''' </summary>
    <STAThread()>
    Sub Main()
        Try
            WriteErrorLog(System.Environment.GetCommandLineArgs.Length.ToString, "\Log.txt")
            ' Element 0 of the argument array is the executable itself, so a length of 1 or less
            ' means no arguments were passed and only the about dialog is shown.
            If (System.Environment.GetCommandLineArgs.Length <= 1) Then
                obj_frmAbout = New FormAbout
                obj_frmAbout.ShowDialog()
            Else
                CreateLog("Step 2", "MdlMain", "Main 2")
                WriteErrorLog(DBNullToStr((System.Environment.GetCommandLineArgs()(1))), "\Log.txt")
                If (System.Environment.GetCommandLineArgs.Length >= 2) Then
                    CreateLog("Step 3", "MdlMain", "Main 3")
                    ' Arguments 1 to 3 are handed to SendOption, so four elements are needed. With
                    ' fewer, the indexing throws and the message box below shows the error. If
                    ' argument 1 is not an existing file, Main returns and the process ends with
                    ' nothing shown.
                    If (File.Exists(DBNullToStr(System.Environment.GetCommandLineArgs()(1)))) Then
                        Dim obj_FrmExcelUtility = New Frm_ExcelUtility
                        CreateLog("Step 4", "MdlMain", "Main 4")
                        obj_FrmExcelUtility.SendOption(System.Environment.GetCommandLineArgs()(1), System.Environment.GetCommandLineArgs()(2), System.Environment.GetCommandLineArgs()(3))
                        obj_FrmExcelUtility.ShowDialog()
                        StartWaiting("")
                        ' Exits the process directly once the utility dialog closes.
                        System.Environment.Exit(0)
                    End If

                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Checks connectivity in two stages. First a ping with a 3000 ms timeout; if that fails or
    ''' throws, it tries a small HTTP download through the configured proxy. The second stage counts
    ''' as online only if the downloaded file exists and is not empty.
    ''' </summary>
    Public Function IsInternetAvailable() As Boolean
        Dim strGoogle = "google.co.in"
        Dim ping1 As New Ping
        Dim pong As PingReply
        Dim flag As Boolean
        Try
            pong = ping1.Send(strGoogle, 3000)
            If (pong.Status = IPStatus.Success) Then
                flag = True
            End If
        Catch ee As Exception
            flag = False
        End Try
        If Not flag Then
            Try
                ' ServicePointManager settings are process-wide, so every later web connection in
                ' the process is limited to TLS 1.2.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                Dim webclient1 As New WebClient
                If Not Directory.Exists(Application.StartupPath & "\Temp") Then
                    Directory.CreateDirectory(Application.StartupPath & "\Temp")
                End If
                ' Any copy left from an earlier run is deleted first, so only a download from this
                ' call can make the check succeed.
                If (File.Exists((Application.StartupPath & "/Temp/CheckNet.xml"))) Then
                    Try
                        File.Delete((Application.StartupPath & "/Temp/CheckNet.xml"))
                    Catch
                    End Try
                End If
                Try
                    Dim strPath As String = ""
                    Dim strPort As Integer = 0
                    Dim uname As String = ""
                    Dim pwd As String = ""
                    getproxySetting(Application.StartupPath, strPath, strPort, uname, pwd)
                    ' A proxy is used only when both a host and a positive port were read.
                    ' Explicit credentials are set only when both username and password are
                    ' present; otherwise the default Windows credentials are used.
                    If (strPath.Length > 0 And strPort > 0) Then
                        Dim proxy As New System.Net.WebProxy("http://" & strPath & ":" & strPort)
                        If (uname <> "" And pwd <> "") Then
                            ' Only the username is logged; the password is written as asterisks.
                            CreateLog("proxyuname = " & uname & ",proxypwd = ******", "mdl_CompanyTDS_Splash", "IsInternetAvailable")
                            Dim networkCreds As New NetworkCredential(uname, pwd)
                            proxy.UseDefaultCredentials = False
                            proxy.Credentials = networkCreds
                        Else
                            proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                        End If
                        webclient1.Proxy = proxy
                    End If
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    webclient1.DownloadFile("http://www.brasatia.example/LiveUpdate/CheckNet.xml", (Application.StartupPath & "/Temp/CheckNet.xml"))
                    webclient1 = Nothing
                Catch Ex As Exception
                    CreateLog("DownloadFile  Exception = " & Ex.Message, "mdl_CompanyTDS_Splash", "IsInternetAvailable")
                End Try
                GC.Collect()
                If (File.Exists((Application.StartupPath & "/Temp/CheckNet.xml"))) Then
                    Dim fi As New IO.FileInfo(Application.StartupPath & "/Temp/CheckNet.xml")
                    If (fi.Length > 0) Then
                        flag = True
                    Else
                        flag = False
                    End If
                Else
                    flag = False
                End If

            Catch Ex As Exception
                CreateLog("Exception = " & Ex.Message, "mdl_CompanyTDS_Splash", "IsInternetAvailable")
                flag = False
            End Try
        End If
        Return flag
    End Function
    ''' <summary>
    ''' Reads root/name, root/port, root/username and root/password from Settings\proxySetting.xml
    ''' into the ByRef arguments. The function returns no value of its own; the results arrive only
    ''' through those ByRef arguments.
    ''' </summary>
    Public Function getproxySetting(ByVal path As String, ByRef name As String, ByRef port As Integer, ByRef uname As String, ByRef pwd As String)
        Dim xml As String = path & "\\Settings\\proxySetting.xml"
        Try

            If File.Exists(xml) Then

                Dim xmld As XmlDocument
                xmld = New XmlDocument()
                xmld.XmlResolver = Nothing
                xmld.Load(xml)

                ' Each field is read on its own: a missing node makes SelectSingleNode return
                ' Nothing, and the resulting exception resets only that field to empty.
                Try
                    name = xmld.SelectSingleNode("root/name").InnerXml
                Catch ex As Exception
                    name = ""
                End Try
                Try
                    ' Convert.ToInt16 makes a non-numeric port, or one above 32767, fall back to
                    ' 0, which disables the proxy in IsInternetAvailable.
                    port = Convert.ToInt16(xmld.SelectSingleNode("root/port").InnerXml)
                Catch ex As Exception
                    port = 0
                End Try
                Try
                    uname = xmld.SelectSingleNode("root/username").InnerXml
                Catch ex As Exception
                    uname = ""
                End Try
                Try
                    pwd = xmld.SelectSingleNode("root/password").InnerXml
                Catch ex As Exception
                    pwd = ""
                End Try
            Else
                ' Without the settings file every output is cleared, so callers get "no proxy".
                name = ""
                port = 0
                uname = ""
                pwd = ""
            End If
        Catch ex As Exception
            CreateLog(ex.Message, "mdl_CompanyTDS_Splash", "getproxySetting")
        End Try
    End Function

    ''' <summary>
    ''' Empties the temp folder, downloads the remote version XML into it and tries a second host if
    ''' no file arrived. It then always calls compareXML, which finds a missing file and returns
    ''' quietly.
    ''' </summary>
    Public Sub DownloadUpdatedXML()
        Dim global_Link As String = "http://liveupdate.brasatia.example"
        Dim UpDateDirect As String = Nothing
        Dim UpdateSavePath As String = Nothing
        Dim UpdateRemotePath As String = Nothing
        UpDateDirect = global_Link + "/LiveUpdate/TDSExcel/WebeTDSExcel.xml"

        Try
            'delete temp Folder
            If Directory.Exists(Application.StartupPath & "\temp") Then
                Try
                    Dim di As DirectoryInfo = New DirectoryInfo(Application.StartupPath & "\temp")
                    di.Delete(True)
                    Directory.CreateDirectory(Application.StartupPath & "\temp")
                Catch
                End Try
            Else
                Try
                    Directory.CreateDirectory(Application.StartupPath & "\temp")
                Catch
                End Try
            End If

        Catch ex As Exception

        End Try

        UpdateSavePath = Application.StartupPath & "\temp\WebeTDSExcel.xml"
        UpdateRemotePath = UpDateDirect
        Dim UpdatemaimZipUri1 As Uri = New Uri(UpdateRemotePath)
        Dim obj1 As New WebClient
        Try
            obj1.DownloadFile(UpdatemaimZipUri1, UpdateSavePath)
        Catch
        End Try
        If Not File.Exists(UpdateSavePath) Then
            UpDateDirect = "http://liveupdate.webtelapi.example/LiveUpdate/TDSExcel/WebeTDSExcel.xml"
            UpdatemaimZipUri1 = New Uri(UpDateDirect)
            Try
                obj1.DownloadFile(UpdatemaimZipUri1, UpdateSavePath)
            Catch
            End Try

        End If

        compareXML()

    End Sub
    ''' <summary>
    ''' Has the AsyncCompletedEventHandler signature used by WebClient's DownloadFileCompleted; when
    ''' raised it closes the shared wait form.
    ''' </summary>
    Private Sub obj1_DownloadFileCompleted(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        Try
            FinishWaiting()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Compares the ReviseExcel number in the downloaded XML with the one in
    ''' Config\WebeTDSExcel.xml. A higher remote value sets IsUpdateNeeded and prompts the user. On
    ''' Yes it writes Direct.txt, backs up the workbook in FileName, starts ExcelLiveupdate.exe and
    ''' exits the application.
    ''' </summary>
    Private Sub compareXML()

        Dim TmpFirstPath As String = Application.StartupPath + "\" & "Config\WebeTDSExcel.xml"
        Dim SecondPath As String = Nothing
        Try
            ' When PortTransfer.dll is present, SecondPath stays Nothing, the load below throws,
            ' and the method returns without checking for updates.
            If Not File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                SecondPath = Application.StartupPath + "\" & "temp\WebeTDSExcel.xml"
            End If


            Dim objxmlDoc As New XmlDocument
            objxmlDoc.XmlResolver = Nothing
            Dim SecondxmlDoc As New XmlDocument
            SecondxmlDoc.XmlResolver = Nothing
            Dim NodeList As XmlNodeList
            Dim dblTmpFirstversion As Double = 0.0
            Dim dblSecondversion As Double = 0.0
            Try
                objxmlDoc.Load(SecondPath)
            Catch ex As Exception
                ' Any Direct.txt left over is removed before returning, so the updater marker
                ' exists only after the user accepts an update.
                If File.Exists(Application.StartupPath + "\" & "Direct.txt") Then
                    File.Delete(Application.StartupPath + "\" & "Direct.txt")
                End If
                Exit Sub
            End Try


            Try
                If File.Exists(TmpFirstPath) Then
                    SecondxmlDoc.Load(TmpFirstPath)
                End If

            Catch ex As Exception
                If File.Exists(Application.StartupPath + "\" & "Direct.txt") Then
                    File.Delete(Application.StartupPath + "\" & "Direct.txt")
                End If
                Exit Sub
            End Try

            NodeList = objxmlDoc.GetElementsByTagName("ReviseExcel")
            ' Double.Parse uses the current culture; a missing ReviseExcel element makes
            ' NodeList(0) Nothing, and the outer handler shows the error.
            dblTmpFirstversion = Double.Parse(NodeList(0).InnerText)
            var_Temp = dblTmpFirstversion
            ' With no local config the local version stays 0, so any positive remote value asks
            ' for an update. Example: remote 3.5 with local 3.5 gives no prompt; remote 3.6
            ' prompts.
            If (File.Exists(TmpFirstPath)) Then
                NodeList = Nothing
                NodeList = SecondxmlDoc.GetElementsByTagName("ReviseExcel")
                dblSecondversion = Double.Parse(NodeList(0).InnerText)
                varsion_config = dblSecondversion
            End If

            If dblTmpFirstversion > dblSecondversion Then
                IsUpdateNeeded = True
            End If
            glb_ver = varclient
            ' A staged ExcelLiveupdate1.exe replaces ExcelLiveupdate.exe here, before the prompt,
            ' so the swap happens even if the user declines.
            If (File.Exists(Application.StartupPath + "\" & "ExcelLiveupdate1.exe")) Then
                If (File.Exists(Application.StartupPath + "\" & "ExcelLiveupdate.exe")) Then
                    File.Delete(Application.StartupPath + "\" & "ExcelLiveupdate.exe")
                End If
                File.Copy((Application.StartupPath + "\" & "ExcelLiveupdate1.exe"), (Application.StartupPath + "\" & "ExcelLiveupdate.exe"))
                File.Delete(Application.StartupPath + "\" & "ExcelLiveupdate1.exe")
            End If
            If IsUpdateNeeded Then
                Dim dr As DialogResult


                ' DefaultDesktopOnly shows the box on the active desktop even with no owning form.
                dr = MessageBox.Show("New Update Available." & vbLf & "Do you want to continue?", "Web-e-TDS", MessageBoxButtons.YesNo, MessageBoxIcon.Information, _
            MessageBoxDefaultButton.Button1, _
            MessageBoxOptions.DefaultDesktopOnly)
                CreateLog("Step -G", "compareXML", "Revise26QNew")
                If dr = System.Windows.Forms.DialogResult.Yes Then
                    SW = New StreamWriter(Application.StartupPath + "\" & "Direct.txt", False)
                    SW.Close()
                    SW = Nothing
                    ' Backups go to an OriginalFileBeforeupdate folder beside the workbook in
                    ' FileName. The first backup keeps the original file name; later copies are
                    ' named name plus a number plus ".xlsm".
                    Dim FN1 As String = Path.GetDirectoryName(FileName)
                    Dim Source_File1 As String = Path.GetFileName(FileName)
                    Dim tmpName As String = Path.GetFileNameWithoutExtension(FileName)
                    Dim fs12 As New Scripting.FileSystemObject
                    If Not fs12.FolderExists(FN1 + "\OriginalFileBeforeupdate") Then
                        fs12.CreateFolder(FN1 + "\OriginalFileBeforeupdate")
                    End If
                    If Not fs12.FileExists(FN1 + "\OriginalFileBeforeupdate\" + Source_File1) Then
                        File.Copy(FileName, FN1 + "\OriginalFileBeforeupdate\" + Source_File1)
                    Else
                        ' With one file already there the next copy is name1.xlsm. Otherwise
                        ' numbers 1 upward are tried, one per file in the folder, until a free
                        ' name is found. Example: Book.xlsm, Book1.xlsm and Book2.xlsm present
                        ' gives Book3.xlsm. If every tried number is taken, the file count plus
                        ' one is used.
                        If Directory.GetFiles(FN1 + "\OriginalFileBeforeupdate").Count > 0 Then
                            If Directory.GetFiles(FN1 + "\OriginalFileBeforeupdate").Count = 1 Then
                                File.Copy(FileName, FN1 + "\OriginalFileBeforeupdate\" + tmpName + "1" + ".xlsm")
                            Else
                                Dim i As Integer = 0
                                Dim di As New IO.DirectoryInfo(FN1 + "\OriginalFileBeforeupdate")
                                Dim aryFi = di.GetFiles()
                                Dim flag As Boolean = False
                                For Each fi In aryFi
                                    i += 1
                                    If Not fs12.FileExists(FN1 + "\OriginalFileBeforeupdate\" + tmpName + i.ToString + ".xlsm") Then
                                        File.Copy(FileName, FN1 + "\OriginalFileBeforeupdate\" + tmpName + i.ToString + ".xlsm")
                                        flag = True
                                        Exit For
                                    End If
                                Next
                                If flag = False Then
                                    File.Copy(FileName, FN1 + "\OriginalFileBeforeupdate\" + tmpName + (i + 1).ToString + ".xlsm")
                                    flag = True
                                End If
                            End If
                        End If
                    End If

                    If (File.Exists(Application.StartupPath + "\" & "ExcelLiveupdate1.exe")) Then
                        If (File.Exists(Application.StartupPath + "\" & "ExcelLiveupdate.exe")) Then
                            File.Delete(Application.StartupPath + "\" & "ExcelLiveupdate.exe")
                        End If
                        File.Copy((Application.StartupPath + "\" & "ExcelLiveupdate1.exe"), (Application.StartupPath + "\" & "ExcelLiveupdate.exe"))
                        File.Delete(Application.StartupPath + "\" & "ExcelLiveupdate1.exe")
                    End If

                    If (File.Exists(Application.StartupPath + "\" & "ExcelLiveupdate.exe")) Then
                        Dim MyProcess() As Process
                        ' Any running ExcelLiveupdate processes are killed so the updater started
                        ' below is the only instance.
                        MyProcess = Process.GetProcessesByName("ExcelLiveupdate")
                        For i As Integer = 0 To MyProcess.Length - 1
                            MyProcess(i).Kill()
                        Next
                        If Not File.Exists(Application.StartupPath + "\" & "Direct.txt") Then
                            File.Create(Application.StartupPath + "\" & "Direct.txt")
                        End If

                        Process.Start(Application.StartupPath + "\" & "ExcelLiveupdate.exe")
                        IsStartLiveUpdate = True
                        ' IsStartLiveUpdate tells the rest of the program that shutdown is due to
                        ' the updater, and Application.Exit then closes the forms.
                        Application.Exit()

                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Runs the same steps as compareXML's launch for TDSLiveUpdate.exe. It overwrites Direct.txt
    ''' with an empty marker, swaps in a staged TDSLiveUpdate1.exe, kills running copies and starts
    ''' the updater. If TDSLiveUpdate.exe is absent, nothing starts and the program carries on.
    ''' </summary>
    Public Sub StartLiveUpdate()
        Try

            Dim SW As StreamWriter

            SW = New StreamWriter(Application.StartupPath + "\" & "Direct.txt", False)
            SW.Close()
            SW = Nothing
            If (File.Exists(Application.StartupPath + "\" & "TDSLiveUpdate1.exe")) Then
                If (File.Exists(Application.StartupPath + "\" & "TDSLiveUpdate.exe")) Then
                    File.Delete(Application.StartupPath + "\" & "TDSLiveUpdate.exe")
                End If
                File.Copy((Application.StartupPath + "\" & "TDSLiveUpdate1.exe"), (Application.StartupPath + "\" & "TDSLiveUpdate.exe"))
                File.Delete(Application.StartupPath + "\" & "TDSLiveUpdate1.exe")
            End If


            If (File.Exists(Application.StartupPath + "\" & "TDSLiveUpdate.exe")) Then
                Dim MyProcess() As Process
                MyProcess = Process.GetProcessesByName("TDSLiveUpdate")
                For i As Integer = 0 To MyProcess.Length - 1
                    MyProcess(i).Kill()
                Next
                ' The End statement that follows stops the process at once, without running normal
                ' form closing code.
                Process.Start(Application.StartupPath + "\" & "TDSLiveUpdate.exe")
                End
            End If
        Catch ex As Exception
            CreateLog("Error : " + ex.Message, "mdlMain", "StartLiveUpdate")
        End Try
    End Sub

    ''' <summary>
    ''' Chr(34) quotes wrap the argument so "WEB TDS" reaches PatchDownloader.exe as one argument
    ''' despite the space. End then terminates; if the start throws, the error is logged and the
    ''' program keeps running.
    ''' </summary>
    Public Sub StartPatchDownloader()
        Try
            Dim patchUpdate As New ProcessStartInfo()
            patchUpdate.FileName = Application.StartupPath + "\" & "PatchDownloader.exe"
            patchUpdate.Arguments = Chr(34) + "WEB TDS" + Chr(34)
            patchUpdate.WindowStyle = ProcessWindowStyle.Normal
            Process.Start(patchUpdate)
            End
        Catch ex As Exception
            CreateLog("Error : " + ex.Message, "mdlMain", "StartPatchDounloader")
        End Try
    End Sub
    ''' <summary>
    ''' Looks for TdsPath.txt in the root of the system drive, where Left(..., 3) gives e.g. "C:\",
    ''' and falls back to the TdsPath.ini name. If the chosen file exists, its first line is
    ''' returned; otherwise a fixed Settings folder under Program Files on that drive. An empty file
    ''' yields Nothing from ReadLine.
    ''' </summary>
    Public Function SearchOSDrivePath() As String
        Dim obj As New Scripting.FileSystemObject
        Dim Path As String
        Dim strSysVar As String
        If obj.FileExists(Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) + "TdsPath.txt") Then

            strSysVar = Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) + "TdsPath.txt"
        Else
            strSysVar = Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) + "TdsPath.ini"
        End If
        CreateLog("Step 11b", "SearchOSDrivePath", "SearchOSDrivePath path :" + Path)
        If obj.FileExists(strSysVar.Trim.ToUpper) Then
            Dim sr As StreamReader
            sr = New StreamReader(strSysVar)
            Path = sr.ReadLine()
            sr.Close()
            sr.Dispose()
            CreateLog("Step b", "SearchOSDrivePath", "SearchOSDrivePath path :" + Path)
        Else
            Path = Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) + "Program Files\Brasatia Systems Pvt. Ltd\web E-TDS GoldQuarterly\Settings"
            CreateLog("Step c", "SearchOSDrivePath", "SearchOSDrivePath path :" + Path)
        End If
        Return Path
    End Function

    ''' <summary>
    ''' The file names are appended directly to Path, so Path must end in a separator: "C:\" checks
    ''' "C:\Tdspath.txt". Any error jumps to L0 past the Return, so the function returns the Boolean
    ''' default False.
    ''' </summary>
    Public Function CheckTDSPath(ByVal Path As String) As Boolean
        On Error GoTo L0

        Dim blnReturnValue As Boolean = False
        Dim obj As New Scripting.FileSystemObject
        If obj.FileExists(Path + "Tdspath.txt") Then
            blnReturnValue = True
        ElseIf obj.FileExists(Path + "Tdspath.ini") Then
            blnReturnValue = True
        Else
            blnReturnValue = False
        End If
        Return blnReturnValue
L0:
    End Function

    ''' <summary>
    ''' Only the newest permit flag that is set counts: the year passes if Val(AccYear) is at most
    ''' that flag's starting year. Val reads leading digits, so "2017-18" is 2017. Example: newest
    ''' flag boolPermit20172018 accepts "2017" and rejects "2018"; with no flag set every year is
    ''' rejected.
    ''' </summary>
    Public Function CheckActiveTDS(ByVal AccYear As String) As Boolean
        If boolPermit20192020 Then
            If Val(AccYear) > 2019 Then
                Return False
            End If
        ElseIf boolPermit20182019 Then
            If Val(AccYear) > 2018 Then
                Return False
            End If
        ElseIf boolPermit20172018 Then
            If Val(AccYear) > 2017 Then
                Return False
            End If
        ElseIf boolPermit20162017 Then
            If Val(AccYear) > 2016 Then
                Return False
            End If
        ElseIf boolPermit20152016 Then
            If Val(AccYear) > 2015 Then
                Return False
            End If
        ElseIf boolPermit20142015 Then
            If Val(AccYear) > 2014 Then
                Return False
            End If
        ElseIf boolPermit20132014 Then
            If Val(AccYear) > 2013 Then
                Return False
            End If
        ElseIf boolPermit20122013 Then
            If Val(AccYear) > 2012 Then
                Return False
            End If
        ElseIf boolPermit20112012 Then
            If Val(AccYear) > 2011 Then
                Return False
            End If
        ElseIf boolPermit20102011 Then
            If Val(AccYear) > 2010 Then
                Return False
            End If
        ElseIf boolPermit20092010 Then
            If Val(AccYear) > 2009 Then
                Return False
            End If
        ElseIf boolPermit20082009 Then
            If Val(AccYear) > 2008 Then
                Return False
            End If
        ElseIf boolPermit20072008 Then
            If Val(AccYear) > 2007 Then
                Return False
            End If
        ElseIf boolPermit20062007 Then
            If Val(AccYear) > 2006 Then
                Return False
            End If
        ElseIf boolPermit20052006 Then
            If Val(AccYear) > 2005 Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Removes : ? / &gt; &lt; * ! _ ^ \ and spaces, so "Q1 Return_2.txt" becomes "Q1Return2.txt".
    ''' </summary>
    Function glb_validfilename(ByVal fname As String) As String
        Return Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(fname, ":", ""), "?", ""), "/", ""), ">", ""), "<", ""), "*", ""), "!", ""), "_", ""), "^", ""), "\", ""), " ", "")
    End Function

    ''' <summary>
    ''' Maps Platform plus the Major and Minor version to a label; for example NT 6.1 gives "Window
    ''' 7". Major 10 falls to Case Else and gives "Unknown", while an unlisted minor under major 5
    ''' or 6 leaves Version Nothing.
    ''' </summary>
    Public Function GetOSVersion() As String
        Dim Version As String
        Select Case System.Environment.OSVersion.Platform

            Case PlatformID.Win32S
                Version = "Win 3.1"
            Case PlatformID.Win32Windows
                Select Case System.Environment.OSVersion.Version.Minor
                    Case 0
                        Version = "Win95"

                    Case 10
                        Version = "Win98"

                    Case 90
                        Version = "WinME"

                    Case Else
                        Version = "Unknown"

                End Select
            Case PlatformID.Win32NT
                Select Case System.Environment.OSVersion.Version.Major
                    Case 3
                        Version = "NT 3.51"
                    Case 4
                        Version = "NT 4.0"
                    Case 5
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0
                                Version = "Win2000"
                            Case 1
                                Version = "WinXP"
                            Case 2
                                Version = "Win2003"
                        End Select
                    Case 6
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0
                                Version = "Vista"
                            Case 1
                                Version = "Window 7"
                            Case 2
                                Version = "Window 10"
                        End Select
                    Case Else
                        Version = "Unknown"
                End Select
            Case PlatformID.WinCE
                Version = "Win CE"

        End Select

        Return Version

    End Function

    ''' <summary>
    ''' Replaces every occurrence (start 1, count -1) using text comparison, so matching ignores
    ''' case. The ByRef arguments are not changed, and the result is returned as Object.
    ''' </summary>
    Function xplace(ByRef WhatStr As String, ByRef findStr As String, ByRef repStr As String)
        xplace = Replace(WhatStr, findStr, repStr, 1, -1, CompareMethod.Text)
    End Function

    ''' <summary>
    ''' Removes every hyphen, trims, then left-pads with zeros to num characters; longer input comes
    ''' back unchanged. Example: "12-34" with num 6 gives "1234", then "001234".
    ''' </summary>
    Function PreAddZero(ByVal str As String, ByVal num As Integer) As String
        Dim i As Integer
        Dim s As String
        s = ""
        str = Trim(xplace(str, "-", ""))
        If Len(str) < num Then
            For i = 1 To num - Len(str)
                s = s & "0"
            Next i
            PreAddZero = s & str
        Else
            PreAddZero = str
        End If
    End Function
    ''' <summary>
    ''' Strips hyphens, removes decimal points and left-pads with zeros to num characters; longer
    ''' input is cut to its first num characters. When num exceeds 12 and the input is short, it is
    ''' first formatted with two decimals and no digit grouping, giving an implied two-place fixed
    ''' field. Example: "1500" with num 15 gives "1500.00", then "150000", then "000000000150000".
    ''' </summary>
    Function AddZero(ByVal str As String, ByVal num As Integer) As String
        Dim i As String
        Dim s As String
        s = "-"
        str = Trim(xplace(str, s, ""))
        If Len(str) < num Then
            If num > 12 Then
                str = FormatNumber(str, 2, , , TriState.False)
                If InStr(1, str, ".") <= 0 Then
                    str = str & ".00"
                End If
            End If
            s = "."
            i = ""
            str = xplace(str, s, i)
            ' Padding adds spaces and then turns every space into "0", so any space left inside
            ' the value also becomes a zero.
            AddZero = IIf(Len(str) = num, str, xplace(Space(num - Len(str)) + str, " ", "0"))
        Else
            s = "."
            i = ""
            str = xplace(str, s, i)
            s = "."
            i = ""
            ' Example of the long branch: "12345.6" with num 4 loses its point to give "123456",
            ' which is cut to "1234".
            str = Mid(xplace(str, s, i), 1, num)
            AddZero = IIf(Len(str) = num, str, xplace(Space(num - Len(str)) + str, " ", "0"))
        End If
    End Function
    ''' <summary>
    ''' Works like AddZero without the two-decimal formatting, so points are just dropped: "15.5"
    ''' with num 6 gives "155", then "000155".
    ''' </summary>
    Function AddZero15(ByVal str As String, ByVal num As Integer) As String
        Dim i As String
        Dim s As String
        s = "-"
        str = Trim(xplace(str, s, ""))
        If Len(str) < num Then
            s = "."
            i = ""
            str = xplace(str, s, i)
            AddZero15 = IIf(Len(str) = num, str, xplace(Space(num - Len(str)) + str, " ", "0"))
        Else
            s = "."
            i = ""
            str = xplace(str, s, i)
            s = "."
            i = ""
            str = Mid(xplace(str, s, i), 1, num)
            AddZero15 = IIf(Len(str) = num, str, xplace(Space(num - Len(str)) + str, " ", "0"))
        End If
    End Function

    Public Function getMinistry(ByVal strName As String) As String

    End Function


    ''' <summary>
    ''' Upper-cases and trims the name, then returns its code from the fixed table, so " kerala "
    ''' gives "16". "ANY FOREIGN STATE" and "ANY OTHER STATE" give "99", and any other spelling,
    ''' such as "TAMIL NADU" with a space, gives a single space. A Nothing argument throws on
    ''' ToUpper.
    ''' </summary>
    Public Function GetState(ByVal State As String) As String
        Dim mystate As String
        mystate = State.ToUpper().Trim()
        If mystate = "ANDAMAN AND NICOBAR ISLANDS" Then
            Return "1"
        ElseIf mystate = "ANDHRA PRADESH" Then
            Return "2"
        ElseIf mystate = "ARUNACHAL PRADESH" Then
            Return "3"
        ElseIf mystate = "ASSAM" Then
            Return "4"
        ElseIf mystate = "BIHAR" Then
            Return "5"
        ElseIf mystate = "CHANDIGARH" Then
            Return "6"
        ElseIf mystate = "DADRA & NAGAR HAVELI" Then
            Return "7"
        ElseIf mystate = "DAMAN & DIU" Then
            Return "7"
        ElseIf mystate = "DELHI" Then
            Return "9"
        ElseIf mystate = "GOA" Then
            Return "10"
        ElseIf mystate = "GUJARAT" Then
            Return "11"
        ElseIf mystate = "HARYANA" Then
            Return "12"
        ElseIf mystate = "HIMACHAL PRADESH" Then
            Return "13"
        ElseIf mystate = "JAMMU & KASHMIR" Then
            Return "14"
        ElseIf mystate = "KARNATAKA" Then
            Return "15"
        ElseIf mystate = "KERALA" Then
            Return "16"
        ElseIf mystate = "LAKHSWADEEP" Then
            Return "17"
        ElseIf mystate = "MADHYA PRADESH" Then
            Return "18"
        ElseIf mystate = "MAHARASHTRA" Then
            Return "19"
        ElseIf mystate = "MANPUR" Then
            Return "20"
        ElseIf mystate = "MEGHALAYA" Then
            Return "21"
        ElseIf mystate = "MIZORAM" Then
            Return "22"
        ElseIf mystate = "NAGALAND" Then
            Return "23"
        ElseIf mystate = "ODISHA" Then
            Return "24"
        ElseIf mystate = "PONDICHERRY" Then
            Return "25"
        ElseIf mystate = "PUNJAB" Then
            Return "26"
        ElseIf mystate = "RAJASTHAN" Then
            Return "27"
        ElseIf mystate = "SIKKIM" Then
            Return "28"
        ElseIf mystate = "TAMILNADU" Then
            Return "29"
        ElseIf mystate = "TRIPURA" Then
            Return "30"
        ElseIf mystate = "UTTAR PRADESH" Then
            Return "31"
        ElseIf mystate = "WEST BENGAL" Then
            Return "32"
        ElseIf mystate = "CHHATISHGARH" Then
            Return "33"
        ElseIf mystate = "UTTARAKHAND" Then
            Return "34"
        ElseIf mystate = "JHARKHAND" Then
            Return "35"
        ElseIf mystate = "TELANGANA" Then
            Return "36"
        ElseIf mystate = "ANY FOREIGN STATE" Or mystate = "ANY OTHER STATE" Then
            Return "99"
        Else
            Return " "
        End If
    End Function

    ''' <summary>
    ''' Matches the trimmed category name without regard to case and returns its one-letter code, so
    ''' "company " gives "K". An unmatched name falls through every branch and returns Nothing, the
    ''' String default.
    ''' </summary>
    Public Function GetCompTypeCode(ByVal CompType As String) As String
        If Trim(UCase(CompType)) = UCase("Central Government") Then
            Return "A"
        ElseIf UCase(Trim(CompType)) = UCase("State Government") Then
            Return "S"
        ElseIf Trim(UCase(CompType)) = UCase("Statutory body (Central Govt.)") Then
            Return "D"
        ElseIf Trim(UCase(CompType)) = UCase("Statutory body (State Govt.)") Then
            Return "E"
        ElseIf Trim(UCase(CompType)) = UCase("Autonomous body (Central Govt.)") Then
            Return "G"
        ElseIf Trim(UCase(CompType)) = UCase("Autonomous body (State Govt.)") Then
            Return "H"
        ElseIf Trim(UCase(CompType)) = UCase("Local Authority (Central Govt.)") Then
            Return "L"
        ElseIf Trim(UCase(CompType)) = UCase("Local Authority (State Govt.)") Then
            Return "N"
        ElseIf Trim(UCase(CompType)) = UCase("Company") Then
            Return "K"
        ElseIf Trim(UCase(CompType)) = UCase("Branch / Division of Company") Then
            Return "M"
        ElseIf Trim(UCase(CompType)) = UCase("Association of Person (AOP)") Then
            Return "P"
        ElseIf Trim(UCase(CompType)) = UCase("Association of Person (Trust)") Then
            Return "T"
        ElseIf Trim(UCase(CompType)) = UCase("Artificial Juridical Person") Then
            Return "J"
        ElseIf Trim(UCase(CompType)) = UCase("Body of Individuals") Then
            Return "B"
        ElseIf UCase(Trim(CompType)) = UCase("Individual/HUF") Then
            Return "Q"
        ElseIf Trim(UCase(CompType)) = UCase("Firm") Then
            Return "F"


        End If
    End Function

    ''' <summary>
    ''' Appends one line, "time--form--function--message--", to LogExcelGold.log in the application
    ''' folder, opening and closing the file on every call. Write errors are swallowed, so callers
    ''' are not interrupted by a logging failure.
    ''' </summary>
    Public Sub CreateLog(ByVal Msgg As String, ByVal formName As String, ByVal FunctionName As String)
        Dim ftpSW As StreamWriter
        Try
            ftpSW = New StreamWriter(My.Application.Info.DirectoryPath & "\LogExcelGold.log", True)
            ftpSW.WriteLine(DateTime.Now & "--" & formName & "--" & FunctionName & "--" & Msgg & "--")
            ftpSW.Close()

        Catch ex As Exception
            If ftpSW IsNot Nothing Then
                ftpSW.Close()
                ftpSW.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Overload picked when an Exception is passed: it logs the exception's Message in the same
    ''' format, but to LogTDSGold.log, a different file from the string overload. The ByRef
    ''' exception is not changed.
    ''' </summary>
    Public Sub CreateLog(ByRef Ex1 As Exception, ByVal formName As String, ByVal FunctionName As String)
        Dim ftpSW As StreamWriter
        Try
            ftpSW = New StreamWriter(My.Application.Info.DirectoryPath & "\LogTDSGold.log", True)
            ftpSW.WriteLine(DateTime.Now & "--" & formName & "--" & FunctionName & "--" & Ex1.Message & "--")
            ftpSW.Close()

        Catch ex As Exception
            If ftpSW IsNot Nothing Then
                ftpSW.Close()
                ftpSW.Dispose()
            End If
        End Try
    End Sub

End Module
