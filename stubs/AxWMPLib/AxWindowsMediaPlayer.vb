' Stand-in for the Windows Media Player ActiveX control (AxWMPLib.AxWindowsMediaPlayer). No media engine
' here: a plain control that holds the media URL and play state and paints them.
Imports System.ComponentModel

Namespace AxWMPLib

    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Property settings As New WMPLib.IWMPSettings()
        Public ReadOnly Property Ctlcontrols As WMPLib.IWMPControls
        Public Property OcxState As AxHost.State
        Private _url As String = ""

        Public Sub New()
            Ctlcontrols = New WMPLib.IWMPControls(Me)
            BackColor = Color.Black
            ForeColor = Color.White
        End Sub

        ''' <summary>Setting it loads the media; with settings.autoStart it starts playing.</summary>
        Public Property URL As String
            Get
                Return _url
            End Get
            Set(value As String)
                _url = If(value, "")
                Ctlcontrols.playState = If(_url = "", WMPLib.WMPPlayState.wmppsUndefined, WMPLib.WMPPlayState.wmppsReady)
                If _url <> "" AndAlso settings.autoStart Then Ctlcontrols.play()
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, Ctlcontrols.playState.ToString().Substring(5) & "  " & IO.Path.GetFileName(_url), Font, ClientRectangle, ForeColor)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace WMPLib
    Public Enum WMPPlayState
        wmppsUndefined = 0
        wmppsPlaying = 3
        wmppsReady = 10
    End Enum

    Public Class IWMPSettings
        Public Property autoStart As Boolean = True
    End Class

    Public Class IWMPControls
        Private ReadOnly _player As Control
        Public Property playState As WMPPlayState
        Friend Sub New(player As Control)
            _player = player
        End Sub
        Private Function Media() As String
            Return DirectCast(_player, AxWMPLib.AxWindowsMediaPlayer).URL
        End Function
        ''' <summary>Plays the loaded media when its file exists (or it is a web address).</summary>
        Public Sub play()
            Dim m = Media()
            If m <> "" AndAlso (IO.File.Exists(m) OrElse m.Contains("://")) Then playState = WMPPlayState.wmppsPlaying
            _player.Invalidate()
        End Sub
        ''' <summary>Single-item playlist: next has nothing to move to.</summary>
        Public Sub [next]()
        End Sub
    End Class
End Namespace
