' Validates a PAN-style cell on the archive sheet, writes a rate marker into a version-dependent
' column, and builds a remarks message for a summary-sheet row from a numeric code and a status
' string. CheckHigherRatePan normalizes the cell text and then chooses between RATE_RBI and
' RATE_REMAINING. Bad lengths are logged through AddErrorListItem with a one-based row number.
' BuildRateMessage first matches code-and-character pairs, then falls back to the character alone.
' When only its last fallback matches, it also colours the cell red and logs an error. Both
' methods share workbook state held on AppStartup.
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

	Public Sub CheckHigherRatePan(ByVal r As Double, ByVal c As Double)

        ' Carriage returns are removed here and line feeds on the next line, so text split across
        ' lines inside a cell is joined before the length tests. Uppercasing makes the keyword
        ' comparisons case-insensitive.
        _cellText = CStr(AppStartup.ReplaceText(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(CInt(r), CInt(c)).DisplayText), ChrW(13), Trim("")))
        _cellText = CStr(AppStartup.ReplaceText(Trim(_cellText), ChrW(10), Trim("")))
		_cellText = UCase(_cellText)

        ' An empty cell is written back as TEMPORARY and gets RATE_RBI. The target column depends
        ' on VersionText: 2018 or later uses column 61, and anything lower uses column 29. CDbl
        ' needs VersionText to be numeric text.
        If Len(_cellText) = 0 Then
            AppStartup.ArchiveSheet.Cells(CInt(r), CInt(c)).SetValue("TEMPORARY")
			If CDbl(AppStartup.VersionText) >= 2018 Then
                AppStartup.ArchiveSheet.Cells(CInt(r), 61).SetValue(RATE_RBI)
            Else
                AppStartup.ArchiveSheet.Cells(CInt(r), 29).SetValue(RATE_RBI)
            End If
        ElseIf Len(_cellText) <> (10) Then
            ' DevExpress cell indices are zero-based, so r + 1 reports the row number a user sees
            ' in the sheet.
            AddErrorListItem("Remarks ", CInt(r + 1), AppStartup.ArchiveSheet.Cells(CInt(r), CInt(c)).DisplayText.ToString, "Higher Rate Pan", AppStartup.ArchiveSheet.Cells(CInt(r), CInt(c)).GetReferenceA1.ToString, "error")

            If CDbl(AppStartup.VersionText) >= 2018 Then
                AppStartup.ArchiveSheet.Cells(CInt(r), 61).SetValue(RATE_RBI)
            Else
				AppStartup.ArchiveSheet.Cells(CInt(r), 29).SetValue(RATE_RBI)
            End If
        ElseIf _cellText = "TEMPORARY" Or _cellText = "CASUAL LABOUR" Or _cellText = "MPUC" Then
            If CDbl(AppStartup.VersionText) >= 2018 Then
                AppStartup.ArchiveSheet.Cells(CInt(r), 61).SetValue(RATE_RBI)
            Else
				AppStartup.ArchiveSheet.Cells(CInt(r), 29).SetValue(RATE_RBI)
            End If
        Else
            ' A ten-character value that is not one of the keywords gets RATE_REMAINING only for
            ' version 2018 or later. Older versions leave column 29 unchanged.
            If CDbl(AppStartup.VersionText) >= 2018 Then
                AppStartup.ArchiveSheet.Cells(CInt(r), 61).SetValue(RATE_REMAINING)
            End If
        End If
    End Sub

    Private Function BuildRateMessage(ByVal row As Double, ByVal col As Double, ByVal rowStatus As String) As String
        Dim str_Status1 As Double
        Dim boolFlag As Boolean = False
        Dim higherRateString As String = ""
        ' The parsed value is compared with whole-number codes, and each code accepts only certain
        ' fourth characters of the trimmed status. Mid returns an empty string when the status is
        ' shorter than four characters, so no character branch can match. Example: fourth
        ' character "I" with code 6 gives the 5.15% text, and with code 1 it gives the 1.14% text.
        str_Status1 = TextHelper.ParseAmount(AppStartup.SummarySheet.Cells(CInt(row), CInt(col)).DisplayText)
        ' Conditions are tested top to bottom and the first match wins. boolFlag records that a
        ' pair matched, so the fallback pass below is skipped.
        If str_Status1 = 2 And Mid(Trim(rowStatus), 4, 1) = "L" Then
            higherRateString = "Payment to Non Resident-Dividend"
            boolFlag = True
        ElseIf str_Status1 = 3 And Mid(Trim(rowStatus), 4, 1) = "R" Then
            higherRateString = "Payment to Non Resident-Short Term"
            boolFlag = True
        ElseIf str_Status1 = 4 And (Mid(Trim(rowStatus), 4, 1) = "A" Or Mid(Trim(rowStatus), 4, 1) = "I" Or Mid(Trim(rowStatus), 4, 1) = "T" Or Mid(Trim(rowStatus), 4, 1) = "S" Or Mid(Trim(rowStatus), 4, 1) = "D") Then
            boolFlag = True
            higherRateString = "Higher TDS 23 Percent"
        ElseIf str_Status1 = 5 And Mid(Trim(rowStatus), 4, 1) = "A" Then
            higherRateString = "Deduction to be made @ 4.99% where PAN is not AVAILABLE"
            boolFlag = True
        ElseIf str_Status1 = 6 And Mid(Trim(rowStatus), 4, 1) = "I" Then
            higherRateString = "Deduction to be made @ 5.15% where PAN is not AVAILABLE"
            boolFlag = True
        ElseIf str_Status1 = 1 And Mid(Trim(rowStatus), 4, 1) = "I" Then
            higherRateString = "Deduction to be made @ 1.14% where PAN is not AVAILABLE (Subsidiary)"
            boolFlag = True
        ElseIf str_Status1 = 7 And Mid(Trim(rowStatus), 4, 1) = "F" Then
            higherRateString = "Change in Mobilization Advance % I.T. Act, chp"
            boolFlag = True
        ElseIf str_Status1 = 8 And (Mid(Trim(rowStatus), 4, 1) = "A" Or Mid(Trim(rowStatus), 4, 1) = "S") Then
            higherRateString = "Payment to a Non Resident-Technical Serv"
            boolFlag = True
        ElseIf str_Status1 = 9 And Mid(Trim(rowStatus), 4, 1) = "N" Then
            higherRateString = "Deduction to be made @ at the lower rate or nil rate"
            boolFlag = True
        ElseIf str_Status1 = 10 And (Mid(Trim(rowStatus), 4, 1) = "F" Or Mid(Trim(rowStatus), 4, 1) = "D" Or Mid(Trim(rowStatus), 4, 1) = "T") Then
            higherRateString = "In case the service provider does not provide his Income Tax Permanent Account Number ..."
            boolFlag = True
        ElseIf str_Status1 = 10 And (rowStatus = "TEMPORARY" Or rowStatus = "MPUC" Or rowStatus = "CASUAL LABOUR") Then
            higherRateString = "In case the service provider does not provide his Income Tax Permanent Account Number ..."
            boolFlag = True
        End If
        ' The fallback ignores the code, and the fourth character alone selects the text.
        ' Characters handled by earlier branches never reach the later combined tests. For
        ' example, code 7 with "D" fails every pair above and then gets the service-provider text
        ' here. Code 2 with "A" reaches the last branch.
        If Not boolFlag Then
            If Mid(Trim(rowStatus), 4, 1) = "L" Then
                higherRateString = "Payment to Non Resident-Dividend"
            ElseIf Mid(Trim(rowStatus), 4, 1) = "R" Then
                higherRateString = "Payment to Non Resident-Short Term"
            ElseIf Mid(Trim(rowStatus), 4, 1) = "T" Then
                higherRateString = "In case the service provider does not provide his Income Tax Permanent Account Number ..."
            ElseIf Mid(Trim(rowStatus), 4, 1) = "I" Then
                higherRateString = "Deduction to be made @ 1.14% where PAN is not AVAILABLE (Subsidiary)"
            ElseIf Mid(Trim(rowStatus), 4, 1) = "F" Then
                higherRateString = "Change in Mobilization Advance % I.T. Act, chp"
            ElseIf Mid(Trim(rowStatus), 4, 1) = "S" Then
                higherRateString = "Payment to a Non Resident-Technical Serv"
            ElseIf Mid(Trim(rowStatus), 4, 1) = "N" Then
                higherRateString = "Deduction to be made @ at the lower rate or nil rate"
            ElseIf Mid(Trim(rowStatus), 4, 1) = "F" Or Mid(Trim(rowStatus), 4, 1) = "D" Or Mid(Trim(rowStatus), 4, 1) = "T" Then
                higherRateString = "In case the service provider does not provide his Income Tax Permanent Account Number ..."
            ElseIf rowStatus = "TEMPORARY" Or rowStatus = "MPUC" Or rowStatus = "CASUAL LABOUR" Then
                higherRateString = "In case the service provider does not provide his Income Tax Permanent Account Number ..."
            ElseIf Mid(Trim(rowStatus), 4, 1) = "A" Or Mid(Trim(rowStatus), 4, 1) = "I" Or Mid(Trim(rowStatus), 4, 1) = "T" Or Mid(Trim(rowStatus), 4, 1) = "S" Then
                higherRateString = "Higher TDS 20 Percent"
                ' Either value of DownloadUrl leads to the same red fill and the same error entry.
                If AppStartup.DownloadUrl = "Australia" Then
                    AppStartup.SummarySheet.Cells(CInt(row), CInt(col)).FillColor = Color.Red
                    AddErrorListItem("Remarks ", CInt(row + 1), AppStartup.SummarySheet.Cells(CInt(row), CInt(col)).DisplayText.ToString, "This AU Challan does not match Payment Paid AU Challan shown in Form 15" & Environment.NewLine & "Manually update TDS Deposited AU Challan" & Environment.NewLine & "This AU Challan can't be updated Manually, send it to Client", AppStartup.SummarySheet.Cells(CInt(row), CInt(col)).GetReferenceA1.ToString, "error")

                Else
                    AppStartup.SummarySheet.Cells(CInt(row), CInt(col)).FillColor = Color.Red
                    AddErrorListItem("Remarks ", CInt(row + 1), AppStartup.SummarySheet.Cells(CInt(row), CInt(col)).DisplayText.ToString, "This AU Challan does not match Payment Paid AU Challan shown in Form 15" & Environment.NewLine & "Manually update TDS Deposited AU Challan" & Environment.NewLine & "This AU Challan can't be updated Manually, send it to Client", AppStartup.SummarySheet.Cells(CInt(row), CInt(col)).GetReferenceA1.ToString, "error")

                End If
            End If
        End If
        ' Returns an empty string when neither pass matches, for example a fourth character of "X"
        ' with a status that is not a keyword.
        Return higherRateString
    End Function

End Class
