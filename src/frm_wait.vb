''' <summary>
''' The shared wait window (AppStartup.ShowWaitMessage, MdlMain.StartWaiting). It is shown
''' modeless while the caller keeps the UI thread busy, so each change repaints at once.
''' </summary>
Public Class frm_wait

    ''' <summary>
    ''' Shows the window with the message; an empty message keeps the default text.
    ''' </summary>
    Public Overloads Sub Show(ByVal message As String)
        MyBase.Show()
        UpdateValues(message)
    End Sub

    Public Sub UpdateValues(ByVal message As String)
        If IsDisposed Then Exit Sub
        If message <> "" Then lblMessage.Text = message
        Refresh()
    End Sub

End Class
