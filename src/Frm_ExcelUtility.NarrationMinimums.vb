Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True unless a listed narration carries an amount below its minimum, so unlisted
    ''' narrations always pass. Val reads only the leading number: "12.5abc" gives 12.5, and a blank
    ''' or non-numeric amount gives 0, which fails every minimum above 0.
    ''' </summary>
    Private Function IsValidAmountForCodeSet1(narration As String, amt As String) As Boolean

        ' Ret starts True, and each failing branch only sets it False, so at most one branch
        ' decides the result. A Nothing narration throws a NullReferenceException at the Trim
        ' call, because the String method is called on it directly.
        Dim Ret As Boolean = True
        ' Trimming and upper-casing make the match ignore case and outer spaces. Within the ElseIf
        ' chain, the first branch whose whole condition holds decides the result.
        narration = narration.Trim.ToUpper
        ' The tests are strictly less than, so an amount equal to the minimum passes: "10" passes
        ' here and "9.99" fails.
        If narration = "PARTY PAYMENT" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "W/L CHARGES" And Val(amt) < 20 Then
            Ret = False
        ElseIf narration = "REVERSAL TRADING P" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "INWARD CLEARING" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "REDEMPTION CASHBAC" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "INWARD CLEARING" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "SMS ALERTS CHARGES" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "EMI CHGS" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "LL'" And Val(amt) < 1 Then
            Ret = False
        ElseIf narration = "ACHDR-CONT-CREDIT" And Val(amt) < 0.1 Then
            Ret = False
        ElseIf narration = "ACHDR-FEE-DEBIT" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "ATM CASH W(FI)(NFS" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "ATM CASH W(OWN)(NF" And Val(amt) < 20 Then
            Ret = False
        ElseIf narration = "BILL PAY OINBSA-STA" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "CARD-CRV-CONT" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "CARD-FEE-DEBIT" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "CASH PAID IN" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "CASH RECD FROM BK M" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "CHEQUE BOOK CHARGES" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "CHEQUE RETURN LESS" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "INTERNET FT-CHARGE" And Val(amt) < 10 And Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29164) Then
            Ret = False
        ElseIf narration = "INTERNET FT-CHARGE" And Val(amt) < 5 And Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29157) Then
            Ret = False
        ElseIf narration = "IB - CHQ BOOK REQ F" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "RETURNED CHEQUE" And Val(amt) < 30 And Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29157) Then
            Ret = False
        ElseIf narration = "TRADE" Then
            ' Only the smaller bound matters, so TRADE passes at 25 or more, and 24.99 fails.
            If Val(amt) >= 25 Or Val(amt) >= 30 Then
                Ret = True
            Else
                Ret = False
            End If


        ElseIf narration = "SMS CHRG" Then
            ' Two >= tests joined by Or reduce to the smaller bound, so any amount of 2 or more
            ' passes.
            If Val(amt) >= 2 Or Val(amt) >= 10 Then
                Ret = True
            Else
                Ret = False
            End If
        ElseIf narration = "REDEMPTION CASHBAC" And Val(amt) < 10 Then
            Ret = False
        ElseIf narration = "ATM CASH WDL CHG" Then
            ' The Or reduces to the smaller bound, so any amount of 1 or more passes and 0.5
            ' fails.
            If Val(amt) >= 2 Or Val(amt) >= 1 Then
                Ret = True
            Else
                Ret = False
            End If
        ElseIf narration = "SERVICE CHG" Then
            ' Any amount of 5 or more passes, and 4.99 fails.
            If Val(amt) >= 10 Or Val(amt) >= 5 Then
                Ret = True
            Else
                Ret = False
            End If
        ElseIf narration = "REDM" Then
            ' Any amount of 1 or more passes, as for ATM CASH WDL CHG.
            If Val(amt) >= 2 Or Val(amt) >= 1 Then
                Ret = True
            Else
                Ret = False
            End If
        ElseIf narration = "BOOK CHARGE" Then
            ' This is the same bound as SMS CHRG: 2 or more passes.
            If Val(amt) >= 2 Or Val(amt) >= 10 Then
                Ret = True
            Else
                Ret = False
            End If
        ElseIf narration = "CHARGE AFTER 48 HOUR" Or narration = "CHARGE AFTER 48 HOUR" Then
            ' Amounts of 5 or more pass, and amounts above 2 and below 5 fail. Exactly 2 passes
            ' through the third branch, and anything below 2 fails. For example, 6 passes, 3
            ' fails, 2 passes and 1.5 fails.
            If Val(amt) >= 5 Then
                Ret = True
            ElseIf Val(amt) < 5 And Val(amt) > 2 Then
                Ret = False
            ElseIf Val(amt) >= 2 Then
                Ret = True
            Else
                Ret = False
            End If
        End If
        Return Ret
    End Function


    ''' <summary>
    ''' Set 2 minimums are three quarters of set 3's for most narrations. For example, 2.5 becomes
    ''' 1.875, 2 becomes 1.5, 5 becomes 3.75 and 0.1 becomes 0.075. DEBIT.INT.CH, CGST and DEBIT
    ''' CARD FEES use the same minimum in both sets.
    ''' </summary>
    Private Function IsValidAmountForCodeSet2(narration As String, amt As String) As Boolean

        Dim Ret As Boolean = True
        narration = narration.Trim.ToUpper
        ' Trim removes only outer spaces, so the spaced and unspaced spellings of the clearing
        ' charge need separate entries. Any other inner spacing matches neither and passes.
        If narration = "CLEARING CHARGE OUTWARD" And Val(amt) < 1.875 Then
            Ret = False
        ElseIf narration = "CLEARINGCHARGEOUTWARD" And Val(amt) < 1.875 Then
            Ret = False
        ElseIf narration = "CLG.INWD CHRG" And Val(amt) < 1.875 Then
            Ret = False
        ElseIf narration = "CGST AC" And Val(amt) < 0.75 Then
            Ret = False
        ElseIf narration = "SERVICE TAX" And Val(amt) < 1.5 Then
            Ret = False
        ElseIf narration = "SGST AC" And Val(amt) < 1.5 Then
            Ret = False
        ElseIf narration = "SWACH BHARAT CESS" And Val(amt) < 1.5 Then
            Ret = False
        ElseIf narration = "SERVICE CHARGE" And Val(amt) < 3.75 Then
            Ret = False
        ElseIf narration = "OTHER CHARGES" And Val(amt) < 0.75 Then
            Ret = False
        ElseIf narration = "BANK OTHER CHARGES" And Val(amt) < 0.75 Then
            Ret = False
        ElseIf narration = "DEBIT CARD CHARGES" And Val(amt) < 0.75 Then
            Ret = False
        ElseIf narration = "DEBIT.INT.CH" And Val(amt) < 0.5 Then
            Ret = False
        ElseIf narration = "CGST" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "DEBIT CARD FEES" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "WITHDRAWAL CARD CHRG" And Val(amt) < 0.075 Then
            Ret = False
        End If

        Return Ret
    End Function

    ''' <summary>
    ''' Works like set 2 with set 2's narrations plus TDS PAYMENT. Ret starts True, the trimmed,
    ''' upper-cased narration picks at most one branch, and only an amount below that branch's
    ''' minimum returns False. Unlisted narrations always pass, and these minimums are the base
    ''' values that set 2 scales.
    ''' </summary>
    Private Function IsValidAmountForCodeSet3(narration As String, amt As String) As Boolean

        Dim Ret As Boolean = True
        narration = narration.Trim.ToUpper
        ' TDS PAYMENT must equal the decoded value exactly, not just meet a minimum. Because And
        ' evaluates both sides, ReadString and CDbl run on every call, whatever the narration. If
        ' CDbl cannot convert the decoded string, it throws for every narration.
        If narration = "TDS PAYMENT" And Val(amt) <> CDbl(Activation.StringDecoder.ReadString(45674)) Then
            Ret = False
        ElseIf narration = "CLEARING CHARGE OUTWARD" And Val(amt) < 2.5 Then
            Ret = False
        ElseIf narration = "CLEARINGCHARGEOUTWARD" And Val(amt) < 2.5 Then
            Ret = False
        ElseIf narration = "CLG.INWD CHRG" And Val(amt) < 2.5 Then
            Ret = False
        ElseIf narration = "CGST AC" And Val(amt) < 1 Then
            Ret = False
        ElseIf narration = "SERVICE TAX" And Val(amt) < 2 Then
            Ret = False
        ElseIf narration = "SGST AC" And Val(amt) < 2 Then
            Ret = False
        ElseIf narration = "SWACH BHARAT CESS" And Val(amt) < 2 Then
            Ret = False
        ElseIf narration = "SERVICE CHARGE" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "OTHER CHARGES" And Val(amt) < 1 Then
            Ret = False
        ElseIf narration = "BANK OTHER CHARGES" And Val(amt) < 1 Then
            Ret = False
        ElseIf narration = "DEBIT CARD CHARGES" And Val(amt) < 1 Then
            Ret = False
        ElseIf narration = "DEBIT.INT.CH" And Val(amt) < 0.5 Then
            Ret = False
        ElseIf narration = "CGST" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "DEBIT CARD FEES" And Val(amt) < 5 Then
            Ret = False
        ElseIf narration = "WITHDRAWAL CARD CHRG" And Val(amt) < 0.1 Then
            Ret = False
        End If

        Return Ret
    End Function

End Class
