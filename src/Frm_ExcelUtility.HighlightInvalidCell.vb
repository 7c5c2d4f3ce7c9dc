' Checks one cell of the summary sheet against a set of known codes and, when the code is not
' allowed for its row, paints the cell red and records an entry through AddErrorListItem. Most
' codes are valid only on or after a cutoff date, which is tested against the date shown in column
' 6 of the same row. Two codes depend on the application's version text instead. Codes with no
' case of their own are flagged unconditionally, while one listed group is accepted silently. The
' method reads and writes the shared AppStartup.SummarySheet, so that sheet must be loaded before
' it is called.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' RowIndex and ColumnIndex are Doubles passed straight to Cells. The reported row number is
    ''' RowIndex plus one, so a cell at index 4 is listed as row 5.
    ''' </summary>
    Private Sub HighlightInvalidCell(ByVal RowIndex As Double, ByVal ColumnIndex As Double)

        ' Matching uses the upper-cased display text, so a cell showing 1x4a1 takes the same
        ' branch as 1X4A1. Select Case runs only the first Case that matches.
        Select Case UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText))
            Case "1X4A1"
                ' CDate parses both the row's column 6 text and the literal cutoff under the
                ' current culture, and text it cannot parse throws instead of being flagged. For
                ' example, a row dated 15-Feb-2020 is earlier than 01-Mar-2020, so the cell turns
                ' red.
                If CDate(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(RowIndex, 6).DisplayText))) < CDate("01-MAR-2020") Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    ' The entry carries the severity, the display row, the cell text, a field
                    ' label, the cell's A1 address and a source label.
                    AddErrorListItem("Warning", RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Pan of the Deductor", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            Case "1X4A2", "1X4A3"
                ' Val reads only the leading number of the version text. Text such as 2022 gives
                ' 2022 and flags the cell, and text with no leading digits gives 0, which also
                ' flags it.
                If Val(AppStartup.VersionText) < 2023 Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(51440), RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "TAN of the Deductor", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            Case "1X5"
                If CDate(Trim(AppStartup.SummarySheet.Cells(RowIndex, 6).DisplayText.ToString())) < CDate("04-Apr-2002") Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(51440), RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Quarter", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            Case "1X7A"
                If CDate(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(RowIndex, 6).DisplayText))) < CDate("01-Apr-2005") Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    AddErrorListItem("Warning", RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Pan of the Deductor", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            Case "1X8"
                If CDate(Trim(AppStartup.SummarySheet.Cells(RowIndex, 6).DisplayText.ToString())) < CDate("01-Jun-2004") Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    AddErrorListItem("Warning", RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Account No.", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            ' 1X9 shares this branch with one other listed code, so both use the 01-Jun-2002
            ' cutoff.
            Case "1X9", StringDecoder.ReadString(65255)
                If CDate(Trim(AppStartup.SummarySheet.Cells(RowIndex, 6).DisplayText.ToString())) < CDate("01-Jun-2002") Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    AddErrorListItem("Warning", RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Remittance BSR Code", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            Case "1X10"
                If CDate(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(RowIndex, 6).DisplayText))) < CDate("01-Jul-2002") Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    AddErrorListItem("Warning", RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Pan of the Deductor", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            Case "1X11"
                If CDate(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(RowIndex, 6).DisplayText))) < CDate("01-Jan-2007") Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    AddErrorListItem("Warning", RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Pan of the Deductor", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            Case "1X12"
                If CDate(UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(RowIndex, 6).DisplayText))) < CDate("01-Jul-2002") Then
                    AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                    AddErrorListItem("Warning", RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Pan of the Deductor", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")
                End If

            ' 1X9 and 1X8 already match earlier Cases, so they never reach this branch. The other
            ' codes listed here land in it and are accepted with no colour and no list entry.
            Case "1X9", StringDecoder.ReadString(35261), StringDecoder.ReadString(52416), "1X8", StringDecoder.ReadString(52405), StringDecoder.ReadString(52378), StringDecoder.ReadString(42386), StringDecoder.ReadString(65352), StringDecoder.ReadString(52387), StringDecoder.ReadString(52396), StringDecoder.ReadString(35306)

            ' Any code not named above is flagged without a date check and gets the same Warning
            ' entry as the dated codes.
            Case Else
                AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).FillColor = Color.Red
                AddErrorListItem("Warning", RowIndex + 1, AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).DisplayText.ToString(), "Pan of the Deductor", AppStartup.SummarySheet.Cells(RowIndex, ColumnIndex).GetReferenceA1.ToString(), "Received TDS return")

        End Select
    End Sub

End Class
