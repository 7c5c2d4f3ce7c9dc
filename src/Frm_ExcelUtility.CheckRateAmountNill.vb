' Checks one summary-sheet row for a rate and an amount that disagree, where one is zero and the
' other is not. The mode held in AppStartup.DownloadUrl picks which columns hold the amount and
' the rate. A mismatch paints the offending cell red and records it through AddErrorListItem, and
' some modes also reset column 18 to ctl_Null. AppStartup.SummarySheet must be loaded before this
' runs.
Imports DevExpress.Export.Xl
Imports DevExpress.Spreadsheet

Imports ExtExpress
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' r is the zero-based row index used by Cells, and r + 1 is the row number reported, so r = 4
    ''' is reported as row 5.
    ''' </summary>
    Public Sub CheckRateAmountNill(r As Double)

        Dim TotAmount As Double, CKKRate As Double

        If (AppStartup.DownloadUrl = ctl_Chk_Chklist) Then

            ' Val reads the leading number of the shown text, so a blank or non-numeric cell
            ' counts as 0. With both cells blank, neither mismatch is flagged, but the zero
            ' branches below still run.
            TotAmount = Val(AppStartup.SummarySheet.Cells(r, 13).DisplayText.ToString())
            CKKRate = Val(AppStartup.SummarySheet.Cells(r, 8).DisplayText.ToString())

            ' With rate 0 and amount 500, the amount cell is flagged. With both at zero, nothing
            ' is flagged.
            If CKKRate = 0 Then
                If TotAmount <> 0 Then
                    AppStartup.SummarySheet.Cells(r, 13).FillColor = Color.Red
                    ' Passes the red-cell marker, the one-based row, the amount text, the amount
                    ' cause and the A1 address of column 11, such as L5 for r = 4.
                    AddErrorListItem(ctl_Cell_Colour_Red, r + 1, AppStartup.SummarySheet.Cells(r, 13).DisplayText.ToString(), ctl_Cause_Yellow_Amount, AppStartup.SummarySheet.Cells(r, 11).GetReferenceA1().ToString(), ctl_Null)
                End If
                ' Column 18 is reset only when columns 14 and 17 are both empty. When rate and
                ' amount are both zero, this reset runs twice with the same effect.
                If AppStartup.SummarySheet.Cells(r, 14).DisplayText.ToString() = "" And AppStartup.SummarySheet.Cells(r, 17).DisplayText.ToString() = "" Then
                    AppStartup.SummarySheet.Cells(r, 18).SetValue(ctl_Null)
                End If

            End If
            ' This is a separate If rather than ElseIf, so both zero blocks can run on one row.
            If TotAmount = 0 Then

                If CKKRate <> 0 Then
                    AppStartup.SummarySheet.Cells(r, 9).FillColor = Color.Red
                    AddErrorListItem(ctl_Cell_Colour_Red, r + 1, AppStartup.SummarySheet.Cells(r, 9).DisplayText.ToString(), ctl_Cause_Yellow_Rate, AppStartup.SummarySheet.Cells(r, 11).GetReferenceA1().ToString(), ctl_Null)
                End If

                If AppStartup.SummarySheet.Cells(r, 14).DisplayText.ToString() = "" And AppStartup.SummarySheet.Cells(r, 17).DisplayText.ToString() = "" Then
                    AppStartup.SummarySheet.Cells(r, 18).SetValue(ctl_Null)
                End If

            End If

        ElseIf (AppStartup.DownloadUrl = ctl_Chk_TdsRate_chk) Then

            ' This mode reads the amount from column 14 and the rate from column 9, and never
            ' touches column 18.
            TotAmount = Val(AppStartup.SummarySheet.Cells(r, 14).DisplayText.ToString())
            CKKRate = Val(AppStartup.SummarySheet.Cells(r, 9).DisplayText.ToString())
            If CKKRate = 0 Then
                If TotAmount <> 0 Then
                    AppStartup.SummarySheet.Cells(r, 14).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(30733), r + 1, AppStartup.SummarySheet.Cells(r, 14).DisplayText.ToString(), ctl_Cause_Yellow_Amount, AppStartup.SummarySheet.Cells(r, 11).GetReferenceA1().ToString(), ctl_Null)
                End If

            End If
            If TotAmount = 0 Then

                If CKKRate <> 0 Then
                    AppStartup.SummarySheet.Cells(r, 9).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(30733), r + 1, AppStartup.SummarySheet.Cells(r, 9).DisplayText.ToString(), ctl_Cause_Yellow_Rate, AppStartup.SummarySheet.Cells(r, 11).GetReferenceA1().ToString(), ctl_Null)
                    Return
                End If


            End If
        Else


            ' The default mode reads the amount from column 14 and the rate from column 8. It
            ' clears column 18 whenever either value is zero, without checking columns 14 and 17.
            TotAmount = Val(AppStartup.SummarySheet.Cells(r, 14).DisplayText.ToString())
            CKKRate = Val(AppStartup.SummarySheet.Cells(r, 8).DisplayText.ToString())
            If CKKRate = 0 Then
                If TotAmount <> 0 Then
                    AppStartup.SummarySheet.Cells(r, 14).FillColor = Color.Red
                    AddErrorListItem(ctl_Cell_Colour_Red, r + 1, AppStartup.SummarySheet.Cells(r, 14).DisplayText.ToString(), ctl_Cause_Yellow_Amount, AppStartup.SummarySheet.Cells(r, 11).GetReferenceA1().ToString(), ctl_Null)
                End If
                AppStartup.SummarySheet.Cells(r, 18).SetValue(ctl_Null)

            End If
            If TotAmount = 0 Then

                If CKKRate <> 0 Then
                    AppStartup.SummarySheet.Cells(r, 9).FillColor = Color.Red
                    AddErrorListItem(ctl_Cell_Colour_Red, r + 1, AppStartup.SummarySheet.Cells(r, 9).DisplayText.ToString(), ctl_Cause_Yellow_Rate, AppStartup.SummarySheet.Cells(r, 11).GetReferenceA1().ToString(), ctl_Null)
                End If

                AppStartup.SummarySheet.Cells(r, 18).SetValue(ctl_Null)

            End If

        End If

    End Sub


End Class
