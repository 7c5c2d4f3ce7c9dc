' Locates the add-in DLL through a file dialog and registers it, and reads version strings and a
' single setting line from files beside that DLL or in a given folder. PromptForFolder passes the
' chosen path to RegisterComponent and logs each outcome through AppStartup.WriteLog. The two XML
' readers strip the DLL file name from a path to find their config files in the same folder.
' ReadSettingLine may rewrite its file when IsExpired is set, and CreateObjectInstance creates a
' late-bound COM object by ProgID.
Imports ExcelTestVB
Imports System.IO
Imports Scripting
Imports System.Xml

Namespace Global.Activation
Partial Module LicenseValidator
    ''' <summary>
    ''' Returns True only when RegisterComponent reports success; a cancelled dialog, a missing
    ''' folder or a failed registration all leave the result False, the default for an unset
    ''' Boolean.
    ''' </summary>
    Function PromptForFolder() As Boolean
        Dim objFSO As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim Form_InstanceID As String

        Dim objOpenFiles As New OpenFileDialog()
        objOpenFiles.Title = "TaldeMex Service"
        objOpenFiles.Filter = "Form Directory|TaldeMex_Service_Addin.dll"
        If objOpenFiles.ShowDialog() = DialogResult.OK Then
            Dim selectedFilename As String = objOpenFiles.FileName

        End If
        ' This test is separate from the dialog result, so the branch runs whenever FileName is
        ' non-empty.
        If objOpenFiles.FileName <> "" Then

            Form_InstanceID = objOpenFiles.FileName.Replace(objOpenFiles.SafeFileName, "TaldeMex_Service_Addin.dll")


            AppStartup.WriteLog(StringDecoder.GetString2(6437), "InstallationData", StringDecoder.GetString2(105565) & Form_InstanceID)

            objOpenFiles.Title = ""
            If objFSO.FolderExists(Form_InstanceID) Then

                AppStartup.WriteLog("LD0120", "InstallationData", "frmValid_Folder_Scan")
                If RegisterComponent(Form_InstanceID, 1) = True Then

                    PromptForFolder = True
                    AppStartup.WriteLog("LD0123", "InstallationData", "frmValid_Folder_Scan")
                Else

                    AppStartup.WriteLog("LD0116", "InstallationData", StringDecoder.GetString2(105619))
                    PromptForFolder = False
                End If
            Else
                PromptForFolder = False
                Dim objResponce As String = MsgBox("Help Service Driectory Name not Found.", vbInformation)

            End If
        End If


    End Function


    ''' <summary>
    ''' Returns the text of the first DBVersion element in Configuration.xml, which is loaded from
    ''' the folder of the given DLL path.
    ''' </summary>
    Function ReadXmlTagFromFile(ByVal TaldemexDLLPath As String) As String


        ' Any failure, such as a missing file or no DBVersion element, is swallowed silently and
        ' the function returns Nothing.
        Try


            Dim xmlConfig As New XmlDocument()


            ' VB Replace compares case-sensitively by default, so the DLL name is stripped only
            ' when its casing in the path matches exactly.
            xmlConfig.Load(Replace(TaldemexDLLPath, "TaldeMex_Service_Addin.dll", "") & "\Configuration.xml")


            Dim nSFileLocation As XmlNodeList = xmlConfig.GetElementsByTagName("DBVersion")
            Dim DBDirectory As XmlNode = nSFileLocation(0)
            Dim xDBDirectory As String = nSFileLocation.Item(0).InnerText.ToString
            ReadXmlTagFromFile = xDBDirectory

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Does the same lookup as ReadXmlTagFromFile, but reads ExpressVersion from
    ''' Express.dll.config. On failure it shows the exception message in a message box, then returns
    ''' Nothing.
    ''' </summary>
    Function ReadXmlTagWithErrorPrompt(ByVal TaldemexDLLPath As String) As String


        Try


            Dim xmlConfig As New XmlDocument()


            Dim xDBDirectory As String
            xDBDirectory = Replace(TaldemexDLLPath, "TaldeMex_Service_Addin.dll", "")
            xmlConfig.Load(xDBDirectory & "\Express.dll.config")


            Dim nSFileLocation As XmlNodeList = xmlConfig.GetElementsByTagName("ExpressVersion")
            Dim DBDirectory As XmlNode = nSFileLocation(0)
            xDBDirectory = nSFileLocation.Item(0).InnerText.ToString
            ReadXmlTagWithErrorPrompt = xDBDirectory

        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Returns the trimmed first line of a settings file in SettingFolder. If any error jumps to
    ''' ErrResume before the Return, it gives Nothing.
    ''' </summary>
    Function ReadSettingLine(ByVal SettingFolder As String) As String
        Dim settingLine As String
        On Error GoTo ErrResume
        Dim objFSO As New Scripting.FileSystemObject
        Dim settingFile As String = SettingFolder & StringDecoder.GetString2(94367)
        ' When the file is absent, settingLine stays Nothing and Trim turns it into an empty
        ' string.
        If objFSO.FileExists(settingFile) Then
            Dim reader As New StreamReader(settingFile)
            settingLine = reader.ReadLine()
            reader.Close()
            reader.Dispose()
            ' When IsExpired is set and the line matches one specific value, the file is replaced
            ' with a single different line, and that new value is returned. The reader is closed
            ' first so the file can be deleted.
            If IsExpired AndAlso settingLine = StringDecoder.GetString2(105768) Then
                settingLine = StringDecoder.GetString2(105777)
                File.Delete(settingFile)
                Dim writer As New StreamWriter(settingFile)
                writer.WriteLine(settingLine)
                writer.Close()
            End If
        End If
        Return Trim(settingLine)
ErrResume:
    End Function

    Private Function CreateObjectInstance() As Object
        ' If CreateObject fails, for example for an unregistered ProgID, the error is skipped and
        ' the function returns Nothing instead of raising.
        On Error Resume Next
        Return CreateObject(StringDecoder.GetString2(13661), "")
    End Function

    Sub ApplyPlaceholder(ByVal Target As Object, ByVal Index As Integer)
    End Sub
End Module
End Namespace
