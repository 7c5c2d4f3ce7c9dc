' Raises the form to the front and gives it focus when its size limits change or it starts
' closing, maximizing it first when closing; a click on groupBox2 is handled but does nothing.
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports ExtExpress
Imports DevExpress.Spreadsheet
Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Sub OnNoOpEvent(sender As Object, e As EventArgs) Handles groupBox2.Click

    End Sub

    ''' <summary>
    ''' Fires when the MaximumSize property changes, not when the window is maximized.
    ''' </summary>
    Private Sub BringFormToFrontAndFocus(sender As Object, e As EventArgs) Handles Me.MaximumSizeChanged
        Me.BringToFront()
        Me.Focus()
    End Sub

    Private Sub BringFormToFrontAndTryFocus(sender As Object, e As EventArgs) Handles Me.MinimumSizeChanged
        Me.BringToFront()
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Nothing here cancels the close.
    ''' </summary>
    Private Sub MaximizeAndFocusOnClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Me.WindowState = FormWindowState.Maximized

        Me.BringToFront()
        Me.Focus()
    End Sub



End Class
