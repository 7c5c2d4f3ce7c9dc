Imports ExcelTestVB
Imports Brasatia.RegistrationCommn
Imports System.Web.Services
Imports System.Xml
Imports System.IO
Imports System.Net
Imports DevExpress.Spreadsheet
Imports DevExpress.Office
Imports DevExpress.XtraEditors
Namespace Global.Activation
Partial Module LicenseValidator
    Public IsConfigured As Boolean
    Public DecodeShift As String
    Public LogWriter As StreamWriter
    Public CharIndex As Integer
    Public RetryCount As Integer
    Public TimeoutSeconds As Integer
    Public IsExpired As Boolean
    Public IsActivated As Boolean
    Public ProxyHost As String
    Public ComponentEnabled1 As Boolean
    Public ComponentEnabled2 As Boolean
    Public ComponentEnabled3 As Boolean
    Public ComponentEnabled4 As Boolean
    Public ComponentEnabled5 As Boolean
    Public ComponentEnabled6 As Boolean
    Public IsValid As Boolean
    Public ComponentEnabled7 As Boolean
    Public ComponentEnabled8 As Boolean
    Public ComponentEnabled9 As Boolean
    Public ComponentEnabled10 As Boolean
    Public ComponentEnabled11 As Boolean
    Public ComponentEnabled12 As Boolean
    Public AllowOverwrite As Boolean
    Public ComponentEnabled14 As Boolean
    Public IsSecureChannel As Boolean
    Public IsTestMode As Boolean
    Public IsDirty As Boolean
    Public IsLocked As Boolean
    Public ProxyUserName As String
    Public ProxyPassword As String = ""
    Public ErrorText As String
    Public AttemptCount As Integer
    Public UseProxyCredentials As Boolean
    Public LastErrorText As String
    Public IsInitialized As Boolean = True
    Public IsBusy As Boolean = False
    Public IsCachedResultUsed As Boolean = False
    Public Function SubmitTdsReturn(deductorName As String, quarter As String, formNumber As String, rowCount As Double) As Boolean

        Dim result As Boolean = False
        Try
            ' Casting 3072 to SecurityProtocolType selects TLS 1.2 for every later web request in
            ' the process, so it must be set before the service object makes its first call.
            System.Net.ServicePointManager.SecurityProtocol = CType(3072, SecurityProtocolType)
            ' Item(0, 1) is the first row, second column (cell B1), read as its formatted display
            ' text; this value becomes the TAN sent to the service.
            Dim tanNumber As String = AppStartup.DataSheet.Cells.Item(0, 1).DisplayText.ToString
            Dim errorMessage As String = ""
            Dim service As New ExcelTestVB.com.lansavia.www.Service1
            Dim authHeader As New ExcelTestVB.com.lansavia.www.AuthHeader
            authHeader.UserName = StringDecoder.ReadString(97749)
            authHeader.Password = StringDecoder.ReadString(97770)
            service.AuthHeaderValue = authHeader
            ' The timeout is in milliseconds, so 60000 gives the LogTdsDetail call one minute
            ' before it throws into the outer Catch.
            service.Timeout = 60000

            AppStartup.WriteLog(StringDecoder.ReadString(97795) & tanNumber & StringDecoder.ReadString(97812) & AppStartup.TemplatePath, StringDecoder.ReadString(94267), StringDecoder.ReadString(97841))

            Dim tdsData As New ExcelTestVB.com.lansavia.www.TDSData
            tdsData.CDKey = StringDecoder.ReadString(97880)
            tdsData.name = deductorName
            ' A quarter that is not an integer string (for example "Q1") makes Convert.ToInt32
            ' throw, so the outer Catch uses the cached result instead.
            tdsData.quarter = Convert.ToInt32(quarter)
            tdsData.tan = tanNumber
            tdsData.tdsreturn = StringDecoder.ReadString(97921) & formNumber & StringDecoder.ReadString(97926)
            tdsData.year = AppStartup.CompanyName
            ' CType from Double to Integer rounds to the nearest even value on halves, so 2.5
            ' becomes 2 and 3.5 becomes 4.
            tdsData.rowcount = CType(rowCount, Integer)

            ' The service reply is converted to Int16 and only a value of 1 gives True; 0, 2 or
            ' any other number gives False. errorMessage starts empty and is tested only after
            ' this call.
            result = CBool(IIf(Convert.ToInt16(service.LogTdsDetail(tdsData, errorMessage)) = 1, True, False))

            ' An empty error message counts as success even when result is False; that False is
            ' then cached like a True.
            If errorMessage.Length = 0 Then

                AppStartup.WriteLog(StringDecoder.ReadString(97931), StringDecoder.ReadString(95195), StringDecoder.ReadString(97841))

                ' The cache file written below sits in this subfolder of the startup path, so the
                ' folder has to exist before AppendAllText runs.
                If Not Directory.Exists(Application.StartupPath & StringDecoder.ReadString(90307)) Then
                    Dim di As DirectoryInfo = Directory.CreateDirectory(Application.StartupPath & StringDecoder.ReadString(90307))
                End If


                ' The old cache file is removed first because AppendAllText would otherwise add to
                ' its text, and "TrueFalse" would never match in ReadCachedResult. A failed delete
                ' is ignored.
                If File.Exists(Application.StartupPath & StringDecoder.ReadString(97968)) Then
                    Try
                        File.Delete(Application.StartupPath & StringDecoder.ReadString(97968))
                    Catch ex As Exception

                    End Try

                End If

                ' If the delete failed, the file still exists and this write is skipped, so the
                ' previous cached value stays in place.
                If File.Exists(Application.StartupPath & StringDecoder.ReadString(97968)) = False Then
                    ' The file receives result.ToString, which is "True" or "False".
                    File.AppendAllText(Application.StartupPath & StringDecoder.ReadString(97968), result.ToString)


                End If
                AppStartup.WriteLog(StringDecoder.ReadString(98013), StringDecoder.ReadString(95195), StringDecoder.ReadString(97841))

            Else
                AppStartup.WriteLog(StringDecoder.ReadString(98064) & errorMessage, StringDecoder.ReadString(95195), StringDecoder.ReadString(97841))
                ' When the service reports an error, the last cached outcome is returned in place
                ' of the live one.
                result = ReadCachedResult()
            End If

        Catch ex As Exception
            AppStartup.WriteLog(StringDecoder.ReadString(13594) & ex.Message, StringDecoder.ReadString(95195), StringDecoder.ReadString(97841))
            ' Any exception, including timeouts, network faults or bad input, also falls back to
            ' the cached outcome.
            result = ReadCachedResult()
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns True only when the cache file exists and its trimmed text equals the expected value.
    ''' A missing file, a read error or any other content gives False.
    ''' </summary>
    Public Function ReadCachedResult() As Boolean
        Dim result As Boolean = False
        Try
            If File.Exists(Application.StartupPath & StringDecoder.ReadString(97968)) Then
                result = CBool(IIf(File.ReadAllText(Application.StartupPath & StringDecoder.ReadString(97968)).Trim = StringDecoder.ReadString(98087), True, False))
            End If
        Catch ex As Exception
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Converts a value to text by its runtime type: DBNull or Nothing gives a fixed string, and a
    ''' Boolean gives one of two fixed strings. Numbers go through Str, which puts a leading space
    ''' before non-negative values and always uses a period for decimals, so 5 gives " 5" and -2.5
    ''' gives "-2.5".
    ''' </summary>
    Public Function ToSafeString(value) As String
        If TypeOf value Is DBNull OrElse value Is Nothing Then
            Return StringDecoder.ReadString(29794)
        ElseIf TypeOf value Is String Then
            Return value
        ElseIf TypeOf value Is Date Then
            ' Under late binding, a Date returned as String is formatted with the current
            ' culture's date format.
            Return value
        ElseIf TypeOf value Is Boolean Then
            If value = True Then
                Return StringDecoder.ReadString(45674)
            Else
                Return StringDecoder.ReadString(21330)
            End If
        ElseIf TypeOf value Is Integer Or TypeOf value Is Decimal Or TypeOf value Is Long Or TypeOf value Is Double Or TypeOf value Is Single Or TypeOf value Is Long Or TypeOf value Is Integer Or TypeOf value Is Short Or TypeOf value Is SByte Then
            Return Str(value)
        End If

    End Function
    ''' <summary>
    ''' Decides whether the licence is accepted. When EnsureUpdaterDownloaded returns False, the
    ''' check is offline and passes if either marker file exists. Otherwise the key is checked
    ''' online, and after a positive answer both marker files are created so later offline checks
    ''' pass.
    ''' </summary>
    Public Function VerifyLicenseFile(cdKey As String) As Boolean
        AppStartup.WriteLog(StringDecoder.ReadString(98096) & cdKey, StringDecoder.ReadString(94267), StringDecoder.ReadString(98105))

        If AppStartup.EnsureUpdaterDownloaded() = False Then

            Try
                ' The system-folder check and the application-folder check each have their own
                ' Try. Being denied access to the first still lets the second one run.
                If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System) & StringDecoder.ReadString(98128)) Then
                    Return True
                End If
            Catch ex As Exception

            End Try
            Try
                If File.Exists(MyHost.Application.Info.DirectoryPath & StringDecoder.ReadString(98149)) Then
                    Return True
                End If

            Catch ex As Exception

            End Try
            ' This point is reached only when neither marker file was found or both checks threw.
            AppStartup.WriteLog(StringDecoder.ReadString(98188), StringDecoder.ReadString(94267), StringDecoder.ReadString(98105))
            Return False
        Else
            AppStartup.WriteLog(StringDecoder.ReadString(98239), StringDecoder.ReadString(94267), StringDecoder.ReadString(98105))
            ' ValidateCdKeyOnline deletes both markers whenever the service answers. After a False
            ' answer the markers are gone, and later offline checks fail.
            If ValidateCdKeyOnline(cdKey) Then
                AppStartup.WriteLog(StringDecoder.ReadString(98288), StringDecoder.ReadString(94267), StringDecoder.ReadString(98105))
                Try
                    ' Only the file's existence matters; it is created empty. A failure here, such
                    ' as no write access to the system folder, is ignored because the
                    ' application-folder marker alone is enough.
                    Dim stream As FileStream = File.Create(Environment.GetFolderPath(Environment.SpecialFolder.System) & StringDecoder.ReadString(98128), 9999)
                Catch ex As Exception

                End Try

                Try
                    Dim stream As FileStream = File.Create(MyHost.Application.Info.DirectoryPath & StringDecoder.ReadString(98149), 9999)
                Catch ex As Exception

                End Try

                ' True is returned whether or not either marker could be written.
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Asks the service about the key, going through a proxy when one is configured. On a
    ''' successful call it removes both marker files, sets IsCachedResultUsed and returns the
    ''' service's answer. If the call throws, an existing marker file is accepted instead.
    ''' </summary>
    Private Function ValidateCdKeyOnline(cdKey As String) As Boolean

        Dim service As New ExcelTestVB.com.lansavia.www.Service1
        Dim authHeader As New ExcelTestVB.com.lansavia.www.AuthHeader

        Try
            authHeader.UserName = StringDecoder.ReadString(98341)
            authHeader.Password = StringDecoder.ReadString(98366)
            service.AuthHeaderValue = authHeader
            Dim hostName As String = ""
            Dim portNumber As Integer = 0
            Dim loginName As String = ""
            Dim loginPassword As String = ""
            ' The settings are returned through ByRef arguments. If the file is missing, they stay
            ' empty and zero, and no proxy is set.
            ReadProxySettings(Application.StartupPath, hostName, portNumber, loginName, loginPassword)
            ' A proxy is used only when a host name is present and the port is positive. Both
            ' conditions are evaluated because And does not short-circuit, but neither operand can
            ' throw.
            If hostName.Length > 0 And portNumber > 0 Then

                    Dim proxy As New System.Net.WebProxy(StringDecoder.ReadString(6509) & hostName & StringDecoder.ReadString(6524) & portNumber)
                    ' The proxy authenticates with the current Windows user's default credentials.
                    proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                    service.Proxy = proxy

            End If
            Dim result As Boolean = CBool(service.CdkeyBlock(cdKey))
            Try
                If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System) & StringDecoder.ReadString(98128)) Then
                System.IO.File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.System) & StringDecoder.ReadString(98128))
                End If
            Catch ex As Exception

            End Try

            Try
                If System.IO.File.Exists(MyHost.Application.Info.DirectoryPath & StringDecoder.ReadString(98149)) Then
                    System.IO.File.Delete(MyHost.Application.Info.DirectoryPath & StringDecoder.ReadString(98149))
                End If
            Catch ex As Exception
            End Try

            ' This flag is set only on the path where the service actually answered.
            IsCachedResultUsed = True

            Return result
        Catch ex As Exception
            AppStartup.WriteLog(StringDecoder.ReadString(13594) & ex.Message, StringDecoder.ReadString(94267), StringDecoder.ReadString(98399))
            Try
                ' Because markers are deleted only after a successful call, they survive network
                ' failures, so a machine that passed before keeps passing while offline.
                If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System) & StringDecoder.ReadString(98128)) Then
                    Return True
                End If
            Catch ex1 As Exception

            End Try
            Try
                If File.Exists(MyHost.Application.Info.DirectoryPath & StringDecoder.ReadString(98149)) Then
                    Return True
                End If
            Catch ex1 As Exception

            End Try
            Return False


        End Try
    End Function
    ''' <summary>
    ''' Loads the proxy settings XML from folderPath and reads four values into the ByRef arguments.
    ''' Each read has its own Try, so a missing node leaves only that value at its default ("" or
    ''' 0). If the file cannot be loaded, the error is logged and the arguments keep the values the
    ''' caller passed.
    ''' </summary>
    Private Function ReadProxySettings(folderPath As String, ByRef host As String, ByRef port As Integer, ByRef userName As String, ByRef password As String)
        Dim settingsPath As String = folderPath & StringDecoder.ReadString(9067)
        Try
            If File.Exists(settingsPath) Then

                Dim receivedData As New Xml.XmlDocument
                ' With no resolver, the loader does not fetch external DTDs or entities that the
                ' file may reference.
                receivedData.XmlResolver = Nothing
                receivedData.Load(settingsPath)
                Try
                    host = receivedData.SelectSingleNode(StringDecoder.ReadString(9124)).InnerXml
                Catch ex As Exception
                    host = ""
                End Try
                Try
                    ' Convert.ToInt16 limits the port to 32767, so "8080" gives 8080, while
                    ' "40000" or non-numeric text gives 0, which disables the proxy.
                    port = Convert.ToInt16(receivedData.SelectSingleNode(StringDecoder.ReadString(9143)).InnerXml)
                Catch ex As Exception
                    port = 0
                End Try

                Try
                    userName = receivedData.SelectSingleNode(StringDecoder.ReadString(9162)).InnerXml
                Catch ex As Exception
                    userName = ""
                End Try

                Try
                    password = receivedData.SelectSingleNode(StringDecoder.ReadString(9189)).InnerXml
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
            AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(94267), StringDecoder.ReadString(98442))
        End Try
    End Function
    ''' <summary>
    ''' When the path passes the year check, either compares and resets the file or writes a value
    ''' file, depending on whether a licence file exists at the path's drive root. For example,
    ''' "D:\data\f.xls" checks "D:\" and passes "D:". Otherwise it asks the user whether to
    ''' continue.
    ''' </summary>
    Public Function ProcessFileBatch(filePath As String, mode As Integer) As Boolean
        If ValidateYearFromPath(filePath) Then

            If AppStartup.HasLicenseFile(Left(filePath, 3)) = True Then
                Dim isReset As Boolean = CompareAndResetFile(Left(filePath, 2), filePath)
            Else

                WriteValueFile(Left(filePath, 2), filePath)
            End If
        Else

            If CStr(MsgBox(StringDecoder.ReadString(98487), MsgBoxStyle.Information + MsgBoxStyle.YesNo)) = vbYes Then
                If mode = 1 Then
                    ' The retry uses mode 2, so if the second path also fails, the next Yes opens
                    ' the folder browser instead of recursing again.
                    Dim isProcessed As Boolean = ProcessFileBatch(Left(AppStartup.GetLicenseFilePath(), 3) & StringDecoder.ReadString(61410), 2)
                Else
                    BrowseForInstallFolder()
                End If
            End If


        End If

    End Function

End Module

End Namespace
