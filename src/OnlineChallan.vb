' Talks to the remote challan pages over HTTPS to fetch a captcha image and then post challan
' search forms, saving the replies to disk. LoadCaptcha opens a fresh cookie session and returns
' the captcha. Downloadcsi and DownloadChallanDetails must run after it, because they reuse its
' cookie container and the last HttpReq it left behind, and they post the user's captcha answer
' together with a TAN and a date range. Each network method first reads proxy settings from an XML
' file through ReadProxySettings. Downloadcsi passes the saved reply to CheckValidCSIFile1, which
' sets downlComplete and either archives the file per TAN under the CSI folder or, on a refusal
' page, may fall back to that archived copy.
Imports System.Xml
Imports Activation
Public Class OnlineChallan
    ''' <summary>
    ''' Holds the most recent request. Downloadcsi and DownloadChallanDetails call GetResponse again
    ''' on whatever request LoadCaptcha left here, so LoadCaptcha must run first or that call throws
    ''' and the method returns False.
    ''' </summary>
    Dim HttpReq As Net.HttpWebRequest
    Dim HttpResp As Net.HttpWebResponse
    Dim strPostData As String = ""
    Dim strURL As String = ""
    Dim strByteData As Byte()
    ''' <summary>
    ''' Session cookies. A new container replaces this on every LoadCaptcha call, and all later
    ''' requests share it, which keeps the captcha answer tied to the same server session.
    ''' </summary>
    Private _cookieContn As Net.CookieContainer = Nothing
    Private imgCaptcha As Image
    ''' <summary>
    ''' The result flag returned by Downloadcsi and DownloadChallanDetails; CheckValidCSIFile1
    ''' resets it to False before deciding.
    ''' </summary>
    Dim downlComplete As Boolean = False

    ''' <summary>
    ''' Returns the captcha image, or Nothing on any failure. status is set to "" on success and to
    ''' the exception message on failure, and the wait message is closed in both cases.
    ''' </summary>
    Public Function LoadCaptcha(ByRef status As String) As Image
        Dim web_proxy As Net.WebProxy
        Try
            AppStartup.WriteLog("Load Captcha : ", StringDecoder.ReadString(6450), StringDecoder.ReadString(6477))
            '10/01/2013 Changes Start
            _cookieContn = New Net.CookieContainer()
            '10/01/2013 Changes End
            Me.imgCaptcha = Nothing
            ' Clearing these along with the new cookie container drops any earlier session before
            ' a new captcha is requested.
            Me.strPostData = ""
            Me.strURL = ""
            ' Forces collection of the previous image and request objects before new ones are
            ' made; WaitForPendingFinalizers blocks until their finalizers have run.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Dim strPageUrl As String
            Dim strProxyName As String = ""
            Dim intPortNo As Integer = 0
            Dim strUser As String = ""
            Dim strPass As String = ""
            Dim strDomain As String = ""

            ' Read Setting from Xml 
            ReadProxySettings(Application.StartupPath, strProxyName, intPortNo, strUser, strPass)
            ' Only a non-blank proxy host turns the proxy on. Otherwise web_proxy stays Nothing
            ' and requests keep the default proxy settings.
            If (strProxyName.Trim.Length > 0) Then
                Dim strSProxy As String = IIf(strProxyName.ToLower.StartsWith("http://"), "", "http://") & strProxyName & IIf(intPortNo > 0, ":" & intPortNo.ToString(), "")

                AppStartup.WriteLog("Proxy Setting Specified : " & strSProxy, StringDecoder.ReadString(6546), StringDecoder.ReadString(6573))

                ' The True argument bypasses the proxy for local addresses.
                web_proxy = New Net.WebProxy(strSProxy, True)
                '15/10/2013 Changes Start
                If strUser <> "" And strPass <> "" Then
                    AppStartup.WriteLog("UserName Password Specified : " & strUser, StringDecoder.ReadString(6546), StringDecoder.ReadString(6573))
                    ' Explicit credentials are used only when both user name and password are
                    ' non-empty; strDomain is always "" here.
                    Dim CredCache As New Net.NetworkCredential(strUser, strPass, strDomain)
                    web_proxy.UseDefaultCredentials = False
                    web_proxy.Credentials = CredCache
                Else
                    ' When either value is missing, the proxy gets the logged-on user's default
                    ' credentials.
                    web_proxy.Credentials = Net.CredentialCache.DefaultCredentials
                End If
                '15/10/2013 Changes End
            End If

            ' Sets the protocol process-wide, so it applies to every later connection in the
            ' application and not only to this request.
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            'Generate Captcha 
            AppStartup.WriteLog("Generating Captcha", StringDecoder.ReadString(6450), StringDecoder.ReadString(6477))
            ' This first GET only opens the session so the server can set cookies in _cookieContn;
            ' its body is discarded.
            strPageUrl = "https://www.tdscpc.gov.in/app/jsf/challan.xhtml"

            Me.HttpReq = DirectCast(Net.WebRequest.Create(strPageUrl), Net.HttpWebRequest)
            Me.HttpReq.Method = "GET"
            '10/01/2013 Changes Start
            Me.HttpReq.CookieContainer = _cookieContn
            '10/01/2013 Changes End

            If (strProxyName.Trim.Length > 0 AndAlso web_proxy IsNot Nothing) Then
                Me.HttpReq.Proxy = web_proxy
            End If

            ' Timeout is in milliseconds, so each request waits at most 10 seconds for a response.
            Me.HttpReq.Timeout = 10000
            Me.HttpReq.KeepAlive = False

            ' DoEvents lets the UI repaint between the blocking network calls, which run on the
            ' same thread.
            Application.DoEvents()

            AppStartup.WriteLog("Connecting  ", StringDecoder.ReadString(6450), StringDecoder.ReadString(6477))
            Me.HttpResp = DirectCast(Me.HttpReq.GetResponse(), Net.HttpWebResponse)
            AppStartup.WriteLog("Connected  ", StringDecoder.ReadString(6450), StringDecoder.ReadString(6477))
            ' Closing the response releases the connection before the second request; the cookies
            ' are already stored in the container.
            Me.HttpResp.Close()


            Application.DoEvents()
            System.Threading.Thread.Sleep(500)

            Application.DoEvents()

            ' Fetched with the same cookie container, so the image belongs to the session opened
            ' above and the answer typed later is checked against it.
            strPageUrl = "https://www.tdscpc.gov.in/app/captchaGen.jsp"

            Me.HttpReq = DirectCast(Net.WebRequest.Create(strPageUrl), Net.HttpWebRequest)
            Me.HttpReq.AllowAutoRedirect = True
            '10/01/2013 Changes Start
            Me.HttpReq.CookieContainer = _cookieContn
            '10/01/2013 Changes End

            If (strProxyName.Trim.Length > 0 AndAlso web_proxy IsNot Nothing) Then
                Me.HttpReq.Proxy = web_proxy
            End If

            Me.HttpReq.Timeout = 10000

            Application.DoEvents()


            AppStartup.WriteLog("Fetching Captcha", StringDecoder.ReadString(6450), StringDecoder.ReadString(6477))

            Me.HttpResp = DirectCast(Me.HttpReq.GetResponse(), Net.HttpWebResponse)

            AppStartup.WriteLog("Captcha Fetched", StringDecoder.ReadString(6450), StringDecoder.ReadString(6477))

            System.Threading.Thread.Sleep(1000)
            ' The response stream is not closed here, because GDI+ needs the stream of an image
            ' loaded this way to stay open for the whole life of the image.
            Me.imgCaptcha = Image.FromStream(Me.HttpResp.GetResponseStream())

            AppStartup.WriteLog("Captcha Image Fetched", StringDecoder.ReadString(6450), StringDecoder.ReadString(6477))

            status = ""
            AppStartup.CloseWaitMessage()
            Return imgCaptcha
        Catch ex As Exception
            AppStartup.CloseWaitMessage()
            status = ex.Message
        End Try
        ' Reached only from the Catch block.
        Return Nothing

    End Function

    ''' <summary>
    ''' Matches the signature of the .NET certificate validation delegate and accepts a server
    ''' certificate only when there are no SSL policy errors.
    ''' </summary>
    Public Function RemoteCertificateValidationCallback(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
 ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, _
 ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Posts the captcha answer, TAN and date range to the challan form, writes the reply to Path
    ''' and then lets CheckValidCSIFile1 judge it. The return value is downlComplete as that check
    ''' left it, or False on any exception inside the Try.
    ''' </summary>
    Public Function Downloadcsi(ByVal TANNo As String, ByVal Path As String, ByVal pDateFrom As String, ByVal pDateTo As String, ByVal CSICaptcha As String) As Boolean
        Dim web_proxy As Net.WebProxy
        Dim strTanNo As String = TANNo
        Dim strPageUrl As String = String.Empty


        ' pDateFrom is read as month/day/year, so for a/b/c the month is a, the day b and the year
        ' c. A string with fewer than three parts throws here, before the Try, so the caller sees
        ' the exception.
        Dim strDateFrom As String() = pDateFrom.Split("/".ToCharArray)
        Dim strChallanYearFromDate As String = strDateFrom(2)
        Dim strChallanMonthFromDate As String = strDateFrom(0)
        Dim strChallanDateFromDate As String = strDateFrom(1)


        ' pDateTo is read the other way round, as day/month/year, so for a/b/c the day is a and
        ' the month b.
        Dim strDateTo As String() = pDateTo.Split("/".ToCharArray)
        Dim strChallanYearToDate As String = strDateTo(2)
        Dim strChallanMonthToDate As String = strDateTo(1)
        Dim strChallanDateToDate As String = strDateTo(0)

        Try

            Dim strlocalPath As String = Path


            Try

            Catch ex As Exception
                AppStartup.WriteLog(ex, StringDecoder.ReadString(7188), StringDecoder.ReadString(7201))
            End Try


            ' The wait message opened here is closed on both the success path and the exception
            ' path.
            AppStartup.ShowWaitMessage("CSI downloading ")
            Application.DoEvents()

            Dim strProxyName As String = ""
            Dim intPortNo As Integer = 0
            Dim strUser As String = ""
            Dim strPass As String = ""
            Dim strDomain As String = ""

            ' Read Setting from Xml 
            ReadProxySettings(Application.StartupPath, strProxyName, intPortNo, strUser, strPass)
            If (strProxyName.Trim.Length > 0) Then
                Dim strSProxy As String = IIf(strProxyName.ToLower.StartsWith("http://"), "", "http://") & strProxyName & IIf(intPortNo > 0, ":" & intPortNo.ToString(), "")

                AppStartup.WriteLog("Proxy Setting Specified : " & strSProxy, StringDecoder.ReadString(6546), StringDecoder.ReadString(6573))

                web_proxy = New Net.WebProxy(strSProxy, True)
                '15/10/2013 Changes Start
                If strUser <> "" And strPass <> "" Then
                    AppStartup.WriteLog("UserName Password Specified : " & strUser, StringDecoder.ReadString(6546), StringDecoder.ReadString(6573))
                    Dim CredCache As New Net.NetworkCredential(strUser, strPass, strDomain)
                    web_proxy.UseDefaultCredentials = False
                    web_proxy.Credentials = CredCache
                Else
                    web_proxy.Credentials = Net.CredentialCache.DefaultCredentials
                End If
                '15/10/2013 Changes End
            End If


            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            ' An empty CurrentFolder means the preliminary post has not been sent yet. This branch
            ' first asks again for the response of the request LoadCaptcha left in HttpReq.
            If AppStartup.CurrentFolder = "" Then
                Me.HttpResp = DirectCast(Me.HttpReq.GetResponse(), Net.HttpWebResponse)

                strPageUrl = "https://www.tdscpc.gov.in/app/challan-form-c.xhtml"
                Me.HttpReq = DirectCast(Net.WebRequest.Create(strPageUrl), Net.HttpWebRequest)
                Me.HttpReq.Method = "POST"
                If (strProxyName.Trim.Length > 0 AndAlso web_proxy IsNot Nothing) Then
                    Me.HttpReq.Proxy = web_proxy
                End If
                Me.HttpReq.ContentType = "application/x-www-form-urlencoded"
                Me.HttpReq.CookieContainer = _cookieContn
                Me.HttpReq.KeepAlive = False

                ' Inside this branch CurrentFolder is always empty, so the separator used is "&".
                If AppStartup.CurrentFolder = "" Then
                    AppStartup.CurrentFolder = "&"
                Else : AppStartup.CurrentFolder = "%26"
                End If
                ' The preliminary body joins two decoded fragments around the separator.
                Me.strURL = StringDecoder.ReadString(7458) & AppStartup.CurrentFolder & StringDecoder.ReadString(7479)

                ' The body must be written before GetResponse, because the request is sent only
                ' when the response is asked for.
                Using str_Stream As IO.Stream = HttpReq.GetRequestStream()
                    System.Threading.Thread.Sleep(100)
                    ' ASCII encoding turns any non-ASCII character into a question mark, so the
                    ' body must be plain ASCII.
                    strByteData = System.Text.Encoding.ASCII.GetBytes(Me.strURL)
                    str_Stream.Write(strByteData, 0, strByteData.Length)
                    str_Stream.Close()
                End Using

                Me.HttpResp = DirectCast(Me.HttpReq.GetResponse(), Net.HttpWebResponse)
                Using rdrPost As New IO.StreamReader(Me.HttpResp.GetResponseStream())
                    Me.strPostData = rdrPost.ReadToEnd
                End Using
                Me.HttpResp.Close()
            End If

            Application.DoEvents()

            ' Reset after every run, so each later call sends the preliminary post again.
            AppStartup.CurrentFolder = ""
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12


            strPageUrl = "https://www.tdscpc.gov.in/app/challan-form-c.xhtml"
            Me.HttpReq = DirectCast(Net.WebRequest.Create(strPageUrl), Net.HttpWebRequest)
            Me.HttpReq.Method = "POST"
            Me.HttpReq.ContentType = "application/x-www-form-urlencoded"
            Me.HttpReq.CookieContainer = _cookieContn
            If (strProxyName.Trim.Length > 0 AndAlso web_proxy IsNot Nothing) Then
                Me.HttpReq.Proxy = web_proxy
            End If
            Me.HttpReq.KeepAlive = False
            ' Interleaves decoded fragments with the captcha answer, the TAN and the date parts.
            ' Values are inserted unencoded, so they must already be form-safe. The from-month,
            ' from-day, to-day and to-month each appear twice.
            Me.strURL = StringDecoder.ReadString(7546) & CSICaptcha & StringDecoder.ReadString(7571) & strTanNo & StringDecoder.ReadString(7588) & strChallanMonthFromDate & StringDecoder.ReadString(7621) & strChallanDateFromDate & StringDecoder.ReadString(7654) & strChallanYearFromDate & StringDecoder.ReadString(7687) & strChallanDateToDate & StringDecoder.ReadString(7716) & strChallanMonthToDate & StringDecoder.ReadString(7745) & strChallanYearToDate & StringDecoder.ReadString(7774) & strChallanMonthFromDate & StringDecoder.ReadString(7821) & strChallanDateFromDate & StringDecoder.ReadString(7868) & strChallanDateToDate & StringDecoder.ReadString(7911) & strChallanMonthToDate & StringDecoder.ReadString(7954)
            ' The full body, captcha answer included, is written to the log.
            AppStartup.WriteLog("Posting Data : " & Me.strURL, StringDecoder.ReadString(6450), StringDecoder.ReadString(7201))
            Application.DoEvents()

            Using str_Stream As IO.Stream = HttpReq.GetRequestStream()
                System.Threading.Thread.Sleep(100)
                strByteData = System.Text.Encoding.ASCII.GetBytes(Me.strURL)
                str_Stream.Write(strByteData, 0, strByteData.Length)
                str_Stream.Close()
            End Using

            Application.DoEvents()

            System.Threading.Thread.Sleep(500)

            Me.HttpResp = DirectCast(Me.HttpReq.GetResponse(), Net.HttpWebResponse)
            ' The whole reply is read into memory as one string.
            Dim CsiData As String = New IO.StreamReader(Me.HttpResp.GetResponseStream()).ReadToEnd

            Try
                ' Deleting first makes AppendAllText act as an overwrite. A failed delete is
                ' ignored, and the reply is then appended to the old content.
                IO.File.Delete(strlocalPath)
            Catch exa As Exception
            End Try

            System.IO.File.AppendAllText(strlocalPath, CsiData)

            ' This call decides the return value by setting downlComplete.
            CheckValidCSIFile1(strlocalPath, strTanNo)
            ' Once HttpReq is cleared, the next download without a fresh LoadCaptcha calls
            ' GetResponse on Nothing in the preliminary branch and returns False.
            Me.HttpReq.Abort()
            Me.HttpReq = Nothing
            Application.DoEvents()
            GC.Collect()
            AppStartup.CloseWaitMessage()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            Application.DoEvents()
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, StringDecoder.ReadString(7188), StringDecoder.ReadString(7201))
            Return False
        End Try
        Return downlComplete
    End Function

    ''' <summary>
    ''' Uses the same request sequence as Downloadcsi with a different closing fragment. The reply
    ''' always goes to html.txt in the application folder, and success is set as soon as it is
    ''' written, with no content check.
    ''' </summary>
    Public Function DownloadChallanDetails(ByVal TANNo As String, ByVal Path As String, ByVal pDateFrom As String, ByVal pDateTo As String, ByVal CSICaptcha As String) As Boolean
        Dim web_proxy As Net.WebProxy
        Dim strTanNo As String = TANNo
        Dim strPageUrl As String = String.Empty


        ' Same date splitting as Downloadcsi: the from date as month/day/year, the to date as
        ' day/month/year.
        Dim strDateFrom As String() = pDateFrom.Split("/".ToCharArray)
        Dim strChallanYearFromDate As String = strDateFrom(2)
        Dim strChallanMonthFromDate As String = strDateFrom(0)
        Dim strChallanDateFromDate As String = strDateFrom(1)


        Dim strDateTo As String() = pDateTo.Split("/".ToCharArray)
        Dim strChallanYearToDate As String = strDateTo(2)
        Dim strChallanMonthToDate As String = strDateTo(1)
        Dim strChallanDateToDate As String = strDateTo(0)


        Try

            Try

            Catch ex As Exception
                AppStartup.WriteLog(ex, StringDecoder.ReadString(7188), StringDecoder.ReadString(7201))
            End Try


            AppStartup.ShowWaitMessage("CSI downloading ")
            Application.DoEvents()

            Dim strProxyName As String = ""
            Dim intPortNo As Integer = 0
            Dim strUser As String = ""
            Dim strPass As String = ""
            Dim strDomain As String = ""

            ' Read Setting from Xml 
            ReadProxySettings(Application.StartupPath, strProxyName, intPortNo, strUser, strPass)
            If (strProxyName.Trim.Length > 0) Then
                Dim strSProxy As String = IIf(strProxyName.ToLower.StartsWith("http://"), "", "http://") & strProxyName & IIf(intPortNo > 0, ":" & intPortNo.ToString(), "")

                AppStartup.WriteLog("Proxy Setting Specified : " & strSProxy, StringDecoder.ReadString(6546), StringDecoder.ReadString(6573))

                web_proxy = New Net.WebProxy(strSProxy, True)
                '15/10/2013 Changes Start
                If strUser <> "" And strPass <> "" Then
                    AppStartup.WriteLog("UserName Password Specified : " & strUser, StringDecoder.ReadString(6546), StringDecoder.ReadString(6573))
                    Dim CredCache As New Net.NetworkCredential(strUser, strPass, strDomain)
                    web_proxy.UseDefaultCredentials = False
                    web_proxy.Credentials = CredCache
                Else
                    web_proxy.Credentials = Net.CredentialCache.DefaultCredentials
                End If
                '15/10/2013 Changes End
            End If

            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            ' As in Downloadcsi, this branch needs the HttpReq that LoadCaptcha left behind.
            If AppStartup.CurrentFolder = "" Then
                Me.HttpResp = DirectCast(Me.HttpReq.GetResponse(), Net.HttpWebResponse)

                strPageUrl = "https://www.tdscpc.gov.in/app/challan-form-c.xhtml"
                Me.HttpReq = DirectCast(Net.WebRequest.Create(strPageUrl), Net.HttpWebRequest)
                Me.HttpReq.Method = "POST"
                If (strProxyName.Trim.Length > 0 AndAlso web_proxy IsNot Nothing) Then
                    Me.HttpReq.Proxy = web_proxy
                End If
                Me.HttpReq.ContentType = "application/x-www-form-urlencoded"
                Me.HttpReq.CookieContainer = _cookieContn
                Me.HttpReq.KeepAlive = False

                If AppStartup.CurrentFolder = "" Then
                    AppStartup.CurrentFolder = "&"
                Else : AppStartup.CurrentFolder = "%26"
                End If
                Me.strURL = StringDecoder.ReadString(7458) & AppStartup.CurrentFolder & StringDecoder.ReadString(7479)

                Using str_Stream As IO.Stream = HttpReq.GetRequestStream()
                    System.Threading.Thread.Sleep(100)
                    strByteData = System.Text.Encoding.ASCII.GetBytes(Me.strURL)
                    str_Stream.Write(strByteData, 0, strByteData.Length)
                    str_Stream.Close()
                End Using

                Me.HttpResp = DirectCast(Me.HttpReq.GetResponse(), Net.HttpWebResponse)
                Using rdrPost As New IO.StreamReader(Me.HttpResp.GetResponseStream())
                    Me.strPostData = rdrPost.ReadToEnd
                End Using
                Me.HttpResp.Close()
            End If

            Application.DoEvents()

            AppStartup.CurrentFolder = ""
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12


            strPageUrl = "https://www.tdscpc.gov.in/app/challan-form-c.xhtml"
            Me.HttpReq = DirectCast(Net.WebRequest.Create(strPageUrl), Net.HttpWebRequest)
            Me.HttpReq.Method = "POST"
            Me.HttpReq.ContentType = "application/x-www-form-urlencoded"
            Me.HttpReq.CookieContainer = _cookieContn
            If (strProxyName.Trim.Length > 0 AndAlso web_proxy IsNot Nothing) Then
                Me.HttpReq.Proxy = web_proxy
            End If
            Me.HttpReq.KeepAlive = False
            ' Differs from the Downloadcsi body only in the last decoded fragment.
            Me.strURL = StringDecoder.ReadString(7546) & CSICaptcha & StringDecoder.ReadString(7571) & strTanNo & StringDecoder.ReadString(7588) & strChallanMonthFromDate & StringDecoder.ReadString(7621) & strChallanDateFromDate & StringDecoder.ReadString(7654) & strChallanYearFromDate & StringDecoder.ReadString(7687) & strChallanDateToDate & StringDecoder.ReadString(7716) & strChallanMonthToDate & StringDecoder.ReadString(7745) & strChallanYearToDate & StringDecoder.ReadString(7774) & strChallanMonthFromDate & StringDecoder.ReadString(7821) & strChallanDateFromDate & StringDecoder.ReadString(7868) & strChallanDateToDate & StringDecoder.ReadString(7911) & strChallanMonthToDate & StringDecoder.ReadString(8119)
            AppStartup.WriteLog("Posting Data : " & Me.strURL, StringDecoder.ReadString(6450), StringDecoder.ReadString(7201))
            Application.DoEvents()

            Using str_Stream As IO.Stream = HttpReq.GetRequestStream()
                System.Threading.Thread.Sleep(100)
                strByteData = System.Text.Encoding.ASCII.GetBytes(Me.strURL)
                str_Stream.Write(strByteData, 0, strByteData.Length)
                str_Stream.Close()
            End Using

            Application.DoEvents()

            System.Threading.Thread.Sleep(500)

            Me.HttpResp = DirectCast(Me.HttpReq.GetResponse(), Net.HttpWebResponse)
            Dim Details As String = New IO.StreamReader(Me.HttpResp.GetResponseStream()).ReadToEnd
            Try
                ' A failed delete is ignored, in which case the new reply is appended after the
                ' old text.
                IO.File.Delete(Application.StartupPath & "\html.txt")
            Catch exd As Exception
            End Try
            System.IO.File.AppendAllText(Application.StartupPath & "\html.txt", Details)

            downlComplete = True
            Me.HttpReq.Abort()
            Me.HttpReq = Nothing
            Application.DoEvents()
            GC.Collect()
            AppStartup.CloseWaitMessage()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            Application.DoEvents()
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, StringDecoder.ReadString(7188), StringDecoder.ReadString(7201))
            Return False
        End Try
        Return downlComplete
    End Function

    ''' <summary>
    ''' Copies input to output in 8192-byte chunks until Read returns 0; neither stream is flushed
    ''' or closed here.
    ''' </summary>
    Public Shared Sub CopyStream(input As IO.Stream, output As IO.Stream)
        Dim buffer As Byte() = New Byte(8191) {}
        Dim bytesRead As Integer

        ' InlineAssignHelper stores the count in bytesRead and also returns it, so the loop tests
        ' and writes the same value.
        While InlineAssignHelper(bytesRead, input.Read(buffer, 0, buffer.Length)) > 0
            output.Write(buffer, 0, bytesRead)
        End While
    End Sub
    ''' <summary>
    ''' Reads the whole file and, when it contains the server's permission-refusal text, clears
    ''' IsBusy and shows a message. A missing file does nothing.
    ''' </summary>
    Public Shared Sub CheckValidCSIFile(str_filepath As String) 'Added on TRACES
        Dim str_tanno As String
        str_tanno = String.Empty
        If IO.File.Exists(str_filepath) Then
            Dim str_content As IO.StreamReader
            str_content = New IO.StreamReader(str_filepath)
            Dim data As String
            data = str_content.ReadToEnd
            str_content.Close()

            If data.Contains("You do not have permission to access this page.") Then
                AppStartup.IsBusy = False
                MessageBox.Show("You cannot download CSI using this tool.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets downlComplete for Downloadcsi. It becomes True when the file lacks the refusal text and
    ''' has been archived for the TAN, or when the user accepts the archived copy after a refusal.
    ''' It stays False otherwise, including when the file does not exist.
    ''' </summary>
    Public Sub CheckValidCSIFile1(str_filepath As String, strtan As String) 'Modified on TRACES
        Dim str_tanno As String
        str_tanno = String.Empty
        ' Reset first, so that each early return reports failure unless a branch sets the flag to
        ' True.
        downlComplete = False


        If IO.File.Exists(str_filepath) Then
            Dim data As String
            data = System.IO.File.ReadAllText(str_filepath)

            If data.Contains("You do not have permission to access this page.") Then
                ' RetryCount lives in AppStartup, so refusals are counted across calls and TANs;
                ' nothing here resets it.
                AppStartup.RetryCount = AppStartup.RetryCount + 1
                AppStartup.IsBusy = False
                ' The refused page is removed so it is never taken for a valid CSI file. One retry
                ' after five seconds covers a file that is still held open, and a second failure
                ' is ignored.
                If IO.File.Exists(str_filepath) Then
                    Try
                        IO.File.Delete(str_filepath)
                    Catch ex As Exception
                        Try
                            Threading.Thread.Sleep(5000)
                            IO.File.Delete(str_filepath)
                        Catch ex2 As Exception
                        End Try
                    End Try

                End If
                ' After the increment, the first three refusals (RetryCount 1 to 3) always get the
                ' limit message. From the fourth refusal on, the local copy is offered, but only
                ' when IsLocalCSIExist accepts it. downlComplete stays False on this path.
                If Not (IsLocalCSIExist(strtan)) Or AppStartup.RetryCount < 4 Then

                    MessageBox.Show("Limit exceeded for downloading CSI.Please try after 2 hours.", "Download Csi file", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    Return
                Else
                    ' OK copies the stored file over the download path and counts as success.
                    ' Cancel returns with downlComplete still False.
                    If MessageBox.Show("You cannot download CSI using this tool." & Environment.NewLine & StringDecoder.ReadString(8804), "", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK Then
                        CopyCSI(Application.StartupPath & "\CSI\" & strtan & StringDecoder.ReadString(9035), str_filepath)
                        downlComplete = True
                        Return

                    End If
                    Return
                End If
            Else
                ' A valid reply is copied into the per-TAN archive that IsLocalCSIExist and the
                ' refusal path read later. If the copy throws, downlComplete is not set and the
                ' handler in Downloadcsi returns False.
                SaveCSI(strtan, str_filepath)
                downlComplete = True
            End If


        End If
    End Sub
    ''' <summary>
    ''' Creates the CSI folder and its TAN subfolder under the application folder when they are
    ''' missing, then copies the file there under a decoded file name, overwriting any earlier copy.
    ''' </summary>
    Public Sub SaveCSI(strTAN As String, strCSIfile As String)
        If Not (IO.Directory.Exists(Application.StartupPath & "\CSI")) Then
            Dim dir As IO.DirectoryInfo
            dir = IO.Directory.CreateDirectory(Application.StartupPath & "\CSI")
        End If
        If (IO.Directory.Exists(Application.StartupPath & "\CSI")) Then
            If Not (IO.Directory.Exists(Application.StartupPath & "\CSI\" & strTAN)) Then
                Dim dir As IO.DirectoryInfo
                dir = IO.Directory.CreateDirectory(Application.StartupPath & "\CSI\" & strTAN)
            End If
            If IO.Directory.Exists(Application.StartupPath & "\CSI\" & strTAN) Then
                IO.File.Copy(strCSIfile, Application.StartupPath & "\CSI\" & strTAN & StringDecoder.ReadString(9035), True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Overwrites destination with source; a missing source leaves destination untouched.
    ''' </summary>
    Public Sub CopyCSI(source As String, destination As String)
        If IO.File.Exists(source) Then
            IO.File.Copy(source, destination, True)
        End If
    End Sub
    ''' <summary>
    ''' Accepts the archived file only when it exists and its text contains both the TAN and the
    ''' quoted default path followed by the quoted build version. With path P and version V, the
    ''' searched text is "P"V" with the quotes included.
    ''' </summary>
    Public Function IsLocalCSIExist(strTAN As String) As Boolean
        Dim CSIExist As Boolean = False
        If IO.Directory.Exists(Application.StartupPath & "\CSI") Then
            If IO.Directory.Exists(Application.StartupPath & "\CSI\" & strTAN) Then
                If IO.File.Exists(Application.StartupPath & "\CSI\" & strTAN & StringDecoder.ReadString(9035)) Then
                    Dim str_data As String = String.Empty
                    str_data = IO.File.ReadAllText(Application.StartupPath & "\CSI\" & strTAN & StringDecoder.ReadString(9035))
                    If str_data.Contains("""" & AppStartup.ReadDefaultPath() & """" & AppStartup.GetBuildVersion() & """") And str_data.Contains(strTAN) Then
                        CSIExist = True
                    End If
                End If
            End If
        End If
        Return CSIExist
    End Function

    ''' <summary>
    ''' Assigns the value and returns it, which lets a While condition both store and test it.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, value As T) As T
        target = value
        Return value
    End Function

    ''' <summary>
    ''' Fills the ByRef values from an XML settings file in strPath. A missing file sets all four to
    ''' empty or zero, and each missing or unreadable node falls back to its own default without
    ''' affecting the others. The declared Object result is never set, so callers get Nothing.
    ''' </summary>
    Private Function ReadProxySettings(ByVal strPath As String, ByRef strProxyName As String, ByRef intPortNo As Integer, ByRef strUser As String, ByRef strPass As String) As Object
        Dim strSettingFile As String = strPath & StringDecoder.ReadString(9067)
        Try
            If IO.File.Exists(strSettingFile) Then
                Dim xmlDoc As New XmlDocument()
                ' With no resolver, external DTDs and entities are not fetched during Load.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(strSettingFile)
                Try
                    ' InnerXml keeps XML escapes: a value stored as a&amp;b is read as "a&amp;b",
                    ' not "a&b".
                    strProxyName = xmlDoc.SelectSingleNode(StringDecoder.ReadString(9124)).InnerXml
                Catch ex As Exception
                    strProxyName = ""
                End Try
                Try
                    ' A missing node or non-numeric text throws inside this Try, which leaves the
                    ' port at 0.
                    intPortNo = System.Convert.ToInt32(xmlDoc.SelectSingleNode(StringDecoder.ReadString(9143)).InnerXml)
                Catch ex As Exception
                    intPortNo = 0
                End Try
                Try
                    ' Unlike the proxy and port reads, InnerText returns the unescaped text.
                    strUser = xmlDoc.SelectSingleNode(StringDecoder.ReadString(9162)).InnerText
                Catch ex As Exception
                    strUser = ""
                End Try
                Try
                    strPass = xmlDoc.SelectSingleNode(StringDecoder.ReadString(9189)).InnerText
                Catch ex As Exception
                    strPass = ""
                End Try
            Else
                strProxyName = ""
                intPortNo = 0
                strUser = ""
                strPass = ""
            End If
        Catch ex As Exception
            ' If Load itself fails, the ByRef values keep what the caller passed, which is "" and
            ' 0 in each caller here.
            AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(6546), StringDecoder.ReadString(9216))
        End Try
    End Function

End Class
