Imports System.IO
Imports System.Xml
Imports System.Net
Imports System.Net.Http

Partial Module mdlregistrationcheck


    ''' <summary>
    ''' Keeps shared licensing and setup state, and talks to a remote web service to record filing
    ''' summaries and to ask whether a key is blocked. Each answer is cached in a local marker file
    ''' so later offline runs can fall back on it. PostDeducteeDetails writes Settings\FilePrem.enc,
    ''' which CheckPremium reads back whenever the service fails. BlockPiracyByService either trusts
    ''' two block marker files or asks the service through IsCdKeyBlockByService, which reads proxy
    ''' settings from getproxySettingCDblock. RegistrationCheck and its helpers record the install
    ''' path in a TDSPath file at a drive root, and RectifyActivatedYear merges a locally read
    ''' activation year with the service's.
    ''' </summary>
    Public blFindpath As Boolean
    Public NoofUser As String
    Public sw_txt As System.IO.StreamWriter
    Public i As Integer
    Public r As Integer
    Public c As Integer
    Public IsCombo As Boolean
    Public ServerDotnet As Boolean
    Public InstallLocation As String
    ''' <summary>
    ''' One flag for each consecutive year pair, from 2005-2006 through 2026-2027.
    ''' </summary>
    Public boolPermit20052006 As Boolean
    Public boolPermit20062007 As Boolean
    Public boolPermit20072008 As Boolean
    Public boolPermit20082009 As Boolean
    Public boolPermit20092010 As Boolean
    Public boolPermit20102011 As Boolean
    Public boolPermit20112012 As Boolean
    Public boolPermit20122013 As Boolean
    Public boolPermit20132014 As Boolean
    Public boolPermit20142015 As Boolean
    Public boolPermit20152016 As Boolean
    Public boolPermit20162017 As Boolean
    Public boolPermit20172018 As Boolean
    Public boolPermit20182019 As Boolean
    Public boolPermit20192020 As Boolean
    Public boolPermit20202021 As Boolean
    Public boolPermit20212022 As Boolean
    Public boolPermit20222023 As Boolean
    Public boolPermit20232024 As Boolean
    Public boolPermit20242025 As Boolean
    Public boolPermit20252026 As Boolean
    Public boolPermit20262027 As Boolean
    

    Public Glb_ConStr As String
    Public Glb_TDSType As String
    Public Glb_SQLType As String
    Public intAsk As Integer
    Public IsMultiUser As Boolean
    Public GetCDKey As String
    
    Public Global_TANNo As String = ""
    ''' <summary>
    ''' Reports one filing summary to the web service and returns True only if the service answers
    ''' 1. The TAN is read from cell (0,1) of sheetDeductor. On a reply with an empty ErrorMsg, the
    ''' result is cached to Settings\FilePrem.enc. On a service error message or any exception, the
    ''' last cached value from CheckPremium is returned instead, so an offline run keeps the
    ''' previous answer.
    ''' </summary>
    Public Function PostDeducteeDetails(strCompanyName As String, strQtr As String, strTdsReturnForm As String, RowCount As Double) As Boolean
        Dim bResult As Boolean = False
        Try
            ' The protocol is set process-wide on ServicePointManager, so it also applies to every
            ' later request this application makes.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            Dim TanNo As String = sheetDeductor.Cells(0, 1).DisplayText.ToString
            Dim ErrorMsg As String = ""
            Dim obj As New ExcelTestVB.com.lansavia.www.Service1
            Dim objAuthHeader As New ExcelTestVB.com.lansavia.www.AuthHeader
            objAuthHeader.UserName = "YOUR_SERVICE_USERNAME"
            objAuthHeader.Password = "YOUR_SERVICE_PASSWORD"
            obj.AuthHeaderValue = objAuthHeader
            ' The timeout is in milliseconds: 60000 is 60 seconds, after which the call throws and
            ' the catch returns the cached value.
            obj.Timeout = 60000
            CreateLog("TANNo : " + TanNo + " , GetCDKey = " + Global_CDKey, "mdlregistrationcheck", "PostDeducteeDetails")
            Dim objTDSData As New ExcelTestVB.com.lansavia.www.TDSData()
            objTDSData.CDKey = "YOUR_CD_KEY"
            objTDSData.name = strCompanyName
            ' A non-numeric quarter such as "Q1" makes Convert.ToInt32 throw, which also lands in
            ' the catch and returns the cached value.
            objTDSData.quarter = Convert.ToInt32(strQtr)
            objTDSData.tan = TanNo
            ' For example, a form of "24Q" is sent as "C_24Q E".
            objTDSData.tdsreturn = "C_" + strTdsReturnForm + " E"
            objTDSData.year = Global_FYear
            objTDSData.rowcount = RowCount
            ' Only a reply equal to 1 counts as True; 0 or any other number gives False.
            bResult = IIf(Convert.ToInt16(obj.LogTdsDetail(objTDSData, ErrorMsg)) = 1, True, False)
            If ErrorMsg.Length = 0 Then
                CreateLog("Saved Successfully", "mdlMain", "PostDeducteeDetails")

                ' AppendAllText does not create directories, so the Settings folder must exist
                ' before the cache file is written.
                If (Not System.IO.Directory.Exists(Application.StartupPath + "\Settings")) Then
                    System.IO.Directory.CreateDirectory(Application.StartupPath + "\Settings")
                End If

                ' The old file is deleted because AppendAllText appends. Without the delete, a
                ' second run would leave "TrueFalse", and CheckPremium would then read False. If
                ' the delete fails, the write below is skipped and the old value stays.
                If File.Exists(Application.StartupPath + "\Settings\FilePrem.enc") Then
                    Try
                        File.Delete(Application.StartupPath + "\Settings\FilePrem.enc")
                    Catch ex As Exception

                    End Try
                End If

                If Not File.Exists(Application.StartupPath + "\Settings\FilePrem.enc") Then
                    File.AppendAllText(Application.StartupPath + "\Settings\FilePrem.enc", bResult.ToString)
                End If
                CreateLog("File Created Successfully", "mdlMain", "PostDeducteeDetails")
            Else
                CreateLog("errormsg = " + ErrorMsg, "mdlMain", "PostDeducteeDetails")
                ' The service reported an error, so the last cached answer is used instead of the
                ' service's reply.
                bResult = CheckPremium()
            End If
        Catch ex As Exception
            CreateLog("Exception = " + ex.Message, "mdlMain", "PostDeducteeDetails")
            bResult = CheckPremium()
        End Try

        Return bResult
    End Function
    ''' <summary>
    ''' Returns True only when the cache file's trimmed, lower-cased text is exactly "true".
    ''' bResult.ToString writes "True", which matches after ToLower. A missing file, a read error or
    ''' any other text gives False.
    ''' </summary>
    Public Function CheckPremium() As Boolean
        Dim bResult As Boolean = False
        Try
            If File.Exists(Application.StartupPath + "\Settings\FilePrem.enc") Then
                bResult = IIf(File.ReadAllText(Application.StartupPath + "\Settings\FilePrem.enc").Trim().ToLower() = "true", True, False)
            End If
        Catch ex As Exception

        End Try

        Return bResult
    End Function
    ''' <summary>
    ''' DBNull and Nothing map to a single space, not an empty string. Strings pass through
    ''' unchanged, and a Boolean becomes "1" or "0". Numeric types go through Str, which adds a
    ''' leading space before non-negative numbers, so Str(5) is " 5". A Date relies on implicit
    ''' conversion to String. Any other type, such as Byte, falls past every branch and returns
    ''' Nothing.
    ''' </summary>
    Public Function NullCheckString(ByVal NewVal As Object) As String

        If TypeOf (NewVal) Is System.DBNull OrElse NewVal Is Nothing Then
            Return " "
        ElseIf TypeOf (NewVal) Is String Then
            Return NewVal
        ElseIf TypeOf (NewVal) Is Date Then
            Return NewVal
        ElseIf TypeOf (NewVal) Is Boolean Then
            If NewVal = True Then
                Return "1"
            Else
                Return "0"
            End If
        ElseIf TypeOf (NewVal) Is Integer Or TypeOf (NewVal) Is Decimal Or TypeOf (NewVal) Is Long Or TypeOf (NewVal) Is Double Or TypeOf (NewVal) Is Single Or TypeOf (NewVal) Is Int64 Or TypeOf (NewVal) Is Int32 Or TypeOf (NewVal) Is Int16 Or TypeOf (NewVal) Is SByte Then
            Return Str(NewVal)
        End If
    End Function

    Public IsActivated As Boolean = True
    Public IsComboSingleUser As Boolean = False
    ''' <summary>
    ''' Returns True when the key is treated as blocked. When offline, the result rests on the
    ''' marker files: if WinTD.enc exists in the system folder or RegTD.enc exists under Settings,
    ''' it returns True, otherwise False. When online, the service decides. On a block, both markers
    ''' are created so later offline runs still report the block.
    ''' </summary>
    Public Function BlockPiracyByService(ByVal cdkey As String) As Boolean
        CreateLog("Key=" + cdkey, "mdlregistrationcheck", "BlockPiracy")
        If IsInternetAvailable() = False Then
            Try
                If File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\WinTD.enc") Then
                    Return True
                End If
            Catch ex As Exception

            End Try
            Try
                If File.Exists(My.Application.Info.DirectoryPath + "\Settings\RegTD.enc") Then
                    Return True
                End If
            Catch ex As Exception

            End Try
            CreateLog("IsInternetAvailable=false", "mdlregistrationcheck", "BlockPiracy")

            Return False
        Else
            CreateLog("IsInternetAvailable=true", "mdlregistrationcheck", "BlockPiracy")
            If IsCdKeyBlockByService(cdkey) = True Then
                CreateLog("IsCdKeyBlockByService=true", "mdlregistrationcheck", "BlockPiracy")
                Try
                    ' Each marker is created in its own Try, so a failure on one, such as no write
                    ' access to the system folder, does not stop the other from being written.
                    File.Create(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\WinTD.enc", 9999)
                Catch ex As Exception

                End Try
                Try
                    File.Create(My.Application.Info.DirectoryPath + "\Settings\RegTD.enc", 9999)
                Catch ex As Exception

                End Try
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Asks the service's CdkeyBlock whether the key is blocked, going through a proxy if one is
    ''' configured. After any successful reply, both markers are deleted and IsValidCDXml is set.
    ''' This lets an unblocked key clear an earlier block, while BlockPiracyByService recreates the
    ''' markers on a block. If the call throws, for example on network failure or timeout, the
    ''' function falls back on the markers as in the offline path.
    ''' </summary>
    Private Function IsCdKeyBlockByService(ByVal cdkey As String) As Boolean
        Dim obj As New ExcelTestVB.com.lansavia.www.Service1
        Dim objAuthHeader As New ExcelTestVB.com.lansavia.www.AuthHeader
        Try

            objAuthHeader.UserName = "YOUR_BLOCK_SERVICE_USERNAME"
            objAuthHeader.Password = "YOUR_BLOCK_SERVICE_PASSWORD"
            obj.AuthHeaderValue = objAuthHeader
            Dim strProxyAddress As String = ""
            Dim strProxyPort As Integer = 0
            Dim strUserName As String = ""
            Dim strPassword As String = ""
            getproxySettingCDblock(Application.StartupPath, strProxyAddress, strProxyPort, strUserName, strPassword)
            If strProxyAddress.Length > 0 And strProxyPort > 0 Then
                Dim proxy = New WebProxy("http://" & strProxyAddress & ":" & strProxyPort)
                proxy.Credentials = CredentialCache.DefaultCredentials
                obj.Proxy = proxy
            End If
            Dim IsBlockByService As Boolean = obj.CdkeyBlock(cdkey)
            Try
                If File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\WinTD.enc") Then
                    File.Delete(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\WinTD.enc")
                End If
            Catch ex As Exception
            End Try
            Try
                If File.Exists(My.Application.Info.DirectoryPath + "\Settings\RegTD.enc") Then
                    File.Delete(My.Application.Info.DirectoryPath + "\Settings\RegTD.enc")
                End If
            Catch x As Exception
            End Try
            IsValidCDXml = True
            Return IsBlockByService
        Catch ex As Exception

            CreateLog("Exception = " + ex.Message, "mdlregistrationcheck", "IsCdKeyBlockByService")
            Try
                If File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\WinTD.enc") Then
                    Return True
                End If
            Catch ex2 As Exception

            End Try
            Try
                If File.Exists(My.Application.Info.DirectoryPath + "\Settings\RegTD.enc") Then
                    Return True
                End If
            Catch x As Exception
            End Try
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Fills its ByRef arguments from the root/name, root/port, root/username and root/password
    ''' nodes of Settings\proxySetting.xml. Each node is read in its own Try, so a missing node,
    ''' where SelectSingleNode yields Nothing and the read throws, blanks only that value. If the
    ''' file is absent, all values come back blank or zero.
    ''' </summary>
    Private Function getproxySettingCDblock(ByVal path As String, ByRef name As String, ByRef port As Integer, ByRef uname As String, ByRef pwd As String)
        Dim proxypath As String = path + "\\Settings\\proxySetting.xml"
        Try
            If File.Exists(proxypath) Then
                Dim doc As XmlDocument = New XmlDocument()
                ' With no resolver, the parser does not fetch external DTDs or entities while
                ' loading.
                doc.XmlResolver = Nothing
                doc.Load(proxypath)
                Try
                    Dim nodeName As XmlNode = doc.SelectSingleNode("root/name")
                    name = nodeName.InnerXml
                Catch ex As Exception
                    name = ""
                End Try

                Try
                    Dim nodePort As XmlNode = doc.SelectSingleNode("root/port")
                    ' ToInt16 makes a non-numeric value, or one above 32767, throw, so the port
                    ' becomes 0 and the caller skips the proxy.
                    port = Convert.ToInt16(nodePort.InnerXml)
                Catch ex As Exception
                    port = 0
                End Try

                Try
                    Dim nodeUname As XmlNode = doc.SelectSingleNode("root/username")
                    uname = nodeUname.InnerXml
                Catch ex As Exception
                    uname = ""
                End Try

                Try
                    Dim nodePwd As XmlNode = doc.SelectSingleNode("root/password")
                    pwd = nodePwd.InnerXml
                Catch ex As Exception
                    pwd = ""
                End Try
            Else
                name = ""
                port = 0
                uname = ""
                pwd = ""
            End If
        Catch ex As Exception
            CreateLog(ex.Message, "mdlregistrationcheck", "getproxySettingCDblock")

        End Try

    End Function
    Public IsValidCDXml As Boolean = False


    Public client As HttpClient = New HttpClient()
    Public WebLogin_core As Boolean = False


    ''' <summary>
    ''' If SetLoginYearPrecedence accepts ospath, the TDSPath file at that drive's root is checked
    ''' against ospath or created. Left(ospath, 3) gives "D:\" for the existence test, and
    ''' Left(ospath, 2) gives "D:", so the files become "D:\TDSPath.txt".
    ''' </summary>
    Public Function RegistrationCheck(ByVal ospath As String, ByVal route As Integer) As Boolean

        If SetLoginYearPrecedence(ospath) = True Then
            If CheckTDSPath(Microsoft.VisualBasic.Left(ospath, 3)) = True Then
                CheckPathInTdsFile(Microsoft.VisualBasic.Left(ospath, 2), ospath)
            Else
                CreateTdsFilePath(Microsoft.VisualBasic.Left(ospath, 2), ospath)
            End If
        Else
            ' Route 1 retries once with TdsPath.ini at the root of the OS drive as route 2. Route
            ' 2 goes to the file picker instead, so the retry cannot loop on itself.
            If CStr(MsgBox("Web E TDS path does not found. Do want to select activated Web E TDS path", MsgBoxStyle.YesNo + MsgBoxStyle.Information, Nothing)) = vbYes Then
                If route = 1 Then
                    Dim dresult As Boolean = RegistrationCheck(Microsoft.VisualBasic.Left(SearchOSDrivePath(), 3) & "TdsPath.ini", 2)
                Else
                    Dim bResult As Boolean = AskForActivateSoftware()
                End If
            End If

        End If
    End Function

    ''' <summary>
    ''' Reads the first line of TDSPath.txt, or of TDSPath.ini when no .txt exists, and compares it
    ''' with Path. On a mismatch, the file is deleted and a fresh TDSPath.txt is written, so a
    ''' replaced .ini is never read again. Any error, such as neither file existing, jumps to skip
    ''' and returns silently.
    ''' </summary>
    Public Function CheckPathInTdsFile(ByVal location As String, ByVal Path As String) As Boolean
        On Error GoTo skip
        Dim objFsoW As Scripting.FileSystemObject 'File System Object object, initiated as fso
        Dim txtstream As Scripting.TextStream
        Dim strRecentPath As String
        Dim StrFilepath As String

        objFsoW = New Scripting.FileSystemObject
        If objFsoW.FileExists(location & "\TDSPath.txt") Then
            StrFilepath = location & "\TDSPath.txt"
        Else
            StrFilepath = location & "\TDSPath.ini"
        End If

        Dim objReader As New System.IO.StreamReader(StrFilepath)

        strRecentPath = objReader.ReadLine
        objReader.Close()
        objReader.Dispose()
        If strRecentPath = Path Then

        Else
            Dim objFsoDelete As New Scripting.FileSystemObject
            System.IO.File.Delete(StrFilepath)
            CreateTdsFilePath(location, Path)
        End If

skip:
    End Function

    ''' <summary>
    ''' Overwrites location\TDSPath.txt with Path as a single line. Returns True on success and
    ''' False if the write throws, for example when the drive root is not writable.
    ''' </summary>
    Public Function CreateTdsFilePath(ByVal location As String, ByVal Path As String) As Boolean
        Dim objRegCom As Object


        Dim objFsoW As Scripting.FileSystemObject 'File System Object object, initiated as fso
        Dim txtstream As Scripting.TextStream
        Dim strRecentPath As String
        Dim StrFilepath As String

        objFsoW = New Scripting.FileSystemObject
        Try
            StrFilepath = location & "\TDSPath.txt"
            Dim sw As New System.IO.StreamWriter(StrFilepath)
            sw.WriteLine(Path)
            sw.Close()
            sw.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Exits at once when FileName is empty.
    ''' </summary>
    Public Function AskForActivateSoftware() As Boolean

        Dim ofd As OpenFileDialog
        Dim strSettingPath As String
        Dim fso As Scripting.FileSystemObject
        Dim fsoW As Scripting.FileSystemObject 'File System Object object, initiated as fso

        fso = New Scripting.FileSystemObject
        ofd = New OpenFileDialog
        ofd.Title = "Select Web E TDS Path which is activated"
        ofd.Filter = "Exe Files |*.exe"
        If ofd.FileName = "" Then
            Exit Function
        Else
            ' Cuts as many characters from the end of the file name as "/" plus the trimmed title
            ' has, then appends "\Settings".
            strSettingPath = Microsoft.VisualBasic.Left(ofd.FileName, Len(ofd.FileName) - Len("/" & Trim(ofd.Title))) & "\" & "Settings"
            ofd.Title = ""
            If fso.FolderExists(strSettingPath) Then
                RegistrationCheck(strSettingPath, 1)
            Else
                ' Asks again and recurses until the user answers No or a Settings folder is found.
                If CStr(MsgBox("Web E TDS path does not found. Do want to select activated Web E TDS path", MsgBoxStyle.YesNo + MsgBoxStyle.Information, Nothing)) = vbYes Then
                    AskForActivateSoftware()
                End If
            End If
        End If


    End Function
    ''' <summary>
    ''' Gets the registration value from getHashType on whichever auth library's DLL sits beside the
    ''' executable, with FExpress.dll taking precedence over ExpressDisk.dll. If neither DLL exists,
    ''' the result is "".
    ''' </summary>
    Public Function getRegistrationno() As String
        Dim strRegname As String
        Try
            If File.Exists(Application.StartupPath + "\FExpress.dll") Then
                Try
                    Dim oBasicAuth As ExtExpress.BasicAuth = New ExtExpress.BasicAuth(New String() {"YOUR_AUTH_KEY"})
                    strRegname = oBasicAuth.getHashType()
                Catch ex As Exception

                End Try
            ElseIf File.Exists(Application.StartupPath + "\ExpressDisk.dll") Then
                Try
                    Dim oBasicAuth As Express.BasicAuth = New Express.BasicAuth(New String() {"YOUR_AUTH_KEY"})
                    strRegname = oBasicAuth.getHashType()
                Catch ex As Exception

                End Try
            Else
                strRegname = ""
            End If
            ' A blank first result triggers one more attempt under the same rules. If both
            ' attempts throw, strRegname is still Nothing, so Trim throws and the outer catch
            ' makes the function return Nothing.
            If strRegname.Trim.Length = 0 Then
                If File.Exists(Application.StartupPath + "\FExpress.dll") Then
                    Try
                        Dim oBasicAuth As ExtExpress.BasicAuth = New ExtExpress.BasicAuth(New String() {"YOUR_AUTH_KEY"})
                        strRegname = oBasicAuth.getHashType()
                    Catch ex As Exception

                    End Try
                ElseIf File.Exists(Application.StartupPath + "\ExpressDisk.dll") Then
                    Try
                        Dim oBasicAuth As Express.BasicAuth = New Express.BasicAuth(New String() {"YOUR_AUTH_KEY"})
                        strRegname = oBasicAuth.getHashType()
                    Catch ex As Exception

                    End Try
                End If
            End If
            getRegistrationno = strRegname

        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Sets AlreadyFyear to the activated year. The local registration info is read first; if it
    ''' yields 0, the incoming AlreadyFyear is kept. When online, the service is then asked, and its
    ''' year wins when it is above 0. For example, with a file year of 0, an incoming 2023 and no
    ''' internet, ActivedYear stays -1 and the result is 2023.
    ''' </summary>
    Public Sub RectifyActivatedYear(ByRef AlreadyFyear As Double, ByVal CDId As String, ByVal RegNo As String)
        Dim ActivedYear As Double = -1
        Dim NoOfUser As Integer = -1
        Dim FileyearInfo As Double = 0
        Dim FileNoOfUserInfo As Integer = 0

        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = False
        Try
            Dim ctrl As New Controllar.Ctrl_Login
            ' The mode passed is "MC" for a combo multi-user setup, "M" for any other multi-user
            ' setup, and "" otherwise.
            ctrl.ReadRegistrationInfo(FileyearInfo, FileNoOfUserInfo, IIf(Glb_TDSType = "MULTIUSER", IIf(IsCombo, "MC", "M"), "").ToString, RegNo)
            CreateLog("Start", "RectifyActivatedYear 4", "")
            ' Both IIf branches are evaluated, but only the chosen one is parsed back into
            ' FileyearInfo.
            Double.TryParse(IIf(FileyearInfo = 0, AlreadyFyear, FileyearInfo).ToString, FileyearInfo)
            CreateLog("Start", "RectifyActivatedYear 5", "")
        Catch ex As Exception

        End Try
        Dim objYearootstapping As RegistrationCommn.RegistrationClass = Nothing
        objYearootstapping = New RegistrationCommn.RegistrationClass(CDId, RegNo)
        CreateLog("RectifyActivatedYear from CDId=" + CDId + ",RegNo=" + RegNo, "Module1", "RectifyActivatedYear")
        If IsInternetAvailable() = True Then
            System.Net.ServicePointManager.Expect100Continue = False
            objYearootstapping.GetSWActiveDetails(ActivedYear, NoOfUser)
            CreateLog("ActivedYear from Service=" & ActivedYear & ",NoOfUser=" & NoOfUser, "Module1", "RectifyActivatedYear")
        Else
            CreateLog("Internet Not Available", "Module1", "RectifyActivatedYear")
        End If

        AlreadyFyear = ActivedYear

        ' ActivedYear starts at -1 and stays there when offline or when the service does not set
        ' it, so the file-derived year is used.
        If ActivedYear > 0 Then
            AlreadyFyear = ActivedYear
        Else
            AlreadyFyear = FileyearInfo
        End If
    End Sub
        
End Module
