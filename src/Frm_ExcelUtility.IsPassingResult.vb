' Decides whether a TDS rate, given as text, meets the minimum for a section code, and returns
' False when the rate falls below it. The section is trimmed and upper-cased, then run through one
' ElseIf chain in which the first matching branch decides. A section that matches no branch
' passes. Rates are read with Val, so empty or non-numeric text reads as 0 and fails any minimum.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Function To Check TDS Validity"

    Private Function IsPassingResult(ByVal sections As String, ByVal Tdsrates As String) As Boolean
        Dim Cond As Boolean = True
        ' Normalising here lets " 194c " match "194C". A Nothing section would throw on Trim.
        sections = sections.Trim().ToUpper()
        ' Example: section "194C" with rate "5" gives Val 5, which is below 7.5, so the result is
        ' False, while "7.5" passes.
        If sections = "194C" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194H" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194-I" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194H" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194-IC" And Val(Tdsrates) < 3.75 Then
            Cond = False
        ElseIf sections = "194IA" And Val(Tdsrates) < 3.75 Then
            Cond = False
        ElseIf sections = "194Q" And Val(Tdsrates) < 0.75 Then
            Cond = False
        ElseIf sections = "194-IA" And Val(Tdsrates) < 3.75 Then
            Cond = False
        ElseIf sections = "194B" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194J(B)" And Val(Tdsrates) < 10 Then
            Cond = False
        ElseIf sections = "194J(A)" And Val(Tdsrates) < 3.75 Then
            Cond = False
        ElseIf sections = "194J" And Val(Tdsrates) < 3.75 Then
            Cond = False
        ElseIf sections = "194A" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194A(OTH BANK)" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "192A" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194ETOT BANK" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194EE/EC/FV" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194LBC" And Val(Tdsrates) < 7.5 And AppStartup.DownloadUrl = "PROD" Then
            Cond = False
        ElseIf sections = "194LBC" And Val(Tdsrates) < 3.75 And AppStartup.DownloadUrl = "TEST" Then
            Cond = False
        ElseIf sections = "194N" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194N" And Val(Tdsrates) < 22.5 And AppStartup.DownloadUrl = "TEST" Then
            Cond = False
        ElseIf sections = "1944BBA" Then
            ' With Or, only the lower bound (here 18.75) decides the result, and the same holds in
            ' the later two-bound checks.
            If Val(Tdsrates) >= 18.75 Or Val(Tdsrates) >= 22.5 Then
                Cond = True
            Else
                Cond = False
            End If
        ElseIf sections = "194O" Then
            If Val(Tdsrates) >= 1.5 Or Val(Tdsrates) >= 7.5 Then
                Cond = True
            Else
                Cond = False
            End If
        ElseIf sections = "194-I" And Val(Tdsrates) < 7.5 Then
            Cond = False
        ElseIf sections = "194T" Then
            If Val(Tdsrates) >= 1.5 Or Val(Tdsrates) >= 0.75 Then
                Cond = True
            Else
                Cond = False
            End If
        ElseIf sections = "194I(B)" Then
            If Val(Tdsrates) >= 7.5 Or Val(Tdsrates) >= 3.75 Then
                Cond = True
            Else
                Cond = False
            End If
        ElseIf sections = "194M" Then
            If Val(Tdsrates) >= 1.5 Or Val(Tdsrates) >= 0.75 Then
                Cond = True
            Else
                Cond = False
            End If
        ElseIf sections = "1941A" Then
            If Val(Tdsrates) >= 1.5 Or Val(Tdsrates) >= 7.5 Then
                Cond = True
            Else
                Cond = False
            End If
        ElseIf sections = "194D" Or sections = "1944DA" Then
            ' For 194D and 1944DA, rates of 3.75 and above pass, as do rates from 1.5 up to 2
            ' inclusive: for example, 2.5 fails, 2 and 1.8 pass, and 1.2 fails.
            If Val(Tdsrates) >= 3.75 Then
                Cond = True
            ElseIf Val(Tdsrates) < 3.75 And Val(Tdsrates) > 2 Then
                Cond = False
            ElseIf Val(Tdsrates) >= 1.5 Then
                Cond = True
            Else
                Cond = False
            End If
        End If

        Return Cond
    End Function

#End Region

End Class
