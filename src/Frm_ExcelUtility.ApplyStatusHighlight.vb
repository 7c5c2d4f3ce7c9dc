' Checks one cell of AppStartup.SummarySheet against a rule picked by that cell's own displayed
' text, and marks a failure by filling the cell red and recording an entry through
' AddErrorListItem. Some texts pass only when the date in column 6 of the same row is not earlier
' than a fixed cut-off. Others pass only when the numeric value of AppStartup.VersionText reaches
' a threshold. Any non-empty text outside a fixed accepted list is rejected. Apart from two texts
' that are reset to white, a passing cell keeps whatever fill it already had.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Generall Function"

    ''' <summary>
    ''' Row and col are Doubles used as Cells indexes, so they are implicitly converted to whole
    ''' numbers. The tests form one If/ElseIf chain, and every path in the final Else either exits
    ''' early or reaches only one of its two closing checks. So a call adds at most one error item.
    ''' </summary>
    Private Sub ApplyStatusHighlight(ByVal Row As Double, ByVal col As Double)
        ' Upper-casing makes every comparison below case-insensitive, so "credit date" matches
        ' "CREDIT DATE". The text is not trimmed, so surrounding spaces stop a match, while the
        ' column 6 value is trimmed before it is tested.
        Dim OurColName As String = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(Row, col).DisplayText))
        ' Both texts share one cut-off and one message string, so adding a third text with the
        ' same rule only needs another Or term here.
        If OurColName = "CREDIT DATE" Or OurColName = "DEBIT DATE" Then
            ' Column index 6 of the heading row holds the return date. If that text is not a date
            ' the cell is flagged. The test is strictly less-than, so a return date equal to the cut-off
            ' passes.
            If Not IsDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) OrElse CDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34650)) Then
                ' The red fill is the only visible mark on the sheet, and the error item carries
                ' the detail.
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                ' The first and last strings are the same in every call of this method. The cell
                ' text, a message string specific to the branch and the cell's A1 reference fill
                ' the other slots. Row + 1 is passed, so the reported row is one above the index
                ' given to Cells.
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(81416), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = "REVISED CREDIT DATE" Then
            ' This is the same date test as above, with its own cut-off and message. OrElse
            ' matters here: CDate is reached only when IsDate has already accepted the text, so a
            ' non-date value is flagged instead of throwing.
            If Not IsDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) OrElse CDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34589)) Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(81565), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = "REVISED DEDUCTION DATE" Then
            ' The cut-off string is parsed by CDate under the current culture, so it must be in a
            ' form that culture reads as a date.
            If Not IsDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) OrElse CDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(81683)) Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(81704), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = StringDecoder.ReadString(34508) Then
            ' The text being matched comes from StringDecoder, so it matches only if ReadString
            ' returns upper-case text, because OurColName has been upper-cased.
            If Not IsDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) OrElse CDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(35737)) Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(81811), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = StringDecoder.ReadString(52462) Or OurColName = StringDecoder.ReadString(52481) Or OurColName = StringDecoder.ReadString(34700) Or OurColName = StringDecoder.ReadString(34717) Then
            ' Val reads leading digits only. For example, "2019-20" gives 2019, which is below
            ' 2020, so the cell is flagged. Text with no leading number gives 0 and fails every
            ' threshold in this method.
            If Val(AppStartup.VersionText) < 2020 Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = StringDecoder.ReadString(51427) Then
            ' The threshold here is 2013: a value of 2012 is flagged, while 2013 passes.
            If Val(AppStartup.VersionText) < 2013 Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = StringDecoder.ReadString(65196) Then
            ' The threshold here is 2017: a value of 2016 is flagged, while 2017 passes.
            If Val(AppStartup.VersionText) < 2017 Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = "WHETHER INTEREST ARREAR" Then
            ' This rule has the same 2020 threshold as the four-text branch above, but it is kept
            ' as its own branch.
            If Val(AppStartup.VersionText) < 2020 Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = StringDecoder.ReadString(52427) Or OurColName = StringDecoder.ReadString(65185) Then
            ' From this branch on, the date branches report message 52041, the message the version
            ' branches use, except where a branch passes its own string.
            If Not IsDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) OrElse CDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(81003)) Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = StringDecoder.ReadString(34565) Then
            ' Each date branch compares against its own cut-off string, so changing one cut-off
            ' leaves the others untouched.
            If Not IsDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) OrElse CDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(81544)) Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = StringDecoder.ReadString(34556) Then
            ' This branch has its own message string, 81309, unlike the neighbouring date
            ' branches.
            If Not IsDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) OrElse CDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(34610)) Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(81309), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        ElseIf OurColName = StringDecoder.ReadString(34547) Or OurColName = StringDecoder.ReadString(52440) Then
            ' The date test is identical to the earlier ones; only the cut-off differs.
            If Not IsDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) OrElse CDate(Trim(AppStartup.SummarySheet.Cells(Row, 6).DisplayText.ToString)) < CDate(StringDecoder.ReadString(81523)) Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
        Else
            ' This branch handles texts with no dedicated rule above. The version comparison
            ' decides how the two texts read from 34689 and 34734, and the one from 1397, are
            ' treated before the general accepted-list check runs.
            If Val(AppStartup.VersionText) >= 2020 Then
                ' On 2020 or later, this text is rejected outright, and Exit Sub keeps the checks
                ' below from running.
                If OurColName = StringDecoder.ReadString(1397) Then
                    AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub
                End If
                ' On 2020 or later, these two texts pass, and their fill is forced to white. This
                ' clears a red mark left by an earlier run at a lower version value.
                If OurColName = StringDecoder.ReadString(34689) Or OurColName = StringDecoder.ReadString(34734) Then
                    AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.White
                    Exit Sub
                End If
            ElseIf Val(AppStartup.VersionText) < 2020 Then
                ' Below 2020 the same two texts are rejected, the reverse of the branch above.
                If OurColName = StringDecoder.ReadString(34689) Or OurColName = StringDecoder.ReadString(34734) Then
                    AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                    Exit Sub
                End If
            End If
            ' Any non-empty text missing from this accepted list is flagged. For example, an
            ' unlisted text is marked red on any version value, while an empty text is never
            ' flagged here. Listing a text here only stops this check from flagging it.
            If Not (OurColName = StringDecoder.ReadString(1381) Or OurColName = StringDecoder.ReadString(81918) Or OurColName = StringDecoder.ReadString(81927) Or OurColName = StringDecoder.ReadString(34689) Or OurColName = StringDecoder.ReadString(34734) Or OurColName = StringDecoder.ReadString(34745) Or OurColName = StringDecoder.ReadString(34752) Or OurColName = StringDecoder.ReadString(1233) Or OurColName = StringDecoder.ReadString(1249) Or OurColName = StringDecoder.ReadString(1265) Or OurColName = StringDecoder.ReadString(1283) Or OurColName = StringDecoder.ReadString(1299) Or OurColName = StringDecoder.ReadString(1315) Or OurColName = StringDecoder.ReadString(1333) Or OurColName = StringDecoder.ReadString(1349) Or OurColName = StringDecoder.ReadString(1365) Or OurColName = StringDecoder.ReadString(1397) Or OurColName = "WHETHER INTEREST ARREAR" Or OurColName = StringDecoder.ReadString(34759) Or OurColName = StringDecoder.ReadString(34770) Or OurColName = StringDecoder.ReadString(1413) Or OurColName = StringDecoder.ReadString(34556) Or OurColName = "WHETHER INTEREST ARREAR") And OurColName <> "" Then
                AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
            End If
            ' This text sits in the accepted list, so it survives the check above and is judged
            ' only here.
            If OurColName = StringDecoder.ReadString(1381) Then
                ' This test is strict greater-than, unlike the other thresholds: 2012 passes and
                ' 2013 is flagged.
                If Val(AppStartup.VersionText) > 2012 Then
                    AppStartup.SummarySheet.Cells(Row, col).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(29541), Row + 1, AppStartup.SummarySheet.Cells(Row, col).DisplayText.ToString, StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(Row, col).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                End If
            End If
        End If
    End Sub

#End Region

End Class
