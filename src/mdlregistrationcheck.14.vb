' Checks whether the install in a given settings folder is registered and activated, then records
' that folder in a path file on the system drive. It also reads local configuration (server name,
' port, drive) and calls a web service for company data and password updates. The registration
' check reads the install type, opens the database for multi-user installs, checks server
' activation, works out the latest permitted financial year and turns on the matching boolPermit
' flags. When no usable path results, it asks the user to pick an executable and re-runs the check
' once on that folder, using the shared intAsk counter to stop repeated prompts. The web calls
' share the module-level client, which each call disposes and recreates.
Imports System.Net.Http
Imports System.Threading.Tasks
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports System.Xml
Partial Module mdlregistrationcheck
    ''' <summary>
    ''' Returns True when ospath holds a recognised install that passes the checks. ospath is
    ''' expected to be the Settings folder, since GetServer removes "Settings" from it to reach the
    ''' Config folder. Besides the return value, it sets globals that other code reads: Glb_TDSType,
    ''' DatabaseComp_Main, ServerDotnet, GetCDKey, Global_FYear and the boolPermit flags.
    ''' </summary>
    Function RegistrationCheckWithDiffDrive(ByVal ospath As String, ByVal route As Integer) As Boolean
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject
        Dim flgFindPath As Boolean = False
        ' TDSTYPE.ini marks the folder as an install. Without it, only the message is shown, and
        ' the later single-user test reads whatever Glb_TDSType held from an earlier call.
        If fso.FileExists(ospath + "\TDSTYPE.ini") Then

            flgFindPath = False
            CreateLog("Step 2 A", "Before MultiuserRegCheck , TDS path " & ospath, "VerifyData_Brasatia_ETDS")
            Glb_SQLType = ""
            Glb_TDSType = MultiuserRegCheck(ospath)
            CreateLog("Step 2 B", "After MultiuserRegCheck : " & Glb_TDSType, "VerifyData_Brasatia_ETDS")
            ' An empty answer from MultiuserRegCheck falls back to the TYPE value read from the
            ' folder.
            If Len(Trim(Glb_TDSType)) <= 0 Then
                Glb_TDSType = readfromfile("TYPE", ospath)
            End If
            ' These tests compare exactly, while the later ones trim and upper-case first, so only
            ' exact upper-case values set DatabaseComp_Main.
            If Glb_TDSType = "MULTIUSER" Then
                DatabaseComp_Main = "TDSMain"
            ElseIf Glb_TDSType = "SINGLEUSER" Then
                DatabaseComp_Main = "TDSMain.mdb"
            End If

            If Glb_TDSType.Trim().ToUpper() = "MULTIUSER" Then

                ' The server name comes from Config\config.xml under the install root.
                Dim Server1 As String = GetServer(ospath)
                CreateLog("Step 3", "before openConnection", "VerifyData_Brasatia_ETDS")
                Dim IsOpen As Boolean = openConnection(Server1.Trim().ToUpper(), "tdsmain", ospath.Trim())
                CreateLog("Step 4", "After openConnection issuceed :" & IsOpen, "VerifyData_Brasatia_ETDS")

                ' A failed connection returns False before any activation or path-file work.
                If IsOpen = True Then
                    ServerDotnet = True

                    CreateLog("Step 5", "before CheckServerActivation", "VerifyData_Brasatia_ETDS")
                    If CheckServerActivation() = False Then
                        CreateLog("Step 5", "After CheckServerActivation : False", "VerifyData_Brasatia_ETDS")
                        ' Left(..., 2) of the system path root keeps the drive letter and colon,
                        ' e.g. "C:" from "C:\". The .ini file is deleted only when no .txt file
                        ' exists. Returning False skips both the path-file step and the prompt.
                        If fso.FileExists(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2) + "TDSPath.txt") Then
                            System.IO.File.Delete(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2) + "TDSPath.txt")
                        ElseIf fso.FileExists(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2) + "TDSPath.ini") Then
                            System.IO.File.Delete(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2) + "TDSPath.ini")
                        End If
                        Return False
                    End If
                    CreateLog("Step 6", "before CheckServerActivation", "VerifyData_Brasatia_ETDS")



                    ' Once server activation passes, these older years are enabled
                    ' unconditionally. The ladder below only adds years from 2020-21 onward.
                    boolPermit20052006 = True
                    boolPermit20062007 = True
                    boolPermit20072008 = True
                    boolPermit20082009 = True
                    boolPermit20092010 = True
                    boolPermit20102011 = True
                    boolPermit20122013 = True
                    boolPermit20132014 = True
                    boolPermit20142015 = True
                    boolPermit20152016 = True
                    boolPermit20162017 = True
                    boolPermit20172018 = True
                    boolPermit20182019 = True
                    boolPermit20192020 = True
                    boolPermit20202021 = True
                    boolPermit20212022 = True
                    Dim flgfindfin As Integer = 0

                    ' The log line and RectifyActivatedYear read Global_RegNo and Global_CDKey
                    ' after this call, and the log after RectifyActivatedYear shows the resulting
                    ' Global_FYear.
                    GetRegistrationCDKey(Global_RegNo, Global_CDKey)

                    CreateLog("Step 1", "GetRegistrationCDKey ", "RegNo :" & Global_RegNo & ", CDNo :" & Global_CDKey)
                    RectifyActivatedYear(Global_FYear, Global_CDKey, Global_RegNo)
                    CreateLog("Step 2", "RectifyActivatedYear", "FYear :" & Global_FYear)

                    GetCDKey = Global_CDKey

                    ' flgfindfin is set to 0 just above, so this block always runs. It tries the
                    ' years 2025 down to 2020 and stops at the first one
                    ' CheckFinYearFromMstcompany accepts. It only raises Global_FYear to that year
                    ' and never lowers it. Example: with Global_FYear 2022, where 2025 is rejected
                    ' and 2024 accepted, Global_FYear becomes 2024. With Global_FYear 2026 it
                    ' stays 2026.
                    If flgfindfin = 0 Then
                        CreateLog("Step 3", "CheckFinYearFromMstcompany ", "FYear :" & Global_FYear)
                        If CheckFinYearFromMstcompany(2025) = True Then
                            If Global_FYear < 2025 Then Global_FYear = 2025
                        ElseIf CheckFinYearFromMstcompany(2024) = True Then
                            If Global_FYear < 2024 Then Global_FYear = 2024
                        ElseIf CheckFinYearFromMstcompany(2023) = True Then
                            If Global_FYear < 2023 Then Global_FYear = 2023
                            CreateLog("Step 4", "CheckFinYearFromMstcompany ", "FYear :" & Global_FYear)
                        ElseIf CheckFinYearFromMstcompany(2022) = True Then
                            If Global_FYear < 2022 Then Global_FYear = 2022
                            CreateLog("Step 4", "CheckFinYearFromMstcompany ", "FYear :" & Global_FYear)
                        ElseIf CheckFinYearFromMstcompany(2021) = True Then
                            If Global_FYear < 2021 Then Global_FYear = 2021
                            CreateLog("Step 4", "CheckFinYearFromMstcompany ", "FYear :" & Global_FYear)
                        ElseIf CheckFinYearFromMstcompany(2020) = True Then
                            If Global_FYear < 2020 Then Global_FYear = 2020
                            CreateLog("Step 4", "CheckFinYearFromMstcompany ", "FYear :" & Global_FYear)

                        End If
                    End If


                    ' A year N enables every year pair from 2020-21 up to N-(N+1). For example,
                    ' 2024 sets 2020-21 through 2024-25. Flags are only set True here and never
                    ' cleared, so values left from earlier calls remain.
                    If Global_FYear = 2026 Then
                        boolPermit20262027 = True
                        boolPermit20252026 = True
                        boolPermit20242025 = True
                        boolPermit20232024 = True
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True
                    ElseIf Global_FYear = 2025 Then
                        boolPermit20252026 = True
                        boolPermit20242025 = True
                        boolPermit20232024 = True
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True
                    ElseIf Global_FYear = 2024 Then
                        boolPermit20242025 = True
                        boolPermit20232024 = True
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True
                    ElseIf Global_FYear = 2023 Then
                        boolPermit20232024 = True
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True

                    ElseIf Global_FYear = 2022 Then
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True

                    ElseIf Global_FYear = 2021 Then
                        boolPermit20202021 = True
                        boolPermit20212022 = True

                    ElseIf Global_FYear = 2020 Then
                        boolPermit20202021 = True

                    ElseIf fCheckActFor2627() = True Then
                        boolPermit20262027 = True
                        boolPermit20252026 = True
                        boolPermit20242025 = True
                        boolPermit20232024 = True
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True
                    ElseIf fCheckActFor2526() = True Then

                        boolPermit20252026 = True
                        boolPermit20242025 = True
                        boolPermit20232024 = True
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True
                    ElseIf fCheckActFor2425() = True Then
                        boolPermit20242025 = True
                        boolPermit20232024 = True
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True
                    ElseIf fCheckActFor2324() = True Then

                        boolPermit20232024 = True
                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True
                    ElseIf fCheckActFor2223() = True Then

                        boolPermit20222023 = True
                        boolPermit20212022 = True
                        boolPermit20202021 = True
                    ElseIf fCheckActFor2122() = True Then
                        boolPermit20202021 = True
                        boolPermit20212022 = True
                    ElseIf fCheckActFor2021() = True Then
                        boolPermit20202021 = True
                    End If
                    ' Assigning the return value does not exit; execution continues into the
                    ' path-file step.
                    RegistrationCheckWithDiffDrive = True
                Else
                    Return False

                End If


            End If

            ' For either known type, the system-drive path file records ospath: it is updated when
            ' CheckTDSPath finds it and created otherwise. Any other type clears ospath, so the
            ' steps below receive "".
            If Glb_TDSType.Trim().ToUpper() = "MULTIUSER" Or Glb_TDSType.Trim().ToUpper() = "SINGLEUSER" Then
                CreateLog("Step 10", "After CheckServerActivation", "VerifyData_Brasatia_ETDS")
                If CheckTDSPath(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2)) = True Then
                    CheckPathInTdsFile(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2), ospath)
                    RegistrationCheckWithDiffDrive = True
                    CreateLog("Step 11 A", "After CheckTDSPath : True", "VerifyData_Brasatia_ETDS")
                Else
                    CreateLog("Step 11 B", "Before CreateTdsFilePath", "VerifyData_Brasatia_ETDS")
                    CreateTdsFilePath(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2), ospath)
                    RegistrationCheckWithDiffDrive = True
                    CreateLog("Step 11 C", "After CreateTdsFilePath", "VerifyData_Brasatia_ETDS")
                End If
                flgFindPath = True
            Else
                ospath = ""

            End If
        Else
            MsgBox("Web-e-Tds is not running")
        End If

        ' Single-user installs must also pass SetLoginYearPrecedence. On success the function
        ' returns True at once and never reaches the prompt. On failure, flgFindPath goes back to
        ' False, overriding the True set in the block above, so the prompt logic runs.
        If Glb_TDSType.Trim().ToUpper() = "SINGLEUSER" Then
            CreateLog("Step 12 A", "Before SetLoginYearPrecedence  ", "VerifyData_Brasatia_ETDS")
            If SetLoginYearPrecedence(ospath.Trim()) Then
                CreateLog("Step 12 B", "After SetLoginYearPrecedence  ", "VerifyData_Brasatia_ETDS")
                If CheckTDSPath(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2)) = True Then
                    CheckPathInTdsFile(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2), ospath)
                    RegistrationCheckWithDiffDrive = True
                    CreateLog("Step 12 C", "After SetLoginYearPrecedence  ", "VerifyData_Brasatia_ETDS")
                Else
                    CreateTdsFilePath(Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 2), ospath)

                    RegistrationCheckWithDiffDrive = True
                    CreateLog("Step 12 D", "After SetLoginYearPrecedence  ", "VerifyData_Brasatia_ETDS")
                End If
                flgFindPath = True
                Return RegistrationCheckWithDiffDrive
            Else
                flgFindPath = False

            End If
        End If
        CreateLog("Step 12", "flgFindPath : " & flgFindPath, "VerifyData_Brasatia_ETDS")
        ' intAsk is module-level and counts the calls that reach this point; nothing in this
        ' module resets it. AskForActivateSoftwareWithDiffDrive calls this function again, so the
        ' nested call sees intAsk = 2. A failure there shows the not-authorised message and
        ' returns False instead of prompting again, which limits recursion to one level.
        intAsk += 1
        If flgFindPath = False Then
            If intAsk = 1 Then
                If AskForActivateSoftwareWithDiffDrive() = True Then
                    RegistrationCheckWithDiffDrive = True

                Else
                    RegistrationCheckWithDiffDrive = False
                End If

            ElseIf intAsk > 1 Then

                RegistrationCheckWithDiffDrive = False
                MsgBox("You are not authorised to generate your file")

            End If
        End If
    End Function
    ''' <summary>
    ''' Lets the user pick the executable of an activated install, derives the Settings folder
    ''' beside it, and re-runs the registration check on that folder. It returns False when the
    ''' dialog is cancelled (FileName stays "", so nothing runs) or when the folder does not exist.
    ''' </summary>
    Function AskForActivateSoftwareWithDiffDrive() As Boolean
        Dim fso As Scripting.FileSystemObject
        Dim OpenFileName As New OpenFileDialog
        Dim pathValue As String
        fso = New Scripting.FileSystemObject
        OpenFileName.Title = "Select Web E TDS Path which is activated"
        OpenFileName.Filter = "Exe Files |*.exe"
        If OpenFileName.ShowDialog = DialogResult.OK Then
            pathValue = OpenFileName.FileName
        End If
        If OpenFileName.FileName <> "" Then
            ' Example: choosing D:\App\Prog.exe gives D:\App\Settings. Replace swaps every
            ' occurrence of the file-name text anywhere in the path.
            pathValue = OpenFileName.FileName.Replace(OpenFileName.SafeFileName, "Settings")
            CreateLog("Step 1", "AskForActivateSoftwareWithDiffDrive", "pathValue :" & pathValue)
            OpenFileName.Title = ""
            If fso.FolderExists(pathValue) = True Then
                CreateLog("Step 2", "AskForActivateSoftwareWithDiffDrive", "pathValue :" & True)
                ' This re-entry increments intAsk again, which is what stops a second prompt when
                ' this folder also fails.
                If RegistrationCheckWithDiffDrive(pathValue, 1) = True Then
                    AskForActivateSoftwareWithDiffDrive = True
                    CreateLog("Step 3", "AskForActivateSoftwareWithDiffDrive", "pathValue :" & True)
                Else
                    CreateLog("Step 4", "AskForActivateSoftwareWithDiffDrive", "pathValue :" & False)
                    AskForActivateSoftwareWithDiffDrive = False

                End If
            Else
                AskForActivateSoftwareWithDiffDrive = False
                MsgBox("Your are not Authorised", MsgBoxStyle.Information)
                Exit Function
            End If

        End If

    End Function
    ''' <summary>
    ''' Removes every "Settings" from the path to get the install root, then returns the text of the
    ''' first MYSQL element in Config\MySqlPathDrive.xml. Any failure, such as a missing file or
    ''' element, is caught, and the result stays Nothing.
    ''' </summary>
    Public Function Getcombodrivename(ByVal TDSPath As String) As String

        Dim objDoc As XmlDocument
        Dim objNodeList As XmlNodeList
        Dim objNode As XmlNode
        Try
            objDoc = New XmlDocument
            objDoc.Load(Replace(TDSPath, "Settings", "") & "\Config\MySqlPathDrive.xml")
            objNodeList = objDoc.GetElementsByTagName("MYSQL")
            objNode = objNodeList.Item(0)
            Getcombodrivename = objNodeList.Item(0).InnerText.ToString()

        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Uses the same path rule as Getcombodrivename and returns the first ServerName element from
    ''' Config\config.xml. On failure it shows the exception message and returns Nothing, which the
    ''' caller then trims.
    ''' </summary>
    Function GetServer(ByVal TDSPath As String) As String
        Dim objDoc As XmlDocument
        Dim objNodeList As XmlNodeList
        Dim objNode As XmlNode
        Dim StrTDsPath As String
        Try
            objDoc = New XmlDocument
            StrTDsPath = Replace(TDSPath, "Settings", "")
            objDoc.Load(StrTDsPath & "\Config\config.xml")
            objNodeList = objDoc.GetElementsByTagName("ServerName")
            objNode = objNodeList.Item(0)
            GetServer = objNodeList.Item(0).InnerText.ToString()

        Catch ex As Exception
            MsgBox(ex.Message.ToString())
        End Try
    End Function
    ''' <summary>
    ''' Reads the first line of MySqlPort.ini in the folder given, not in the install root. When
    ''' IsCombo is True and the port is "3306", the file is rewritten to hold "3310" and that value
    ''' is returned. Any other value is returned trimmed as read. A missing file gives
    ''' Trim(Nothing), which is "". A runtime error jumps to L0 and returns whatever was assigned so
    ''' far.
    ''' </summary>
    Function Getportno(ByVal TDSPath As String) As String
        On Error GoTo L0
        Dim fso As Scripting.FileSystemObject

        Dim path As String
        fso = New Scripting.FileSystemObject
        path = TDSPath + "\MySqlPort.ini"

        If fso.FileExists(path) Then
            Dim objReader As New System.IO.StreamReader(path)
            Getportno = objReader.ReadLine()
            objReader.Close()
            objReader.Dispose()

            If IsCombo = True Then
                If Getportno = "3306" Then
                    Getportno = "3310"
                    ' The file is deleted and written again so that it holds the single
                    ' replacement line.
                    System.IO.File.Delete(path)
                    Dim strWriter As System.IO.StreamWriter
                    strWriter = New System.IO.StreamWriter(path)
                    strWriter.WriteLine(Getportno)
                    strWriter.Close()
                End If
            End If
        End If
        Return Trim(Getportno)
L0:
    End Function
    ''' <summary>
    ''' On Error Resume Next makes this return Nothing when the WScript.Shell COM object cannot be
    ''' created.
    ''' </summary>
    Private Function GetShell() As Object
        On Error Resume Next
        GetShell = CreateObject("WScript.Shell")
    End Function
    Sub GetCDKeyforADP(ByVal Excel As Object, ByVal Form As Integer)


    End Sub

    ''' <summary>
    ''' Fetches one company record and its state list from the web service and returns a DataSet:
    ''' table 0 holds one company row and table 1 the states. It returns Nothing on a non-success
    ''' status or on any exception, since the empty Catch falls through to the function's default.
    ''' </summary>
    Public Async Function GetAllData(ByVal str_Url As String, ByVal userName As String, ByVal password As String, CompId As String) As Task(Of DataSet)



        Try
            Dim dst As DataSet = New DataSet
            Dim dt = New DataTable

            dt.Columns.Add(New DataColumn("OrgCode"))
            dt.Columns.Add(New DataColumn("DisplayName"))
            dt.Columns.Add(New DataColumn("Block1"))
            dt.Columns.Add(New DataColumn("Build2"))
            dt.Columns.Add(New DataColumn("PostOffice3"))
            dt.Columns.Add(New DataColumn("SubDivi4"))
            dt.Columns.Add(New DataColumn("Town"))
            dt.Columns.Add(New DataColumn("State"))
            dt.Columns.Add(New DataColumn("Pincode"))
            dt.Columns.Add(New DataColumn("Email"))
            dt.Columns.Add(New DataColumn("OrgType"))
            dt.Columns.Add(New DataColumn("PANNo"))
            dt.Columns.Add(New DataColumn("TANNo"))
            dt.Columns.Add(New DataColumn("RespName"))
            dt.Columns.Add(New DataColumn("RespDesignation"))
            dt.Columns.Add(New DataColumn("RespAddress1"))
            dt.Columns.Add(New DataColumn("RespAddress2"))
            dt.Columns.Add(New DataColumn("RespAddress3"))
            dt.Columns.Add(New DataColumn("RespAddress4"))
            dt.Columns.Add(New DataColumn("RespAddress5"))
            dt.Columns.Add(New DataColumn("RespState"))
            dt.Columns.Add(New DataColumn("RespPincode"))
            dt.Columns.Add(New DataColumn("TelePhone"))
            dt.Columns.Add(New DataColumn("RespTelePhone"))
            dt.Columns.Add(New DataColumn("ResPan"))
            dt.Columns.Add(New DataColumn("BsrDvision"))
            dt.Columns.Add(New DataColumn("MinistryCode"))

            dt.Columns.Add(New DataColumn("PAOCode"))

            dt.Columns.Add(New DataColumn("DDOCode"))

            dt.Columns.Add(New DataColumn("PAORegiNo"))
            dt.Columns.Add(New DataColumn("DDORegiNo"))
            dt.Columns.Add(New DataColumn("Other1"))
            dt.Columns.Add(New DataColumn("Other2"))
            dt.Columns.Add(New DataColumn("Other3"))
            dt.Columns.Add(New DataColumn("STD"))
            dt.Columns.Add(New DataColumn("RespSTD"))
            dt.Columns.Add(New DataColumn("Ainno"))

            Dim dt1 = New DataTable
            dt1.Columns.Add(New DataColumn("StateCode"))
            dt1.Columns.Add(New DataColumn("StateName"))


            ' Replaces the shared client so each call starts with its own base address and a
            ' JSON-only Accept header.
            If client IsNot Nothing Then client.Dispose()
            client = New HttpClient
            client.BaseAddress = New Uri(str_Url)
            client.DefaultRequestHeaders.Accept.Clear()

            client.DefaultRequestHeaders.Accept.Add(New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))

            ' .Result blocks until the reply arrives; the company is selected by the mstCompId
            ' query value.
            Dim response30 = client.GetAsync($"Home/GetMstCompanyListWithExt?mstCompId={CompId}").Result
            Dim testdto As String
            Dim clRes As AllCompanyDto
            If response30.IsSuccessStatusCode Then
                Dim result30 = response30.Content.ReadAsStringAsync().Result
                ' The body is JSON text that itself contains JSON, so it is deserialized twice:
                ' first to a String, then that string to AllCompanyDto.
                testdto = JsonConvert.DeserializeObject(Of String)(result30)
                clRes = JsonConvert.DeserializeObject(Of AllCompanyDto)(testdto)

                ' Rows.Add fills columns by position, so the value order must match the column
                ' order above. For example, Company_Branch lands in BsrDvision (DBNull when
                ' Nothing), MobileNo in Other2 and Responsible_Email in Other3.
                dt.Rows.Add(clRes.companyMaster.CompanyCode, clRes.companyMaster.DisplayName, clRes.companyMaster.Company_Flat_Door, clRes.companyMaster.Company_Building, clRes.companyMaster.Company_Road_Street, clRes.companyMaster.Company_Area_Locality, clRes.companyMaster.Company_Town_City, clRes.companyMaster.Company_State, clRes.companyMaster.Pincode, clRes.companyMaster.Company_Email, clRes.companyMaster.CompanyType, clRes.companyMaster.Comapny_PAN, clRes.companyMaster.Company_TANNo, clRes.companyMaster.Responsible_Name, clRes.companyMaster.Responsible_Designation, clRes.companyMaster.Resp_Flat, clRes.companyMaster.Responsible_Building, clRes.companyMaster.Resp_Road, clRes.companyMaster.Responsible_Area_Locality, clRes.companyMaster.Responsible_Town_City, clRes.companyMaster.Responsible_State, clRes.companyMaster.Responsible_Pincode, clRes.companyMaster.Comapny_TelePhone, clRes.companyMaster.Responsible_TelePhone, clRes.companyMaster.ResponsiblePan, If(clRes.companyMaster.Company_Branch, DBNull.Value), clRes.companyMasterExtDto.Ministry_Code, clRes.companyMasterExtDto.PAO_Code, clRes.companyMasterExtDto.DDO_Code, clRes.companyMasterExtDto.PAO_RegiNo, clRes.companyMasterExtDto.DDO_RegiNo, clRes.companyMasterExtDto.Other1, clRes.companyMasterExtDto.MobileNo, clRes.companyMasterExtDto.Responsible_Email, clRes.companyMasterExtDto.Company_STD, clRes.companyMasterExtDto.Responsible_STD, clRes.companyMasterExtDto.AIN_No)
                ' Each state DTO becomes one row of code and name in the second table.
                For Each item As Lststatesdto In clRes.lstStatesDto
                    dt1.Rows.Add(item.State_Code, item.State_Name)
                Next
                dst.Tables.Add(dt)
                dst.Tables.Add(dt1)
                Return dst
            Else
                Return Nothing
            End If

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Posts the TAN and the new password as form fields to Home/UpdateITDPassword. It returns 1
    ''' for a success status, 0 otherwise, and Nothing when an exception is caught.
    ''' </summary>
    Public Async Function UpdateITDPassword(ByVal str_Url As String, ByVal userName As String, ByVal password As String, ByVal tanNo As String, ByVal ITDPassword As String) As Task(Of Integer?)
        Try

            If client IsNot Nothing Then client.Dispose()
            client = New HttpClient
            client.BaseAddress = New Uri(str_Url)
            client.DefaultRequestHeaders.Accept.Clear()

            client.DefaultRequestHeaders.Accept.Add(New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))
            Dim Keyvaluep As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
                     {"tanno", tanNo},
                    {"ITDPassword", ITDPassword}
                   }

            ' "tanno" and "ITDPassword" are the form field names the endpoint receives, encoded as
            ' application/x-www-form-urlencoded.
            Dim Content = New FormUrlEncodedContent(Keyvaluep)

            ' .Result waits for the reply; only the status code is used, and the response body is
            ' not read.
            Dim response1 = client.PostAsync("Home/UpdateITDPassword", Content).Result
            Dim result As Integer

            If response1.IsSuccessStatusCode Then
                result = 1
                Return result
            Else
                result = 0
                Return result
            End If
        Catch ex As Exception

        End Try
    End Function

End Module
