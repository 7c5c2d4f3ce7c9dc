' Checks a single cell of the summary sheet and marks invalid entries by filling the cell red and
' adding a row to the error list. The cell's trimmed, upper-cased display text is matched against
' decoded constant values. Some values are accepted only when the date in column H of the same row
' is not earlier than a decoded cutoff. Other text is judged by its length and by whether
' AppStartup.VersionText is above or below a numeric threshold. A blank cell may instead be given
' a default value.
Imports Activation
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet.Model
Imports DevExpress.Office
Imports DevExpress.Office.Layout
Imports System.Reflection.Emit
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' StartRow and StartCol are zero-based DevExpress indices passed as Double and rounded by
    ''' CInt, so 3.5 becomes 4 and 2.5 becomes 2.
    ''' </summary>
    Private Sub CheckCell(ByVal StartRow As Double, ByVal StartCol As Double)
        ' Any runtime error, such as CDate or CDbl failing on text, moves on to the next
        ' statement. If the failure happens in an If condition, execution continues with the first
        ' statement inside that If block.
        On Error Resume Next

        '**** Cell Text Check ****
        Dim _CustName As String

        ' The Select Case compares this trimmed text. The Case Else equality tests compare the
        ' untrimmed text, so padding spaces make those tests fail. The length test counts
        ' characters after trimming.
        _CustName = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText)).Trim()

        Select Case _CustName
            ' These four values share one date cutoff, and the single value in the next Case has
            ' its own cutoff.
            Case StringDecoder.ReadString(29837), StringDecoder.ReadString(35637), StringDecoder.ReadString(29881), StringDecoder.ReadString(34683)
                ' Column index 7 is column H. IsDate is checked first so that text which is not a
                ' date skips the check and is never flagged. Only dates strictly before the cutoff
                ' are flagged.
                If IsDate(Trim(AppStartup.SummarySheet.Cells(CInt(StartRow), 7).DisplayText.ToString())) AndAlso (CDate(Trim(AppStartup.SummarySheet.Cells(CInt(StartRow), 7).DisplayText.ToString())) < CDate(StringDecoder.ReadString(35737))) Then
                    AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).FillColor = Color.Red
                    ' StartRow + 1 turns the zero-based index into the sheet's row number, so
                    ' index 4 is reported as row 5. The A1 reference locates the cell.
                    AddErrorListItem(StringDecoder.ReadString(79881), CInt(StartRow + 1), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText.ToString(), StringDecoder.ReadString(80768), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                End If
            Case StringDecoder.ReadString(34674)
                If IsDate(Trim(AppStartup.SummarySheet.Cells(CInt(StartRow), 7).DisplayText.ToString())) AndAlso (CDate(Trim(AppStartup.SummarySheet.Cells(CInt(StartRow), 7).DisplayText.ToString())) < CDate(StringDecoder.ReadString(80875))) Then
                    AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).FillColor = Color.Red
                    AddErrorListItem(StringDecoder.ReadString(79881), CInt(StartRow + 1), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText.ToString(), StringDecoder.ReadString(80896), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                End If
            Case Else
                '--- 27-08-2019
                If UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText)) = StringDecoder.ReadString(30862) Then
                    ' VersionText is compared as a number. For "2013" the cell is flagged, while
                    ' for "2012" or lower this value passes with no change to the cell.
                    If CDbl(AppStartup.VersionText) > 2012 Then
                        AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(30733), CInt(StartRow + 1), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText.ToString(), StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                    End If
                ElseIf Len(Trim(TextHelper.ToText(AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText))) = 1 Then
                    If CDbl(AppStartup.VersionText) > 2012 Then
                        _cellText = UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText))
                        ' A single character that matches any listed value exits without changing
                        ' the cell's fill. Earlier red marking is therefore not cleared.
                        If UCase(Trim(_cellText)) = StringDecoder.ReadString(34644) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34641) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34647) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34671) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34686) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(35727) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34823) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34826) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(35315) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(49374) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(49354) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(955) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(29797) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(59294) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(29837) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(29881) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(35637) Or UCase(Trim(_cellText)) = StringDecoder.ReadString(34683) Then
                            Exit Sub
                        End If
                        AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(30733), CInt(StartRow + 1), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText.ToString(), StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                    Else
                        ' When VersionText is 2012 or lower, every single-character entry is
                        ' flagged without checking the list.
                        AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(30733), CInt(StartRow + 1), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText.ToString(), StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                    End If
                ElseIf UCase(TextHelper.ToText(AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText)) = "" Then
                    ' A blank cell below 2013 receives the value tested in the first Case Else
                    ' branch. A VersionText such as "2012.5" is both below 2013 here and above
                    ' 2012 there.
                    If CDbl(AppStartup.VersionText) < 2013 Then
                        AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).SetValue(StringDecoder.ReadString(30862))
                    Else
                        AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).FillColor = Color.Red
                        AddErrorListItem(StringDecoder.ReadString(30733), CInt(StartRow + 1), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).DisplayText.ToString(), StringDecoder.ReadString(52041), AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
                    End If
                Else
                    ' All other text resets the fill to white, which clears red marking from an
                    ' earlier check.
                    AppStartup.SummarySheet.Cells(CInt(StartRow), CInt(StartCol)).FillColor = System.Drawing.Color.White
                End If
        End Select
    End Sub

End Class
