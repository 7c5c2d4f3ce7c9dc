''' <summary>
''' Video Class
''' </summary>
Public Class FrmVideo
    Dim Language As String
    Dim FileName1 As String
    ''' <summary>
    ''' On Form Load
    ''' </summary>
    Private Sub FrmVideo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.StartPosition = FormStartPosition.CenterScreen
        ' With the borderless 1062x580 form, the player is sized to 1032x560.
        AxWindowsMediaPlayer1.Width = Me.Width - 30
        AxWindowsMediaPlayer1.Height = Me.Height - 20
        Label2.Width = 20
        Label2.Height = 10
        ' Language is Nothing unless SetOption ran before Load, and then ToUpper throws. "cs" in
        ' any letter case picks CS.wmv; every other value, including an empty string, picks
        ' Invoice.wmv.
        If Language.ToUpper = "CS" Then
            FileName1 = Application.StartupPath + "\CS.wmv"
        Else
            FileName1 = Application.StartupPath + "\Invoice.wmv"
        End If
        Dim size As Double = 0
        Dim fx As IO.FileInfo
        fx = New IO.FileInfo(FileName1)
        If IO.File.Exists(FileName1) = True Then
            Dim fileSize As Long
            fileSize = fx.Length
            If Language.ToUpper = "CS" Then
                size = 27125251
            Else
                size = 24233801
            End If
            ' A file shorter than the minimum byte count for its language counts as incomplete.
            ' For example, a 27,000,000-byte CS.wmv is below 27,125,251, so the download prompt
            ' appears instead of playback.
            If fileSize >= size Then
                Playdemo(FileName1)
            Else
                If MessageBox.Show("Current Setup contains demo videos. " + vbLf + "Do you want to download it ?", "Confirm", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    Try
                        ' The short file is deleted before the download dialog opens. If the
                        ' delete or the dialog throws, the user sees a message and the form
                        ' closes.
                        IO.File.Delete(FileName1)
                        Activation.AppStartup.DownloadVideoForm = New Frm_DownloadVideo
                        Activation.AppStartup.DownloadVideoForm.SetOption(Language)
                        Activation.AppStartup.DownloadVideoForm.ShowDialog()
                        Activation.AppStartup.DownloadVideoForm.Close()
                    Catch ex As Exception
                        MessageBox.Show("Error in deleting file")
                        Me.Close()
                    End Try
                End If
            End If
        Else
            If MessageBox.Show("Current Setup does Not contains demo videos. " + vbLf + "Do you want to download it ?", "Confirm", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                Try
                    Activation.AppStartup.DownloadVideoForm = New Frm_DownloadVideo
                    Activation.AppStartup.DownloadVideoForm.SetOption(Language)
                    Activation.AppStartup.DownloadVideoForm.ShowDialog()
                    Activation.AppStartup.DownloadVideoForm.Close()
                    ' The file is checked again after the dialog closes and plays only if it now
                    ' reaches the minimum size. Otherwise the form stays open with nothing
                    ' playing.
                    If IO.File.Exists(FileName1) = True Then

                        fx = New IO.FileInfo(FileName1)
                        Dim fileSize As Long
                        fileSize = fx.Length
                        If Language.ToUpper = "CS" Then
                            size = 27125251
                        Else
                            size = 24233801
                        End If
                        If fileSize >= size Then
                            Playdemo(FileName1)
                        End If
                    End If
                Catch ex As Exception
                    MessageBox.Show("Error in deleting file")
                    Me.Close()
                End Try
            End If

        End If

    End Sub
    ''' <summary>
    ''' SetOption
    ''' </summary>
    Public Sub SetOption(ByVal Language As String)
        ' Call this before showing the form, because Load reads Language.
        Me.Language = Language
    End Sub
    ''' <summary>
    ''' Play Video
    ''' </summary>
    Public Sub Playdemo(ByVal filepath As String)
        Me.AxWindowsMediaPlayer1.settings.autoStart = True
        AxWindowsMediaPlayer1.URL = filepath
        AxWindowsMediaPlayer1.Ctlcontrols.next()
        AxWindowsMediaPlayer1.Ctlcontrols.play()
    End Sub

    Private Sub FrmVideo_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
        Catch ex As Exception
            MsgBox("")
        End Try
    End Sub

    Private Sub FrmVideo_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click
        Try
            Me.Hide()
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Label2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click
        Try
            Me.Hide()
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
