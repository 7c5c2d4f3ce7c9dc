' Runs one validation pass over a fixed block of worksheet rows and marks failures in two ways: it
' paints the cell red, and it usually records an entry through AddErrorListItem. That entry
' carries the one-based row number and the text and A1 reference read from AppStartup.SummarySheet
' at the same cell position. Each row has its own rule. Format checks go to IsUnsignedDecimal,
' IsPlaceholderOrSevenDigits, IsThreeDigits, HighlightMismatchedCell and ValidateCellRow, and some
' rows depend on values in other rows. Shared state passes through AppStartup. DataSheet and
' PeriodText are set here, while Threshold, TaxRate and Total, together with the form's
' _differenceAmount and RunningTotal, supply what is written into the fixed total rows. Two log
' writes bracket the pass, and the closing one runs only if every row finishes.
Imports System.Data.OleDb

Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks column B of the first 53 rows of the sheet, plus a few cells in column C. Faulty
    ''' cells are filled red and an entry goes into the error list. Rows 32 to 36 are overwritten
    ''' with computed totals. Any exception stops the remaining rows and skips the closing log
    ''' entry.
    ''' </summary>
    Private Sub ValidateEntries(ByVal year As String)
        ' The sheet is looked up by a decoded name and stored in AppStartup.DataSheet, so later
        ' code that reads that shared field sees this sheet. This line and the next two sit
        ' outside the Try, so an exception here reaches the caller instead of the message box.
        AppStartup.DataSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(32446))
        Dim IntLastRow As Integer = AppStartup.DataSheet.GetDataRange.BottomRowIndex
        Dim rr As Integer = 0

        ' Cell indexes are zero-based, so (rr, 1) is column B and loop row rr is sheet row rr + 1.
        ' For example, rr = 2 addresses B3.
        Dim Col_Int1 As Integer = 1 '-- col no 1
        ' Opening log entry. The matching closing entry after the loop runs only when no row
        ' throws.
        AppStartup.WriteLog(StringDecoder.ReadString(65361), StringDecoder.ReadString(60047), StringDecoder.ReadString(65426))

        Try
            ' The row range is fixed and does not follow the sheet's used range. Rows without a
            ' Case, such as 8, 11 to 13, 25 and 28 to 31, only get their column B fill reset. Rows
            ' 11 and 13 may be painted red again later, by cases 26 and 27.
            For rr = 0 To 52
                ' Clearing the fill first means a cell left red by an earlier pass goes back to
                ' white unless it fails again now.
                AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.White

                Select Case rr
                    Case 0
                        ' Row 0 is judged on its displayed text, so the cell's number format
                        ' affects whether it passes.
                        If IsUnsignedDecimal(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = False Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65457), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If
                        ' This runs whether or not the check above failed. The uppercased display
                        ' text is kept in AppStartup.PeriodText and written back into the cell.
                        AppStartup.PeriodText = AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString.ToUpper
                        AppStartup.DataSheet.Cells(rr, Col_Int1).SetValue(AppStartup.PeriodText)

                    Case 1
                        ' Row 1 is exempt from the format check when it is blank or, after
                        ' trimming and uppercasing, equals the decoded keyword. This is the same
                        ' keyword that row 19 later tests against.
                        If Not (UCase(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) = "" Or UCase(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) = StringDecoder.ReadString(65482)) Then
                            If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) <> "" Then
                                ' The untrimmed display text is passed, so any surrounding spaces
                                ' reach the predicate.
                                If IsPlaceholderOrSevenDigits(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = False Then
                                    '---error for row value 
                                    AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                                    ' The first argument comes from a different decoded string
                                    ' than most rows use; row 15 does the same.
                                    AddErrorListItem(StringDecoder.ReadString(32983), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65503), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                End If
                            End If
                        End If

                        ' Row 1 is always trimmed and uppercased. Row 19 reads this cell later in
                        ' the same pass, so it sees the normalized value.
                        AppStartup.DataSheet.Cells(rr, Col_Int1).SetValue(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString).ToUpper)

                    Case 2

                        ' A length from 1 to 75 after trimming passes. Two spaces trim to length 0
                        ' and fail, and 76 characters fail.
                        If (Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) <= 0) Or (Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) > 75) Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65528), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                    Case 3
                        ' Row 3 is required, and any non-blank text passes.
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65577), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                    Case 4
                        ' Row 4 is required and may hold at most 25 characters after trimming, so
                        ' 26 fails.
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Or Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) > 25 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65626), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                    Case 5
                        ' Rows 5 to 7 are optional but capped at 25 trimmed characters. A blank
                        ' passes.
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) > 25 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65687), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                    Case 6
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) > 25 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65758), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                    Case 7
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) > 25 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65815), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                    ' Row 9 is required. A non-blank value is passed on to HighlightMismatchedCell
                    ' for its further check instead of being accepted here.
                    Case 9
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65862), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        Else
                            Call HighlightMismatchedCell(rr, Col_Int1)
                        End If
                    Case 10
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65889), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If
                    ' Row 14 is required.
                    Case 14
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65912), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If
                    Case 15
                        AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.White
                        ' Row 15 is required, and its error entry uses the same alternate first
                        ' argument as row 1.
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) <= 0 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(65989), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If
                        ' After the check, a value that matches the decoded text once trimmed and
                        ' uppercased is replaced by another decoded value. Spacing and case
                        ' variants of the entry are therefore rewritten too.
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString.ToUpper) = StringDecoder.ReadString(29881) Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).SetValue(StringDecoder.ReadString(49354))
                        End If

                    ' Row 16 is required. Row 52 later reads this cell to derive its type code.
                    Case 16
                        AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.White
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) <= 0 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66044), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If
                    Case 17
                        ' Row 17 is required in column B. The lines after this also check column C
                        ' of the same row.
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) <= 0 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66151), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                        ' Column C of row 17 gets its own fill reset. Unlike row 1 it has no blank
                        ' or keyword exemption, so IsPlaceholderOrSevenDigits alone decides
                        ' whether an empty cell passes.
                        AppStartup.DataSheet.Cells(rr, 2).FillColor = Color.White
                        If IsPlaceholderOrSevenDigits(AppStartup.DataSheet.Cells(rr, 2).DisplayText.ToString) = False Then
                            AppStartup.DataSheet.Cells(rr, 2).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, 2).DisplayText.ToString, StringDecoder.ReadString(66244), AppStartup.SummarySheet.Cells(rr, 2).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If
                        ' Column C of row 17 is always stored trimmed and uppercased, whatever the
                        ' check found.
                        AppStartup.DataSheet.Cells(rr, 2).SetValue(Trim(AppStartup.DataSheet.Cells(rr, 2).DisplayText.ToString).ToUpper)

                    Case 18
                        AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.White
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66313), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If
                    Case 19
                        Dim Val1 As Integer = Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString))
                        ' This reads the column B value of row 1, which case 1 has already trimmed
                        ' and uppercased in this pass.
                        Dim NatureDed As String = Trim(AppStartup.DataSheet.Cells(1, 1).DisplayText.ToString)

                        ' Column C of row 19 is checked only when it holds text. It turns red with
                        ' no error-list entry when row 1 is blank or equals one of four decoded
                        ' values; any other row 1 value sends it to ValidateCellRow. For example,
                        ' C20 = "X" with B2 blank gives red, and with B2 set to some other value
                        ' it calls ValidateCellRow(19, 2).
                        AppStartup.DataSheet.Cells(rr, 2).FillColor = Color.White
                        If Trim(AppStartup.DataSheet.Cells(rr, 2).DisplayText.ToString) <> "" Then
                            If Trim(AppStartup.DataSheet.Cells(rr, 2).DisplayText.ToString) <> "" And NatureDed = "" Then
                                AppStartup.DataSheet.Cells(rr, 2).FillColor = Color.Red

                            ElseIf Trim(AppStartup.DataSheet.Cells(rr, 2).DisplayText.ToString) <> "" And (NatureDed = StringDecoder.ReadString(65482) Or NatureDed = StringDecoder.ReadString(34445) Or NatureDed = StringDecoder.ReadString(34466) Or NatureDed = StringDecoder.ReadString(34487)) Then
                                AppStartup.DataSheet.Cells(rr, 2).FillColor = Color.Red

                            ElseIf Trim(AppStartup.DataSheet.Cells(rr, 2).DisplayText.ToString) <> "" And NatureDed <> "" Then
                                Call ValidateCellRow(rr, 2)
                            End If
                        End If
                        ' Column C of row 19 is normalized to trimmed uppercase text whatever the
                        ' outcome.
                        AppStartup.DataSheet.Cells(rr, 2).SetValue(Trim(AppStartup.DataSheet.Cells(rr, 2).DisplayText.ToString).ToUpper)

                    Case 20
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) > 25 Then
                        End If
                    Case 21
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) > 25 Then
                        End If
                    Case 22
                        If Len(Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString)) > 25 Then
                        End If

                    Case 23
                        ' Row 23 follows the same pattern as row 9: blank is an error, and
                        ' non-blank text goes to HighlightMismatchedCell.
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66390), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        Else
                            Call HighlightMismatchedCell(rr, Col_Int1)
                        End If

                    Case 24
                        ' Row 24 is required.
                        If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66419), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If


                    Case 26
                        AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.White
                        ' Row 11 (B12) is reset here because this case may paint it. Its own loop
                        ' turn comes earlier and has no checks.
                        AppStartup.DataSheet.Cells(11, Col_Int1).FillColor = Color.White

                        ' CDbl throws on a year that is not numeric. That ends the whole pass, so
                        ' rows 26 to 52 go unchecked. The checks for rows 26 and 27 apply only to
                        ' years after 2009.
                        If CDbl(year) > 2009 Then
                            ' Either B27 or B13 satisfies the rule, and only both blank is an
                            ' error. For example, B27 blank with B13 = "5" passes this test.
                            If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" And Trim(AppStartup.DataSheet.Cells(12, Col_Int1).DisplayText.ToString) = "" Then
                                AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66444), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                            End If
                            ' A filled B13 makes B12 required. The error row is given as the
                            ' literal 12, the one-based number of B12, not rr + 1.
                            If Trim(AppStartup.DataSheet.Cells(12, Col_Int1).DisplayText.ToString) <> "" Then
                                If Trim(AppStartup.DataSheet.Cells(11, Col_Int1).DisplayText.ToString) = "" Then
                                    AppStartup.DataSheet.Cells(11, Col_Int1).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(32446), 12, AppStartup.SummarySheet.Cells(11, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66487), AppStartup.SummarySheet.Cells(11, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                End If
                            End If
                        End If

                    Case 27
                        AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.White
                        If CDbl(year) > 2009 Then

                            ' Row 27 pairs with row 13 (B14) in the same either-or way, and the
                            ' error is reported on row 28.
                            If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" And Trim(AppStartup.DataSheet.Cells(13, Col_Int1).DisplayText.ToString) = "" Then
                                AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66518), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                            End If

                            ' When the year is after 2009, B14 must pass IsThreeDigits even if B27
                            ' is filled, and the predicate decides how a blank is treated. B14's
                            ' fill was already reset at rr = 13.
                            If IsThreeDigits(AppStartup.DataSheet.Cells(13, Col_Int1).DisplayText.ToString) = False Then
                                AppStartup.DataSheet.Cells(13, Col_Int1).FillColor = Color.Red
                                ' The error is reported on row 14 and reuses the message argument
                                ' of the row 27 entry above.
                                AddErrorListItem(StringDecoder.ReadString(32446), 14, AppStartup.SummarySheet.Cells(13, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66518), AppStartup.SummarySheet.Cells(13, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                            End If
                        End If

                    ' Rows 32 to 36 end holding values taken from shared state, not the user's
                    ' entries. Val reads only a leading number: Threshold "12abc" becomes 12, and
                    ' text with no leading digits becomes 0.
                    Case 32
                        If Val(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).Value = 0
                        End If
                        AppStartup.DataSheet.Cells(rr, Col_Int1).Value = Val(AppStartup.Threshold)


                    Case 33 '
                        If Val(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).Value = 0
                        End If
                        ' The value comes from the form's _differenceAmount, converted with Val
                        ' the same way.
                        AppStartup.DataSheet.Cells(rr, Col_Int1).Value = Val(_differenceAmount)

                    Case 34 '
                        If Val(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).Value = 0
                        End If
                        ' The value comes from RunningTotal through Val.
                        AppStartup.DataSheet.Cells(rr, Col_Int1).Value = Val(RunningTotal)

                    Case 35 '
                        If Val(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).Value = 0
                        End If
                        ' The stored value is one more than the tax rate. For example, TaxRate "3"
                        ' writes 4, and a non-numeric rate writes 1.
                        AppStartup.DataSheet.Cells(rr, Col_Int1).Value = Val(AppStartup.TaxRate) + 1

                    Case 36 '
                        If Val(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(rr, Col_Int1).Value = 0
                        End If
                        ' Written back from the stored total.
                        AppStartup.DataSheet.Cells(rr, Col_Int1).Value = Val(AppStartup.Total)

                    ' B53 is required only when the code that GetDeductorTypeCode derives from B17
                    ' equals one of two decoded values and CheckBookEntryForAIN(13) returns True.
                    ' Otherwise the row is never flagged.
                    Case 52
                        If AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(16, Col_Int1).DisplayText.ToString)) = StringDecoder.ReadString(34644) Or AppStartup.GetDeductorTypeCode(Trim(AppStartup.DataSheet.Cells(16, Col_Int1).DisplayText.ToString)) = StringDecoder.ReadString(34677) Then
                            If CheckBookEntryForAIN(13) = True Then
                                If Trim(AppStartup.DataSheet.Cells(rr, Col_Int1).DisplayText.ToString) = "" Then
                                    AppStartup.DataSheet.Cells(rr, Col_Int1).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(32446), rr + 1, AppStartup.SummarySheet.Cells(rr, Col_Int1).DisplayText.ToString, StringDecoder.ReadString(66651), AppStartup.SummarySheet.Cells(rr, Col_Int1).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                End If
                            End If
                        End If
                End Select
            Next
            ' Closing log entry. It is reached only when all 53 rows complete without an
            ' exception.
            AppStartup.WriteLog(StringDecoder.ReadString(66545), StringDecoder.ReadString(52074), StringDecoder.ReadString(65426))
        Catch ex As Exception
            ' The exception message is shown and the remaining rows are skipped. Fills, written
            ' values and error entries made before the failure stay in place.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
