' Lets the user pick a deductee name from the open main window's list and has that window filter
' by it; both steps need that window to be open.
Imports Activation

Public Class frm_SearchDeductee
    ' The open main window, whose deductee list and filter this window uses.
    Private ReadOnly Property ExcelUtilityWindow As Frm_ExcelUtility
        Get
            Return Application.OpenForms.OfType(Of Frm_ExcelUtility)().FirstOrDefault()
        End Get
    End Property

    Private Sub ClearDeductees()
        cboDeductee.Items.Clear()
    End Sub

    Private Sub frm_SearchDeductee_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            cboDeductee.Items.Clear()
            AppStartup.ShowWaitMessage("")
            cboDeductee.Items.AddRange(ExcelUtilityWindow.FillCombo("DeducteeName").Items.Cast(Of String).ToArray)
            ' Index 0 is set only on a non-empty list, where setting it would throw.
            If cboDeductee.Items.Count > 0 Then cboDeductee.SelectedIndex = 0
            AppStartup.CloseWaitMessage()
        Catch ex As Exception
            ' Closes the wait message and tells the user if loading fails.
            AppStartup.CloseWaitMessage()
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    Private Sub cmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
        ' Sends at most four leading characters, so a two-letter name is sent whole; Math.Min
        ' keeps Substring from throwing on shorter or empty text.
        Call ExcelUtilityWindow.SearchDeducteebyFilter(cboDeductee.Text.Substring(0, Math.Min(4, cboDeductee.Text.Length)), "Deducteename")
    End Sub
End Class
