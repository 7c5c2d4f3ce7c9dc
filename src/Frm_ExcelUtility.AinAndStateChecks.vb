' Checks worksheet content in the form's spreadsheet control and maps state codes to names. One
' routine scans the "Book Entry" sheet row by row and reports whether a chosen column already
' holds a TOTAL entry. Another checks a 15-character value in a data-sheet row against a reference
' value, marking failures red and adding them to the error list. The third translates a trimmed
' code into a name through a fixed chain of comparisons. They share the sheets held in AppStartup,
' so DataSheet and SummarySheet must be set before ValidateCellRow runs, while
' CheckBookEntryForAIN assigns ReportSheet itself.
Imports DevExpress.Utils.Frames
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet


Imports System.Net.Dns

Imports DevExpress.Spreadsheet.Functions




Imports System.Data.OleDb

Imports System.Data.SqlClient
Imports ExtExpress
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False when column c of a scanned row reads TOTAL after trimming and upper-casing,
    ''' e.g. " total " matches. The scan starts at zero-based row index 4 (sheet row 5). It ends at
    ''' the data range's last row or at the first row whose column index 1 is blank, whichever comes
    ''' first.
    ''' </summary>
    Function CheckBookEntryForAIN(c As Integer) As Boolean
        ' If the sheet or its data range cannot be read the result is False. Inside the scan an
        ' error on any line just moves on to the next one, so the result stays True unless
        ' a TOTAL cell is actually read.
        On Error GoTo SetupFailed
        Dim IWK As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document
        ' Points the shared AppStartup.ReportSheet at this sheet, so any code reading ReportSheet
        ' afterwards sees "Book Entry".
        AppStartup.ReportSheet = IWK.Worksheets("Book Entry")
        Dim gr As Range = AppStartup.ReportSheet.GetDataRange()
        Dim maxRow As Integer = gr.BottomRowIndex
        On Error Resume Next
        CheckBookEntryForAIN = True
        For i = 4 To maxRow
            If (UCase(Trim(AppStartup.ReportSheet.Cells(i, 1).Value.ToString)) = "") Then
                Exit For
            End If
            If (UCase(Trim(AppStartup.ReportSheet.Cells(i, c).Value.ToString)) = "TOTAL") Then
                CheckBookEntryForAIN = False
                Exit For
            End If
        Next
        ' Leaving here keeps the SetupFailed code from running after a normal scan, which would
        ' overwrite a True result with False.
        Exit Function
SetupFailed:
        CheckBookEntryForAIN = False
    End Function

    Private Sub ValidateCellRow(row As Double, col As Double)
        ' Any exception, such as an unset sheet, ends the check silently; a fill or error entry
        ' made before it stays in place.
        Try
            Dim str1, str2 As String
            ' The reference value always comes from cell (1,1) of DataSheet, whatever row is
            ' checked.
            str1 = Trim(AppStartup.DataSheet.Cells(1, 1).Value.ToString)
            str2 = Trim(AppStartup.DataSheet.Cells(row, 2).Value.ToString)

            ' Only a value of exactly 15 characters can pass; any other length, including an empty
            ' cell, is flagged at once.
            If Len(str2) = 15 Then

                ' Select Case 1 always enters Case 1, so the comparison below is the only test
                ' applied.
                Select Case 1
                    Case 1
                        Dim first10charschedule As String
                        Dim lastthreechar As String

                        ' Mid is one-based, so this takes characters 3 to 12: "AB1234567890XYZ"
                        ' gives "1234567890", which must equal the reference text exactly.
                        first10charschedule = Mid(str2, 3, 10)
                        lastthreechar = Microsoft.VisualBasic.Right(str2, 3)
                        If first10charschedule = str1 Then

                        Else
                            ' The red fill goes on DataSheet, while the error entry takes its text
                            ' and A1 reference from SummarySheet at the same row and column.
                            AppStartup.DataSheet.Cells(row, col).FillColor = Color.Red

                            ' row + 1 turns the zero-based row index into the one-based row number
                            ' shown in the sheet.
                            AddErrorListItem("N", row + 1, AppStartup.SummarySheet.Cells(row, col).Value.ToString, "Rectify", AppStartup.SummarySheet.Cells(row, col).GetReferenceA1.ToString, "D")

                        End If
                End Select
            Else
                ' Wrong-length values are flagged the same way as a failed comparison.
                AppStartup.DataSheet.Cells(row, col).FillColor = Color.Red
                AddErrorListItem("N", row + 1, AppStartup.SummarySheet.Cells(row, col).Value.ToString, "Rectify", AppStartup.SummarySheet.Cells(row, col).GetReferenceA1.ToString, "D")
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Compares the trimmed code against each listed code in order; the first match returns its
    ''' name, and no match returns "". A Nothing argument throws on Trim.
    ''' </summary>
    Function GetStateName(ByVal StateCode As String) As String
        ' _cellText is a form-level field, so this overwrites whatever other code last stored
        ' there.
        _cellText = StateCode.Trim
        If _cellText = StringDecoder.ReadString(45674) Then
            Return StringDecoder.ReadString(1424)
        ElseIf _cellText = StringDecoder.ReadString(45712) Then
            Return StringDecoder.ReadString(1479)
        ElseIf _cellText = StringDecoder.ReadString(45738) Then
            Return StringDecoder.ReadString(1508)
        ElseIf _cellText = StringDecoder.ReadString(45786) Then
            Return StringDecoder.ReadString(1543)
        ElseIf _cellText = StringDecoder.ReadString(45824) Then
            Return StringDecoder.ReadString(1554)
        ElseIf _cellText = StringDecoder.ReadString(45864) Then
            Return StringDecoder.ReadString(1565)
        ElseIf _cellText = StringDecoder.ReadString(45986) Then
            Return StringDecoder.ReadString(1586)
        ElseIf _cellText = StringDecoder.ReadString(46100) Then
            Return StringDecoder.ReadString(1627)
        ElseIf _cellText = StringDecoder.ReadString(46152) Then
            Return StringDecoder.ReadString(1650)
        ElseIf _cellText = StringDecoder.ReadString(37229) Then
            Return StringDecoder.ReadString(1661)
        ElseIf _cellText = StringDecoder.ReadString(37273) Then
            Return StringDecoder.ReadString(1668)
        ElseIf _cellText = StringDecoder.ReadString(37297) Then
            Return StringDecoder.ReadString(1683)
        ElseIf _cellText = StringDecoder.ReadString(37317) Then
            Return StringDecoder.ReadString(1698)
        ElseIf _cellText = StringDecoder.ReadString(37333) Then
            Return StringDecoder.ReadString(1731)
        ElseIf _cellText = StringDecoder.ReadString(37393) Then
            Return StringDecoder.ReadString(1762)
        ElseIf _cellText = StringDecoder.ReadString(37417) Then
            Return StringDecoder.ReadString(1781)
        ElseIf _cellText = StringDecoder.ReadString(37437) Then
            Return StringDecoder.ReadString(1794)
        ElseIf _cellText = StringDecoder.ReadString(37463) Then
            Return StringDecoder.ReadString(1817)
        ElseIf _cellText = StringDecoder.ReadString(37483) Then
            Return StringDecoder.ReadString(1846)
        ElseIf _cellText = StringDecoder.ReadString(37531) Then
            Return StringDecoder.ReadString(1869)
        ElseIf _cellText = StringDecoder.ReadString(37575) Then
            Return StringDecoder.ReadString(1882)
        ElseIf _cellText = StringDecoder.ReadString(37605) Then
            Return StringDecoder.ReadString(1901)
        ElseIf _cellText = StringDecoder.ReadString(37631) Then
            Return StringDecoder.ReadString(1916)
        ElseIf _cellText = StringDecoder.ReadString(21447) Then
            Return StringDecoder.ReadString(1933)
        ElseIf _cellText = StringDecoder.ReadString(37668) Then
            Return StringDecoder.ReadString(1946)
        ElseIf _cellText = StringDecoder.ReadString(21322) Then
            Return StringDecoder.ReadString(1969)
        ElseIf _cellText = StringDecoder.ReadString(22217) Then
            Return StringDecoder.ReadString(1982)
        ElseIf _cellText = StringDecoder.ReadString(37724) Then
            Return StringDecoder.ReadString(2001)
        ElseIf _cellText = StringDecoder.ReadString(37744) Then
            Return StringDecoder.ReadString(2014)
        ElseIf _cellText = StringDecoder.ReadString(37762) Then
            Return StringDecoder.ReadString(2033)
        ElseIf _cellText = StringDecoder.ReadString(37782) Then
            Return StringDecoder.ReadString(2048)
        ElseIf _cellText = StringDecoder.ReadString(37830) Then
            Return StringDecoder.ReadString(2075)
        ElseIf _cellText = StringDecoder.ReadString(37852) Then
            Return StringDecoder.ReadString(2098)
        ElseIf _cellText = StringDecoder.ReadString(37884) Then
            Return StringDecoder.ReadString(2123)
        ElseIf _cellText = StringDecoder.ReadString(37902) Then
            Return StringDecoder.ReadString(2146)
        ElseIf _cellText = StringDecoder.ReadString(37968) Then
            Return StringDecoder.ReadString(66717)
        ElseIf _cellText = StringDecoder.ReadString(2165) Or _cellText = StringDecoder.ReadString(66736) Then
            Return StringDecoder.ReadString(32070)
        Else
            ' An empty string marks an unknown code, so callers must test for it rather than
            ' expect an exception.
            Return ""
        End If

    End Function
End Class
