' Stand-in for the Windows Media Player ActiveX control (AxWMPLib.AxWindowsMediaPlayer). No media engine
' here: a plain control that holds the media URL and paints its file name.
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
                If _url <> "" AndAlso settings.autoStart Then Ctlcontrols.play()
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, IO.Path.GetFileName(_url), Font, ClientRectangle, ForeColor)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace WMPLib
    Public Class IWMPSettings
        Public Property autoStart As Boolean = True
    End Class

    Public Class IWMPControls
        Private ReadOnly _player As Control
        Friend Sub New(player As Control)
            _player = player
        End Sub
        ''' <summary>No media engine: playing only repaints the player.</summary>
        Public Sub play()
            _player.Invalidate()
        End Sub
        ''' <summary>Single-item playlist: next has nothing to move to.</summary>
        Public Sub [next]()
        End Sub
    End Class
End Namespace
