' Pattern checks that each take a cell's text and return whether it fits a format: unsigned
' decimal, placeholder or seven digits, three digits, or a dd/MM/yyyy date, plus two that accept
' anything. The export handler sets the export flag, runs the verify handler, then reads
' _isCancelled.
Imports System.Text.RegularExpressions
Imports System.Globalization
Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Function IsUnsignedDecimal(ByVal cellValue As String) As Boolean
        ' "12" and "3.50" match, while ".5", "5." and "-1" do not.
        If Regex.IsMatch(cellValue, "^[0-9]+([.][0-9]+)?$") Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsPlaceholderOrSevenDigits(ByVal cellValue As String) As Boolean
        ' Comparison is case-sensitive, so "Na" fails, and "00" fails here.
        If cellValue = "NA" Or cellValue = "0" Or cellValue = "na" Then
            Return True
        Else
            ' Anchors force exactly seven digits: "1234567" passes, "123456" fails.
            If Regex.IsMatch(cellValue, "^([0-9]{7})$") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Function IsThreeDigits(ByVal cellValue As String) As Boolean
        If Regex.IsMatch(cellValue, "^([0-9]{3})$") Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsValidDate(ByVal dateTocheck As String) As Boolean
        Dim p As New Regex("^([0-9]{2})([/])([0-9]{2})([/])([0-9]{4})$")
        Dim isMatch As Boolean = p.IsMatch(dateTocheck.Trim())
        Dim dt As DateTime
        ' Exact format means "05/03/2024" passes, but "5/3/2024" and "31/02/2024" fail.
        If Not DateTime.TryParseExact(dateTocheck, "dd/MM/yyyy", New CultureInfo("en-US"), DateTimeStyles.None, dt) Then
            Return False
        Else
            Return True
        End If

    End Function
    Private Function AcceptAnyInput(ByVal cellValue As String) As Boolean
        Return True
    End Function
    Private Function AcceptAnyValue(ByVal cellValue As String) As Boolean
        Return True
    End Function

    Private Sub DoNothing()
    End Sub
    Public Sub btn_export_Click(sender As Object, e As EventArgs) Handles btn_GenerateText.Click, GenerateTextFileToolStripMenuItem.Click
        _exportRequested = True
        ' The flag is set first so it is already in place while BtnVerify_Click runs.
        BtnVerify_Click(sender, e)
        If _isCancelled = False Then
            MsgBox("Please verify the file first")
        End If
    End Sub


End Class
