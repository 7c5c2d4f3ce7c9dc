''' <summary>
''' Fetches the challan status (CSI) file for the export when the companion tool is missing. It
''' asks the date range and the captcha of one OnlineChallan session and downloads the file into
''' the export's folder. Only a completed download sets AppStartup.IsBusy back to True, which lets
''' ExportAssessmentData go on; Cancel leaves it False and the export stops.
''' </summary>
Public Class frmcsidate

    Private challan As New OnlineChallan()

    Private Sub frmcsidate_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If CSIfromdate > Date.MinValue Then dtpFrom.Value = CSIfromdate
        If CSITodate > Date.MinValue Then dtpTo.Value = CSITodate
    End Sub

    Private Sub frmcsidate_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        LoadCaptcha()
    End Sub

    ''' <summary>
    ''' Starts a new portal session; the captcha belongs to it, so a failed download loads a new one.
    ''' </summary>
    Private Sub LoadCaptcha() Handles btnRefresh.Click
        Dim status As String = ""
        txtCaptcha.Text = ""
        Activation.AppStartup.ShowWaitMessage("Loading captcha")
        picCaptcha.Image = challan.LoadCaptcha(status)
        If picCaptcha.Image Is Nothing Then lblStatus.Text = "The captcha could not be loaded: " & status
        txtCaptcha.Focus()
    End Sub

    Private Sub btnDownload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDownload.Click
        ' The same folder as the export's target (text before the last separator of StatusText).
        Dim target As String = Activation.AppStartup.StatusText
        target = Strings.Left(target, Len(target) - InStr(1, StrReverse(target), Activation.StringDecoder.ReadString(17030), CompareMethod.Binary))
        TANNoForCSI = Activation.AppStartup.SelectedTan
        CSIfromdate = dtpFrom.Value.Date
        CSITodate = dtpTo.Value.Date
        ' Downloadcsi reads the from date as month/day/year and the to date as day/month/year.
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        lblStatus.Text = ""
        If challan.Downloadcsi(TANNoForCSI, target & Activation.StringDecoder.ReadString(15772), CSIfromdate.ToString("MM/dd/yyyy", inv), CSITodate.ToString("dd/MM/yyyy", inv), txtCaptcha.Text.Trim()) Then
            Activation.AppStartup.IsBusy = True
            DialogResult = DialogResult.OK
        Else
            LoadCaptcha()
            lblStatus.Text = "The file could not be downloaded. " & lblStatus.Text
        End If
    End Sub

End Class
