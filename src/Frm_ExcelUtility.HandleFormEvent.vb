Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles clause wires this to Label11's Click; clicking it runs nothing.
    ''' </summary>
    Private Sub HandleFormEvent(sender As Object, e As EventArgs) Handles Label11.Click

    End Sub
End Class
