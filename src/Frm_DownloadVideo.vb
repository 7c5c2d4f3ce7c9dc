' A download form that, when it loads, builds a watch URL from a fixed base plus the ID in
' End_Video_Tool.Show_Brasatia.increment_ID_downvideo and saves the result into the application's
' startup folder. SetOption must be called before the form loads, because startDowload reads
' strLanguage, which has no default. DownloadVideo applies any proxy read from proxy.xml by
' getproxySetting, fetches through CNetGet, and then closes the form. IsNetworkAVBL uses the same
' proxy settings to test connectivity. ReadRetryCount uses blnIsProxy, which DownloadVideo resets.
Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Threading
Imports BrasatiaDownload.Core
Imports Express

Public Class Frm_DownloadVideo
    ''' <summary>
    ''' Base address set in Load; startDowload appends the video ID to it, and an extra query suffix
    ''' for one language.
    ''' </summary>
    Dim WebURL As String = ""
    ''' <summary>
    ''' ReadRetryCount returns 1 while this is True; DownloadVideo and DownloadVideo_old reset it to
    ''' False before each attempt.
    ''' </summary>
    Dim blnIsProxy As Boolean = False
    Dim strDownloadURl As String = ""
    Dim strDownloadLocFile As String = ""
    ''' <summary>
    ''' Set only by SetOption or SetOption_old; while it is Nothing, the ToUpper call in
    ''' startDowload throws.
    ''' </summary>
    Dim strLanguage As String
    Dim objWebClient As WebClient
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The download runs straight from Load, so the form starts working as soon as it is shown and
    ''' closes itself once DownloadVideo finishes or fails.
    ''' </summary>
    Private Sub Frm_DownloadVideo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.StartPosition = FormStartPosition.CenterScreen
        WebURL = "https://www.youtube.com/watch?v="
        startDowload()
    End Sub
    Private Sub startDowload()
        ' The comparison ignores case, so "telugu" or "Telugu" yields the URL with the suffix and
        ' a .mp4 file. Any other language yields the plain URL and a .flv file; both files use the
        ' same base name in the startup folder.
        If strLanguage.ToUpper = "TELUGU" Then
            strDownloadURl = WebURL & End_Video_Tool.Show_Brasatia.increment_ID_downvideo & "&ap=%2526fmt%3d264"
            strDownloadLocFile = Application.StartupPath & "\Brasatia-e-TDSReviseExcel.mp4"
        Else
            strDownloadURl = WebURL & End_Video_Tool.Show_Brasatia.increment_ID_downvideo
            strDownloadLocFile = Application.StartupPath & "\Brasatia-e-TDSReviseExcel.flv"
        End If
        DownloadVideo(strDownloadURl, strDownloadLocFile)
    End Sub
    ''' <summary>
    ''' Anything that is not a web address is treated as a local path and copied over
    ''' destinationFile. Copy failures are swallowed, and in that branch the form is not closed.
    ''' </summary>
    Private Sub DownloadVideo(url As String, destinationFile As String)
        Dim netGet As New CNetGet()

        If Not (url.ToLower().Contains("http://") Or url.ToLower().Contains("https://")) Then

            Try

                File.Copy(url, destinationFile, True)
            Catch e As Exception
            End Try

            Exit Sub
        End If
        blnIsProxy = False

        Dim proxyname As String = ""
        Dim port As Integer = 0
        Dim ID As String = ""
        Dim pass As String = ""



        Try

            Dim proxy As New BrasatiaDownload.Ext.Protocols.ProxyLAN

            ' Proxy read errors are swallowed, so the download still goes ahead with whatever
            ' proxy state ProxyLAN already had.
            getproxySetting(Windows.Forms.Application.StartupPath, proxyname, port, ID, pass)
            ' A proxy is applied only when both a host name and a positive port are present;
            ' otherwise ResetProxy clears it.
            If proxyname.Length > 0 And port > 0 Then
                Activation.AppStartup.WriteLog("proxy name port", Me.Name, "proxy name:" & proxyname & " Port:  " & port.ToString & " ID: " & ID)
                proxy.setProxy(proxyname, port, ID, pass)
            Else
                proxy.ResetProxy()
            End If
        Catch ex As Exception

        End Try

        ' This is process-wide: requests with a body no longer wait for an HTTP 100-Continue reply
        ' before sending it.
        ServicePointManager.Expect100Continue = False

        Try
            Activation.AppStartup.ShowWaitMessage("download started..")
            netGet.Init(Nothing)
            netGet.ReadUrl(url, destinationFile)
            Activation.AppStartup.CloseWaitMessage()
            ' Reached only when ReadUrl returns without throwing. On failure the Catch closes the
            ' wait message and this form.
            Me.Close()
        Catch ex As Exception
            Activation.AppStartup.CloseWaitMessage()
            MessageBox.Show(ex.Message)
            Me.Close()
        End Try

    End Sub
    Private Sub DownloadVideo_old(url As String, destinationFile As String)
        If Not (url.ToLower().Contains("http://")) Then
            Try
                File.Copy(url, destinationFile, True)
            Catch e As Exception
            End Try

            Exit Sub
        End If
        blnIsProxy = False

        Dim proxyname As String = ""
        Dim port As Integer = 0
        Dim ID As String = ""
        Dim pass As String = ""
        Try

            Dim proxy As New BrasatiaDownload.Ext.Protocols.ProxyLAN

            getproxySetting(Windows.Forms.Application.StartupPath, proxyname, port, ID, pass)
            If proxyname.Length > 0 And port > 0 Then
                Activation.AppStartup.WriteLog("proxy name port", Me.Name, "proxy name:" & proxyname & " Port:  " & port.ToString & " ID: " & ID)
                proxy.setProxy(proxyname, port, ID, pass)
            Else
                proxy.ResetProxy()
            End If
        Catch ex As Exception

        End Try

        ServicePointManager.Expect100Continue = False

        Try
            Dim rls As New BrasatiaDownload.ResourceLocation()
            rls.URL = url

            Dim webdownload As BrasatiaDownload.Downloader = BrasatiaDownload.DownloadManager.Instance.Add_BackGround(rls, Nothing, destinationFile, 5, True)
            Thread.Sleep(1000)
            Dim remoteInfo As BrasatiaDownload.Core.RemoteFileInfo
            ' Polls once per second until remote file info appears, or leaves early when the
            ' download reaches Completed or Error.
            Do
                Thread.Sleep(1000)
                If webdownload.State = DownloaderState.Completed Or webdownload.State = DownloaderState.[Error] Then
                    Exit Do
                End If
                remoteInfo = webdownload.RemoteFileInfo
            Loop While remoteInfo Is Nothing
            ' Spins without sleeping and pumps messages through DoEvents; it ends only on
            ' Completed or Error, and exceptions inside the loop are ignored.
            Do
                Try
                    Application.DoEvents()
                    If webdownload.State = BrasatiaDownload.Core.DownloaderState.Completed Or webdownload.State = DownloaderState.[Error] Then
                        Exit Do
                    End If
                Catch ex As Exception
                End Try
            Loop
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The file is missing, fails to load or lacks the retryCount node (a null node throws), giving
    ''' 5. Val reads leading digits, so "3x" gives 3 and "abc" gives 0, not 5.
    ''' </summary>
    Private Function ReadRetryCount() As Integer
        If blnIsProxy = True Then
            Return 1

        ElseIf (File.Exists(Application.StartupPath & "\VideoDownloader.xml")) Then
            Try
                Dim xml_Doc As New XmlDocument
                ' With no resolver, external DTDs and entities in the file are not fetched.
                xml_Doc.XmlResolver = Nothing
                xml_Doc.Load(Application.StartupPath & "\VideoDownloader.xml")
                Return CInt(Val(xml_Doc.SelectSingleNode("Downloader/retryCount").InnerText))
            Catch ex As Exception
                Return 5
            End Try

        Else
            Return 5
        End If

    End Function
    ''' <summary>
    ''' A ping with a 3000 ms timeout comes first. If it fails, the method downloads a fixed page
    ''' through the configured proxy and returns True only if a non-empty file results.
    ''' </summary>
    Public Function IsNetworkAVBL() As Boolean
        Dim blnval As Boolean
        Dim HostName As String = "www.google.com"
        Dim isconnect As New Net.NetworkInformation.Ping
        Try
            Dim reply As Net.NetworkInformation.PingReply = isconnect.Send(HostName, 3000)
            If reply.Status = Net.NetworkInformation.IPStatus.Success Then
                blnval = True
            End If
        Catch
            blnval = False
        End Try
        If blnval = False Then
            Try
                Dim wc As New WebClient()
                If (Directory.Exists(Application.StartupPath & "\Downloads") = False) Then
                    Directory.CreateDirectory(Application.StartupPath & "\Downloads")
                End If
                ' The old copy is removed so that a file left over from an earlier run does not
                ' count as success; a failed delete is ignored.
                If (File.Exists(Application.StartupPath & "\Downloads\VideoDownloader.xml") = True) Then
                    Try
                        File.Delete(Application.StartupPath & "\Downloads\VideoDownloader.xml")
                    Catch ex As Exception
                    End Try
                End If
                Try
                    Dim proxyname As String = ""
                    Dim port As Integer = 0
                    Dim ID As String = ""
                    Dim pass As String = ""
                    getproxySetting(Windows.Forms.Application.StartupPath, proxyname, port, ID, pass)
                    If proxyname.Length > 0 And port > 0 Then
                        Dim proxyObj = New WebProxy("http://" & proxyname & ":" & port)
                        ' Explicit credentials are used only when both user and password are
                        ' non-empty; otherwise the current Windows user's default credentials go
                        ' to the proxy.
                        If ID <> "" And pass <> "" Then
                            Activation.AppStartup.WriteLog("Proxy user: " & ID, "Proxy", "IsNetworkAVBL")
                            Dim myCache As New NetworkCredential(ID, pass)
                            proxyObj.UseDefaultCredentials = False
                            proxyObj.Credentials = myCache
                        Else
                            proxyObj.Credentials = CredentialCache.DefaultCredentials
                        End If
                        wc.Proxy = proxyObj
                    End If
                    ' The page content is never read; only whether the file exists and its length
                    ' decide the result.
                    wc.DownloadFile("http://www.ironpython.net/", Application.StartupPath & "\Downloads\VideoDownloader.xml")
                    wc = Nothing
                Catch ex As Exception
                End Try

                GC.Collect()
                If (File.Exists(Application.StartupPath & "\Downloads\VideoDownloader.xml") = True) Then
                    Dim downloadedFile As New IO.FileInfo(Application.StartupPath & "\Downloads\VideoDownloader.xml")
                    If downloadedFile.Length > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else

                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        Else
            Return True
        End If
    End Function
    Public Sub SetOption(ByVal Language As String)
        strLanguage = Language
    End Sub
    Private Sub SetOption_old(language As String)
        strLanguage = language
    End Sub

    ''' <summary>
    ''' Each field falls back to "" or 0 on its own when its node is missing, and all four do when
    ''' proxy.xml is absent. If loading the XML throws, the outer Catch leaves the ByRef arguments
    ''' as the caller passed them, so callers start them at ""/0.
    ''' </summary>
    Public Sub getproxySetting(ByVal path As String, ByRef name As String, ByRef port As Integer, ByRef uname As String, ByRef pwd As String)
        Dim fileName As String = path & "\proxy.xml"
        Try
            If File.Exists(fileName) Then
                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(fileName)

                Try
                    ' InnerXml keeps markup, so an escaped "&amp;" comes back as "&amp;", not "&".
                    name = xmlDoc.SelectSingleNode("Proxy/name").InnerXml
                Catch ex As Exception
                    name = ""
                End Try
                Try
                    ' Val reads leading digits: "8080" gives 8080, "80a" gives 80, and non-numeric
                    ' text gives 0, which callers treat as no proxy. A value too large for Integer
                    ' makes CInt throw, which also yields 0.
                    port = CInt(Val(xmlDoc.SelectSingleNode("Proxy/Port").InnerXml))
                Catch ex As Exception
                    port = 0
                End Try

                Try
                    ' InnerText, unlike the InnerXml used for name and port, returns
                    ' entity-decoded text, so "&amp;" in a user name or password becomes "&".
                    uname = xmlDoc.SelectSingleNode("Proxy/Uname").InnerText
                Catch ex As Exception
                    uname = ""
                End Try
                Try
                    pwd = xmlDoc.SelectSingleNode("Proxy/Pwd").InnerText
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

        End Try

    End Sub
End Class
