' Checks one code cell on the settings worksheet against cut-off rules and returns whether it
' passes. A failing cell is filled red. AppStartup.DownloadUrl is compared against three decoded
' strings to pick a rule set; if none matches, nothing is checked and the result stays True.
' Within a set, the upper-cased cell text chooses the rule. It is either a date cut-off, compared
' with a date in the same row, or a year cut-off, compared with the numeric
' AppStartup.VersionText. Codes without a rule of their own must be on that set's allow-list. The
' function writes fill colours and, in one case, a cell value, so the sheet and the return value
' together carry the outcome.
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports Brasatia.Framework.Express.Data
Imports RegistrationCommn
Imports Brasatia.Framework.Express
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports Microsoft.Office.Interop.Excel
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ro and co locate the code cell. Date cut-offs read the date from a fixed column of the same
    ''' row, not from co: column 6 in the first two rule sets and column 7 in the third.
    ''' </summary>
    Private Function CheckCodeAgainstFormCutOffs(ByVal ro As Double, ByVal co As Double) As Boolean
        ' The result starts True and is only ever set to False, so any one failing check decides
        ' it. A passing check leaves an earlier red fill in place unless a branch sets White
        ' explicitly.
        CheckCodeAgainstFormCutOffs = True
        ' Check DATE
        Dim xCondition As String
        If AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then

            ' UCase makes the cell side case-insensitive. The Case labels then match only if the
            ' decoded values are themselves upper case.
            xCondition = UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, co).DisplayText))

            Select Case xCondition
                Case StringDecoder.ReadString(34578), StringDecoder.ReadString(65255)
                    ' Date rule: the code fails when the row's column-6 date is earlier than the
                    ' decoded cut-off, and a date equal to the cut-off passes. CDate raises an
                    ' exception when the text is blank or not a date, and that exception
                    ' propagates out of this function.
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34650)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(34538)
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34589)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(34508)
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(35737)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(52462), StringDecoder.ReadString(52481), StringDecoder.ReadString(34700), StringDecoder.ReadString(34717)
                    ' Year rule: Val reads the leading number of VersionText, so 2019 fails and
                    ' 2020 passes. Text with no leading number gives 0 and therefore fails every
                    ' year cut-off.
                    If Val(AppStartup.VersionText) < 2020 Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(51427)
                    ' Worked example: VersionText 2016 passes this 2013 cut-off but fails the 2017
                    ' cut-off in the next case.
                    If Val(AppStartup.VersionText) < 2013 Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(65196)
                    If Val(AppStartup.VersionText) < 2017 Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(52453)
                    If Val(AppStartup.VersionText) < 2020 Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(52427), StringDecoder.ReadString(65185)
                    ' This case and its counterpart in the second rule set compare against the
                    ' same decoded cut-off, so changing that value affects both sets.
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(81003)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(34565)
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(81544)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If

                Case StringDecoder.ReadString(34556)
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34610)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(34547), StringDecoder.ReadString(52440)
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(81523)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case Else
                    ' Codes without a dedicated Case land here. The version is checked first for
                    ' three codes, and the early exits skip the allow-list check below.
                    If Val(AppStartup.VersionText) >= 2020 Then
                        ' From 2020 on, this code is rejected outright and no further checks run.
                        If xCondition = StringDecoder.ReadString(1397) Then
                            AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                            CheckCodeAgainstFormCutOffs = False
                            Exit Function
                        ElseIf xCondition = StringDecoder.ReadString(34689) Or xCondition = StringDecoder.ReadString(34734) Then
                            ' From 2020 on, these two codes pass. White clears any red left on the
                            ' cell from an earlier run.
                            AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.White
                            Exit Function
                        End If
                    ElseIf Val(AppStartup.VersionText) < 2020 Then
                        ' Before 2020, the same two codes are rejected, which reverses the branch
                        ' above.
                        If xCondition = StringDecoder.ReadString(34689) Or xCondition = StringDecoder.ReadString(34734) Then
                            AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                            CheckCodeAgainstFormCutOffs = False
                            Exit Function
                        End If
                    End If

                    ' Codes outside this list are coloured red, and the result is set to False.
                    If Not (xCondition = StringDecoder.ReadString(1381) Or xCondition = StringDecoder.ReadString(34689) Or xCondition = StringDecoder.ReadString(34734) Or xCondition = StringDecoder.ReadString(34745) Or xCondition = StringDecoder.ReadString(34752) Or xCondition = StringDecoder.ReadString(1233) Or xCondition = StringDecoder.ReadString(1249) Or xCondition = StringDecoder.ReadString(1265) Or xCondition = StringDecoder.ReadString(1283) Or xCondition = StringDecoder.ReadString(1299) Or xCondition = StringDecoder.ReadString(1315) Or xCondition = StringDecoder.ReadString(1333) Or xCondition = StringDecoder.ReadString(1349) Or xCondition = StringDecoder.ReadString(1365) Or xCondition = StringDecoder.ReadString(1397) Or xCondition = StringDecoder.ReadString(52453) Or xCondition = StringDecoder.ReadString(34759) Or xCondition = StringDecoder.ReadString(34770) Or xCondition = StringDecoder.ReadString(1413) Or xCondition = StringDecoder.ReadString(34556) Or xCondition = StringDecoder.ReadString(52453) And xCondition <> "") Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If

                    ' This code is on the allow-list but is also limited to versions up to 2012.
                    ' For example, VersionText 2013 turns it red.
                    If xCondition = StringDecoder.ReadString(1381) Then
                        If Val(AppStartup.VersionText) > 2012 Then
                            AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                            CheckCodeAgainstFormCutOffs = False
                        End If
                    End If
            End Select

        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then

            ' The second rule set has no year cut-offs, so VersionText plays no part in its
            ' result.
            xCondition = UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, co).DisplayText))

            Select Case xCondition
                Case StringDecoder.ReadString(52427)
                    ' Here the date text is upper-cased rather than trimmed before CDate. A blank
                    ' or non-date value raises an exception, as in the first set.
                    If CDate(UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText))) < CDate(StringDecoder.ReadString(81003)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If

                Case StringDecoder.ReadString(35289)
                    If CDate(UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText))) < CDate(StringDecoder.ReadString(81288)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(34556)
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34610)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(34578), StringDecoder.ReadString(65255)
                    If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34650)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(52440)
                    If CDate(UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText))) < CDate(StringDecoder.ReadString(81523)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(34565)
                    If CDate(UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText))) < CDate(StringDecoder.ReadString(81544)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If
                Case StringDecoder.ReadString(34547)
                    If CDate(UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, 6).DisplayText))) < CDate(StringDecoder.ReadString(81523)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If

                Case Else
                    ' Allow-list for the second set: anything outside it fails, and nothing in
                    ' this set ever resets a cell to White.
                    If Not (xCondition = StringDecoder.ReadString(34578) Or xCondition = StringDecoder.ReadString(35261) Or xCondition = StringDecoder.ReadString(52416) Or xCondition = StringDecoder.ReadString(34556) Or xCondition = StringDecoder.ReadString(52405) Or xCondition = StringDecoder.ReadString(52378) Or xCondition = StringDecoder.ReadString(42386) Or xCondition = StringDecoder.ReadString(65352) Or xCondition = StringDecoder.ReadString(52387) Or xCondition = StringDecoder.ReadString(52396) Or xCondition = StringDecoder.ReadString(35306)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If

            End Select

        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then

            ' The third set trims the code before the first comparison, while the later
            ' comparisons use the cell text untrimmed.
            Dim CLB41 As String = UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, co).DisplayText)).Trim

            If CLB41 = StringDecoder.ReadString(29837) Or CLB41 = StringDecoder.ReadString(35637) Or CLB41 = StringDecoder.ReadString(29881) Or CLB41 = StringDecoder.ReadString(34683) Then
                ' Date rule reading column 7. A date earlier than the decoded cut-off fails and an
                ' equal date passes.
                If CDate(Trim(AppStartup.SettingsSheet.Cells(ro, 7).DisplayText.ToString)) < CDate(StringDecoder.ReadString(35737)) Then
                    AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                    CheckCodeAgainstFormCutOffs = False
                End If
            ElseIf UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, co).DisplayText)) = StringDecoder.ReadString(30862) Then
                ' CDbl, unlike Val, raises an exception when VersionText is not a number, so every
                ' version check in this set needs a numeric version.
                If CDbl(AppStartup.VersionText) > 2012 Then
                    AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                    CheckCodeAgainstFormCutOffs = False
                End If
            ElseIf Len(Trim(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, co).DisplayText))) = 1 Then
                If CDbl(AppStartup.VersionText) > 2012 Then
                    ' _cellText is a class field, so the value stays visible to other members of
                    ' the form after this call returns.
                    _cellText = UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, co).DisplayText))
                    If Not (UCase(Trim(_cellText)) = StringDecoder.ReadString(34644) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34641) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34647) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34671) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34686) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(35727) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34823) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34826) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(35315) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(49374) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(49354) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(955) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(29797) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(59294) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(29837) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(29881) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(35637) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34683)) Then
                        AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                        CheckCodeAgainstFormCutOffs = False
                    End If

                Else
                    ' Version 2012 or earlier: single-character codes are not accepted at all.
                    AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                    CheckCodeAgainstFormCutOffs = False
                End If

            ElseIf UCase(TextHelper.ToText(AppStartup.SettingsSheet.Cells(ro, co).DisplayText)) = "" Then
                ' An empty cell before 2013 is filled with the same default code that the branch
                ' above allows only up to 2012, and the result stays True. From 2013 on, an empty
                ' cell fails instead.
                If CDbl(AppStartup.VersionText) < 2013 Then
                    AppStartup.SettingsSheet.Cells(ro, co).SetValue(StringDecoder.ReadString(30862))
                Else
                    AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.Red
                    CheckCodeAgainstFormCutOffs = False
                End If
            Else
                ' Any other code with more than one character passes in this set and is reset to
                ' White.
                AppStartup.SettingsSheet.Cells(ro, co).FillColor = Color.White
            End If
        End If
    End Function

End Class
