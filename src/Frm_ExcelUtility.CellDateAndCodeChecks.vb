' Checks cells of the shared AppStartup.ReportSheet worksheet and maps code strings to numeric
' amounts for the Frm_ExcelUtility form. The cell checks take a row and column as Double and round
' them with CInt to the worksheet's zero-based indices. They read the trimmed DisplayText and flag
' a problem by filling the cell red, and ValidateCell also adds an entry through AddErrorListItem.
' CheckDate stores the text in the shared _cellText field before testing it. GetCodeRate and
' GetCodeWeight trim and upper-case a code, then return the amount of the first matching branch,
' or 0 when none matches.
Imports Activation
Imports DevExpress.Spreadsheet
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Accepts a cell that holds either of two decoded strings and fills an empty cell with the
    ''' second one; any other text is marked red and reported.
    ''' </summary>
    Private Sub ValidateCell(ByVal r As Double, ByVal c As Double)
        ' A failing statement is skipped and the next one runs, so the cell can still turn red
        ' even if reporting it fails.
        On Error Resume Next
        ' CInt uses banker's rounding, so a row of 2.5 becomes 2 and 3.5 becomes 4.
        If Not (Trim(AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).DisplayText.ToString()) = StringDecoder.ReadString(958) Or Trim(AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).DisplayText.ToString()) = StringDecoder.ReadString(955)) Then
            If Trim(AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).DisplayText.ToString()) = "" Then
                ' An empty cell is not an error; it gets the second accepted string, so a later
                ' run accepts it.
                AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).Value = StringDecoder.ReadString(955)
            Else
                AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
                ' Cells uses zero-based indices, so r + 1 is the row number the sheet shows; for r
                ' = 4 the error list gets row 5, and GetReferenceA1 supplies the cell address.
                AddErrorListItem(StringDecoder.ReadString(29510), CInt(r + 1), AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).DisplayText.ToString(), StringDecoder.ReadString(65145), AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Notes: Check date is today or less
    ''' </summary>
    ''' <param name="r">value of r</param>
    ''' <param name="c">value of c</param>
    Sub CheckDate(ByVal r As Double, ByVal c As Double)
        Dim blnSW026 As Boolean = False

        ' _cellText is a form field, so the trimmed text stays available to other members after
        ' this call, including when the check fails.
        _cellText = Trim(AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).DisplayText.ToString())
        Try
            ' Text that IsDate rejects is marked red, and Exit Try skips the range test, whose
            ' DateDiff calls need text that converts to a date.
            If (Not (IsDate(_cellText))) Then
                AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
                Exit Try
            End If
            ' Marks the cell red and stops when the date is after today, or before the date built from the prefix text
            ' and VersionText, as counted in the given DateDiff interval.
            If (DateDiff(StringDecoder.ReadString(65182), System.DateTime.Today, _cellText) > 0) Or (DateDiff(StringDecoder.ReadString(65182), StringDecoder.ReadString(31773) & AppStartup.VersionText, _cellText) < 0) Then
                AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
                Exit Sub
            End If
            If (blnSW026) Then
                If (DateDiff(StringDecoder.ReadString(65182), StringDecoder.ReadString(31773) & CStr(CDbl(AppStartup.VersionText) + 1), _cellText) > 0) Or DateDiff(StringDecoder.ReadString(65182), StringDecoder.ReadString(31773) & AppStartup.VersionText, _cellText) < 0 Then
                    AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).FillColor = Color.White
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Notes: No future date
    ''' </summary>
    ''' <param name="r">value of r</param>
    ''' <param name="c">value of C</param>
    Private Sub MarkFutureDate(ByVal r As Double, ByVal c As Double)
        ' A cell counts as wrong when it is blank or holds a date later than today; earlier dates
        ' and today leave the fill unchanged.
        Try
            ' OrElse stops after the blank test, so CDate never sees empty text; text that CDate
            ' cannot convert throws, and the empty Catch leaves the cell as it was. Today is at
            ' midnight, so a value of today at 10:00 is later and turns red.
            If (Trim(AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).DisplayText.ToString()) = "" OrElse CDate(AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).DisplayText.ToString()) > System.DateTime.Today) Then
                AppStartup.ReportSheet.Cells(CInt(r), CInt(c)).FillColor = Color.Red
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Notes: Returns the rate for the given code
    ''' </summary>
    ''' <param name="cellref">value of cell reference</param>
    ''' <param name="f1">value of f1</param>
    ''' <returns>Return as rate</returns>
    Private Function GetCodeRate(ByVal cellref As String, ByVal f1 As Integer) As Double

        Dim result As Double

        ' Starts at 0, which is returned for an unknown code or for a code whose condition on f1
        ' or DownloadUrl is not met.
        Dim penaltyamount As Double = 0
        ' Trimming and upper-casing first means " abc " and "ABC" select the same branch; a
        ' Nothing cellref raises an exception here for the caller.
        cellref = cellref.Trim().ToUpper()

        ' Branches are tested top to bottom and the first match wins, so when a code appears in
        ' more than one branch, only the earliest one counts.
        If (cellref = StringDecoder.ReadString(34745)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(34547)) Then

            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(1249)) Then

            penaltyamount = 30
        ElseIf (cellref = StringDecoder.ReadString(1265)) Then

            penaltyamount = 30
        ElseIf (cellref = StringDecoder.ReadString(34752)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(1315)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(1333)) Then

            penaltyamount = 40
        ElseIf (cellref = StringDecoder.ReadString(1349)) Then

            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(1233)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(34752)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(1299)) Then

            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(34556)) Then

            penaltyamount = 2
        ElseIf (cellref = StringDecoder.ReadString(34508)) Then

            penaltyamount = 5
        ElseIf (cellref = StringDecoder.ReadString(34538)) Then

            penaltyamount = 0.5
        ElseIf (cellref = StringDecoder.ReadString(65185)) Then

            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(1315)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(1333)) Then

            penaltyamount = 40
        ElseIf (cellref = StringDecoder.ReadString(1349)) Then

            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(1365)) Then

            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(65196)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(52453)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(1413)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(52427)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(52440)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(52462) And AppStartup.DownloadUrl = StringDecoder.ReadString(29164)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(52462) And AppStartup.DownloadUrl = StringDecoder.ReadString(29157)) Then

            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(52481)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(52500) And AppStartup.DownloadUrl = StringDecoder.ReadString(29157)) Then

            penaltyamount = 60
        ElseIf (cellref = StringDecoder.ReadString(34565)) Then

            penaltyamount = 25
        ElseIf (cellref = StringDecoder.ReadString(34689) Or cellref = StringDecoder.ReadString(65207)) Then

            penaltyamount = 4
        ElseIf (cellref = StringDecoder.ReadString(34734) Or cellref = StringDecoder.ReadString(65220)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(1397)) Then

            ' Val receives f1 as text and parses it back, so it compares the same whole number.
            ' For f1 from 5 to 9 neither test holds and the amount stays 0: f1 = 3 gives 4, f1 = 7
            ' gives 0, f1 = 12 gives 20.
            If Val(f1) < 5 Then
                penaltyamount = 4
            ElseIf Val(f1) >= 10 Then
                penaltyamount = 20
            End If
        ElseIf (cellref = StringDecoder.ReadString(1233)) Then

            penaltyamount = 20
        ElseIf (cellref = StringDecoder.ReadString(34759) Or cellref = StringDecoder.ReadString(51427)) Then

            ' The two tests cover every integer: f1 of 1 or less gives 2, and f1 of 2 or more
            ' gives 4.
            If Val(f1) < 2 Then
                penaltyamount = 2
            ElseIf Val(f1) > 1 Then
                penaltyamount = 4
            End If
        ElseIf (cellref = StringDecoder.ReadString(34770) Or cellref = StringDecoder.ReadString(65233)) Then

            ' Every integer falls in one case: below 10 gives 10, and from 10 up gives 20.
            If Val(f1) < 10 Then
                penaltyamount = 10
            ElseIf Val(f1) >= 10 Then
                penaltyamount = 20
            End If
        ElseIf (cellref = StringDecoder.ReadString(1283)) Then

            ' Here the smaller f1 gets the larger amount: f1 = 1 gives 5, and f1 = 2 gives 4.
            If Val(f1) < 2 Then
                penaltyamount = 5
            ElseIf Val(f1) > 1 Then
                penaltyamount = 4
            End If
        ElseIf (cellref = StringDecoder.ReadString(1381)) Then

            ' The split is at 10 only, so there is no gap: f1 = 9 gives 4, and f1 = 10 gives 20.
            If Val(f1) < 10 Then
                penaltyamount = 4
            ElseIf Val(f1) >= 10 Then
                penaltyamount = 20
            End If
        End If

        result = penaltyamount
        Return result
    End Function

    ''' <summary>
    ''' Follows the same lookup pattern as GetCodeRate but with its own code list and no count
    ''' argument; an unmatched code returns 0, and the listed codes give amounts from 0.2 to 10.
    ''' </summary>
    Private Function GetCodeWeight(ByVal cellref As String) As Double
        Dim val As Double

        Dim penaltyamount As Double = 0
        ' As in GetCodeRate, case and surrounding spaces are ignored before comparing.
        cellref = cellref.Trim().ToUpper()
        If (cellref = StringDecoder.ReadString(34644)) Then
            penaltyamount = 2
        ElseIf (cellref = StringDecoder.ReadString(34641)) Then
            penaltyamount = 5
        ElseIf (cellref = StringDecoder.ReadString(34647)) Then
            penaltyamount = 5
        ElseIf (cellref = StringDecoder.ReadString(34671)) Then
            penaltyamount = 5
        ElseIf (cellref = StringDecoder.ReadString(34686)) Then
            penaltyamount = 2
        ElseIf (cellref = StringDecoder.ReadString(35727)) Then
            penaltyamount = 4
        ElseIf (cellref = StringDecoder.ReadString(34823)) Then
            penaltyamount = 4
        ElseIf (cellref = StringDecoder.ReadString(34826)) Then
            penaltyamount = 4
        ElseIf (cellref = StringDecoder.ReadString(35315)) Then
            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(49374)) Then
            penaltyamount = 2
        ElseIf (cellref = StringDecoder.ReadString(59294)) Then
            penaltyamount = 2
        ElseIf (cellref = StringDecoder.ReadString(29797)) Then
            penaltyamount = 2
        ElseIf (cellref = StringDecoder.ReadString(29837)) Then
            penaltyamount = 1
        ElseIf (cellref = StringDecoder.ReadString(35637)) Then
            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(29881)) Then
            penaltyamount = 10
        ElseIf (cellref = StringDecoder.ReadString(34683)) Then
            penaltyamount = 0.2
        End If
        ' The local named val hides the Val function inside this method, so a call to Val here
        ' would not reach the conversion function.
        val = penaltyamount
        Return val

    End Function


End Class
