' Validates single cells on two worksheets held by AppStartup, painting each failing cell red and
' logging it through AddErrorListItem with the row number plus one, the cell's display text and
' its A1 reference. One check requires a summary-sheet cell to hold the number 1 or 2. The other
' requires a report-sheet cell's text to match one of a fixed set of accepted strings.
Imports System.CodeDom
Imports System.Data.OleDb
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub CheckValueIsOneOrTwo(ByVal row As Double, ByVal column As Double)
        Dim AmtApplTds_date As Integer
        ' Val reads only the leading number, so text with no leading number gives 0 and fails; the
        ' Double result is rounded into the Integer, so "1.6" becomes 2 and passes.
        AmtApplTds_date = Val(TextHelper.ToText(AppStartup.SummarySheet.Cells(row, column).DisplayText))
        ' A fill whose upper-cased known-color name equals the stored string is reset to white
        ' before the check runs.
        If AppStartup.SummarySheet.Cells(row, column).FillColor.ToKnownColor().ToString().ToUpper() = StringDecoder.ReadString(34634) Then AppStartup.SummarySheet.Cells(row, column).FillColor = System.Drawing.Color.White
        If Not (AmtApplTds_date = 1 Or AmtApplTds_date = 2) Then
            AppStartup.SummarySheet.Cells(row, column).FillColor = Color.Red
            AddErrorListItem(StringDecoder.ReadString(51440), row + 1, _
             AppStartup.SummarySheet.Cells(row, column).DisplayText.ToString, StringDecoder.ReadString(80651), _
             AppStartup.SummarySheet.Cells(row, column).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
        End If

    End Sub


    Private Sub FlagInvalidCell(ByVal row As Double, ByVal column As Double)
        ' Any runtime error in the steps below is skipped, and the routine carries on with the
        ' next statement.
        On Error Resume Next
        ' The result goes into the shared _cellText field rather than a local variable.
        _cellText = UCase(TextHelper.ToText(AppStartup.ReportSheet.Cells(row, column).DisplayText))

        ' Text is trimmed and upper-cased, then compared against fourteen accepted values; text
        ' matching none of them is flagged.
        If Not (UCase(Trim(_cellText)) = StringDecoder.ReadString(34644) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34641) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34647) Or _
           UCase(Trim(_cellText)) = StringDecoder.ReadString(34671) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34686) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(35727) Or _
           UCase(Trim(_cellText)) = StringDecoder.ReadString(34823) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34826) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(35315) Or _
           UCase(Trim(_cellText)) = StringDecoder.ReadString(49374) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(49354) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(955) Or _
           UCase(Trim(_cellText)) = StringDecoder.ReadString(29797) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(59294)) Then
            ' Unlike the summary check, this check does not reset a previous fill colour before
            ' deciding.
            AppStartup.ReportSheet.Cells(row, column).FillColor = Color.Red
            AddErrorListItem(StringDecoder.ReadString(80696), row + 1, _
                 AppStartup.ReportSheet.Cells(row, column).DisplayText.ToString, StringDecoder.ReadString(80725), _
                 AppStartup.ReportSheet.Cells(row, column).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
        End If

    End Sub

End Class
