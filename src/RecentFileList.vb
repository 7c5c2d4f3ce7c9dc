''' <summary>
''' Lists the workbooks the program knows. No list of recent files is kept anywhere, so this is
''' only the workbook it was started with (AppStartup.ActiveFilePath). Open reloads the picked
''' workbook in the main window through Excel_Load, whose IsStarted branch loads ActiveFilePath.
''' </summary>
Public Class RecentFileList

    Private Sub RecentFileList_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        lstFiles.Items.Clear()
        If Activation.AppStartup.ActiveFilePath <> "" Then lstFiles.Items.Add(Activation.AppStartup.ActiveFilePath)
        If lstFiles.Items.Count > 0 Then lstFiles.SelectedIndex = 0
        btnOpen.Enabled = lstFiles.Items.Count > 0
    End Sub

    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpen.Click, lstFiles.DoubleClick
        If lstFiles.SelectedItem Is Nothing Then Exit Sub
        Dim picked As String = CStr(lstFiles.SelectedItem)
        Dim main As Frm_ExcelUtility = Application.OpenForms.OfType(Of Frm_ExcelUtility)().FirstOrDefault()
        If main Is Nothing Then Exit Sub
        Activation.AppStartup.ActiveFilePath = picked
        Activation.AppStartup.IsStarted = True
        IsOpenfromRecentfile = True
        Hide()
        main.Excel_Load()
        DialogResult = DialogResult.OK
    End Sub

End Class
