' Stand-in for the vendor's download libraries (BrasatiaDownload, CNetGet, End_Video_Tool), which can't be had:
' real HTTP downloads with System.Net; the proxy is the process-wide WebRequest.DefaultWebProxy.
Imports System.Net
Imports System.Threading

Namespace BrasatiaDownload.Ext.Protocols
    Public Class ProxyLAN
        ''' <summary>Routes later web requests through host:port, with the user's credentials when a user is given.</summary>
        Public Sub setProxy(address As String, port As Integer, userId As String, password As String)
            Dim proxy As New WebProxy(address, port)
            If Not String.IsNullOrEmpty(userId) Then proxy.Credentials = New NetworkCredential(userId, password) Else proxy.UseDefaultCredentials = True
            WebRequest.DefaultWebProxy = proxy
        End Sub
        ''' <summary>Back to the system's proxy settings.</summary>
        Public Sub ResetProxy()
            WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy()
        End Sub
    End Class
End Namespace

Namespace BrasatiaDownload.Core
    Public Enum DownloaderState
        Preparing
        Working
        Completed
        [Error]
    End Enum

    ''' <summary>Set once the server has answered; the program only waits for it to be there.</summary>
    Public Class RemoteFileInfo
    End Class
End Namespace

Namespace BrasatiaDownload
    Public Class ResourceLocation
        Public Property URL As String
    End Class

    ''' <summary>One file fetched on a background thread into LocalFile.</summary>
    Public Class Downloader
        Public ReadOnly Property ResourceLocation As ResourceLocation
        Public ReadOnly Property LocalFile As String
        Public Property State As Core.DownloaderState
        Public Property RemoteFileInfo As Core.RemoteFileInfo

        Friend Sub New(rl As ResourceLocation, localFile As String)
            ResourceLocation = rl
            Me.LocalFile = localFile
        End Sub

        Public Sub Start()
            State = Core.DownloaderState.Preparing
            Dim t As New Thread(AddressOf Run) With {.IsBackground = True}
            t.Start()
        End Sub

        Private Sub Run()
            Try
                Dim request = DirectCast(WebRequest.Create(ResourceLocation.URL), HttpWebRequest)
                Using response = DirectCast(request.GetResponse(), HttpWebResponse)
                    RemoteFileInfo = New Core.RemoteFileInfo()
                    State = Core.DownloaderState.Working
                    Using body = response.GetResponseStream()
                        Using out = IO.File.Create(LocalFile)
                            body.CopyTo(out)
                        End Using
                    End Using
                End Using
                State = Core.DownloaderState.Completed
            Catch ex As Exception
                State = Core.DownloaderState.Error
            End Try
        End Sub
    End Class

    Public Class DownloadManager
        Public Shared ReadOnly Property Instance As New DownloadManager()

        ''' <summary>Queues the download of rl to localFile (mirrors and segment count are not used: one stream) and starts it when autoStart.</summary>
        Public Function Add_BackGround(rl As ResourceLocation, mirrors As ResourceLocation(), localFile As String, segmentCount As Integer, autoStart As Boolean) As Downloader
            Dim d As New Downloader(rl, localFile)
            If autoStart Then d.Start()
            Return d
        End Function
    End Class
End Namespace

Namespace End_Video_Tool
    Public Class Show_Brasatia
        ''' <summary>Id of the tutorial video on the video site; empty until set.</summary>
        Public Shared Property increment_ID_downvideo As String = ""
    End Class
End Namespace

''' <summary>Fetches a URL into a file (blocking), through WebRequest.DefaultWebProxy.</summary>
Public Class CNetGet
    Private _proxy As IWebProxy

    Public Sub Init(Optional proxy As IWebProxy = Nothing)
        _proxy = If(proxy, WebRequest.DefaultWebProxy)
    End Sub

    Public Sub ReadUrl(url As String, fileName As String)
        Using wc As New WebClient()
            If _proxy IsNot Nothing Then wc.Proxy = _proxy
            wc.DownloadFile(url, fileName)
        End Using
    End Sub
End Class
