' Validates a fixed block of header cells on one worksheet of the form's spreadsheet control. It
' walks zero-based row indices 0 to 50 in column B (column index 1), and for a few rows also
' column C. Each visited cell is first reset to white, then a rule for that row runs. A failing
' cell is painted red and, in most cases, reported through AddErrorListItem with a 1-based row
' number plus the text and A1 reference found at the same position on AppStartup.SummarySheet.
' Several rows are also trimmed and upper-cased in place, rows 32 to 36 are overwritten from
' totals held in AppStartup and in the form, and rows 26 and 27 depend on Bal_year and on rows 11
' to 13.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Bal_year must convert with CDbl, because rows 26 and 27 compare it with 2009. Text that does
    ''' not convert throws inside the Try, so the message box appears and no row from index 26
    ''' onward is checked.
    ''' </summary>
    Private Sub ValidateHeaderBlock(ByVal Bal_year As String)
        Dim l_int_ErrNo1 As Integer

        ' The worksheet is chosen by a fixed name and stored in AppStartup.DataSheet, which every
        ' rule below reads and writes. This runs before the Try, so anything thrown while
        ' resolving the sheet or its data range reaches the caller instead of the message box.
        AppStartup.DataSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(31610))
        Dim ldec_LastRowIndex As Integer
        ldec_LastRowIndex = AppStartup.DataSheet.GetDataRange.BottomRowIndex
        Dim l_int_ErrCol As Integer

        l_int_ErrCol = 0

        Dim l_int_ErrRow As Integer
        ' Used as the column index, the second argument of Cells, so 1 selects column B. The loop
        ' counter supplies the row index.
        l_int_ErrRow = 1
        ' Start-of-validation log entry. The matching entry after the loop is written only when
        ' every row finishes without an exception.
        AppStartup.WriteLog(StringDecoder.ReadString(65361), StringDecoder.ReadString(52074), StringDecoder.ReadString(65426))

        Try
            ' The loop covers a fixed 51 rows whatever the sheet holds. Row indices not named in
            ' the Select (8, 11 to 13, 25 and 28 to 31) get only the white reset. Rows 11 to 13
            ' are checked from the row 26 and 27 cases instead.
            For l_int_ErrNo1 = 0 To 50
                ' Resetting the fill before any rule runs removes red marks from an earlier run on
                ' cells that now pass, so the colours reflect only this pass.
                AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.White
                Select Case l_int_ErrNo1
                    Case Is = 0
                        ' B1 must pass IsUnsignedDecimal. Whether it passes or not, its value is
                        ' still normalised and stored below.
                        If Not IsUnsignedDecimal(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            ' The reported row is index + 1, so B1 is row 1. The shown text and
                            ' the A1 reference come from AppStartup.SummarySheet at the same
                            ' position, not from the data sheet being checked.
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65457), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                        ' The upper-cased text of B1 is stored in AppStartup.PeriodText and also
                        ' written back to the cell, so the sheet and the shared field hold the
                        ' same value afterward.
                        AppStartup.PeriodText = AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString.ToUpper
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).SetValue(AppStartup.PeriodText)
                    Case Is = 1
                        ' A blank cell or one specific value skips the pattern check. Any
                        ' other text must pass IsPlaceholderOrSevenDigits.
                        If Not (UCase(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) = "" Or UCase(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) = StringDecoder.ReadString(65482)) Then
                            If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) <> "" Then
                                If Not IsPlaceholderOrSevenDigits(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) Then
                                    AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65503), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            End If
                        End If
                        ' This runs whether or not the pattern check failed, so B2 always ends
                        ' trimmed and upper-cased. The row 19 case later reads B2, so it relies on
                        ' this row being handled earlier in the loop.
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).SetValue(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString).ToUpper)
                    Case Is = 2

                        ' Length is measured after Trim, so B3 must hold 1 to 75 characters once
                        ' leading and trailing spaces are dropped. A cell of only spaces counts as
                        ' 0 and fails, and so does a 76-character value.
                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) <= 0 Or Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) > 75 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65528), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 3

                        ' Row index 3 is required and has no length limit.
                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65577), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 4

                        ' Row index 4 is required and capped at 25 trimmed characters. For
                        ' example, 25 characters pass and 26 fail.
                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" Or Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) > 25 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65626), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 5

                        ' Rows 5 to 7 may be left blank. Only a trimmed length over 25 is flagged,
                        ' and each row reports its own message.
                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) > 25 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65687), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 6

                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) > 25 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65758), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 7

                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) > 25 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65815), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 9

                        ' Rows 9 and 23 share one shape. A blank cell is reported here, and only a
                        ' filled cell goes on to HighlightMismatchedCell.
                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65862), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        Else
                            ' HighlightMismatchedCell receives the row and column indices of the
                            ' current cell, after its fill has already been reset to white.
                            HighlightMismatchedCell(l_int_ErrNo1, l_int_ErrRow)
                        End If
                    Case Is = 10

                        ' Rows 10, 14, 18 and 24 are simply required, with no length or pattern
                        ' rule.
                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65889), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 14

                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65912), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 15

                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.White
                        ' Row index 15 is tested three ways, in order. A blank cell is an error,
                        ' one specific value is replaced by another, and a second specific value
                        ' is an error with the same message as blank.
                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) <= 0 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65989), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                        ' The replacement is written before the next If reads the cell again, so
                        ' that comparison sees the replaced text rather than what the user typed.
                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString.ToUpper) = StringDecoder.ReadString(29881) Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).SetValue(StringDecoder.ReadString(49354))
                        End If
                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString.ToUpper) = StringDecoder.ReadString(34647) Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(65989), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 16

                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.White
                        ' Column C of row index 16 has no rule of its own. It is only reset to
                        ' white here, which clears any red left on C17 by an earlier run.
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).FillColor = Color.White
                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) <= 0 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66044), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 17

                        ' Column B of row index 17 is required, and column C of the same row is
                        ' checked independently below.
                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) <= 0 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66151), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If

                        ' Row 17 also checks column C with IsPlaceholderOrSevenDigits and then
                        ' writes that cell back trimmed and upper-cased.
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).FillColor = Color.White
                        If Not IsPlaceholderOrSevenDigits(AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).DisplayText.ToString) Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, 2).DisplayText.ToString, StringDecoder.ReadString(66244), AppStartup.SummarySheet.Cells(l_int_ErrNo1, 2).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                        ' This runs even when the pattern check failed, so C18 always ends trimmed
                        ' and upper-cased.
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).SetValue(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).DisplayText.ToString).ToUpper)
                    Case Is = 18
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.White
                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66313), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 19

                        Dim l_Len_of_Aadhaar As Integer

                        l_Len_of_Aadhaar = Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString))

                        Dim l_Tran_Category As String
                        ' Cells(1, 1) is B2, which was already trimmed and upper-cased earlier in
                        ' this same loop, so the comparisons below see its normalised form.
                        l_Tran_Category = Trim(AppStartup.DataSheet.Cells(1, 1).DisplayText.ToString)

                        AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).FillColor = Color.White
                        ' C20 is examined only when filled. A blank C20 stays white and raises
                        ' nothing.
                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).DisplayText.ToString) <> "" Then

                            ' If C20 is filled while B2 is blank, C20 is painted red but no
                            ' AddErrorListItem entry is added, so this shows only as the cell
                            ' colour.
                            If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).DisplayText.ToString) <> "" And l_Tran_Category = "" Then
                                AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).FillColor = Color.Red

                            ElseIf Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).DisplayText.ToString) <> "" And (l_Tran_Category = StringDecoder.ReadString(65482) Or l_Tran_Category = StringDecoder.ReadString(34445) Or l_Tran_Category = StringDecoder.ReadString(34466) Or l_Tran_Category = StringDecoder.ReadString(34487)) Then
                                ' The first of the four values is the one that row index 1 accepts
                                ' without its pattern check. If B2 holds any of the four, C20 is
                                ' painted red, again without an error-list entry.
                                AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).FillColor = Color.Red

                            ElseIf Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).DisplayText.ToString) <> "" And l_Tran_Category <> "" Then
                                ' Any other filled C20 with a non-blank B2 is passed to
                                ' ValidateCellRow with row index 19 and column index 2.
                                ValidateCellRow(l_int_ErrNo1, 2)
                            End If
                        End If
                        ' C20 is written back trimmed and upper-cased in every branch, including
                        ' when it was blank.
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).SetValue(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, 2).DisplayText.ToString).ToUpper)

                    Case Is = 20

                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) > 25 Then
                        End If
                    Case Is = 21

                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) > 25 Then
                        End If
                    Case Is = 22

                        If Len(Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString)) > 25 Then
                        End If
                    Case Is = 23

                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66390), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        Else
                            HighlightMismatchedCell(l_int_ErrNo1, l_int_ErrRow)
                        End If
                    Case Is = 24

                        If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66419), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                        End If
                    Case Is = 26

                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.White
                        ' B12 (row index 11) is reset again here because this case may paint it
                        ' red below, and the loop already passed that row earlier.
                        AppStartup.DataSheet.Cells(11, l_int_ErrRow).FillColor = Color.White
                        ' The rules for rows 26 and 27 apply only when Bal_year is above 2009. For
                        ' example, "2010" runs the checks, while "2009" leaves both rows white
                        ' with no messages.
                        If CDbl(Bal_year) > 2009 Then

                            ' B27 and B13 (row indices 26 and 12) form a pair in which at least
                            ' one must be filled. The error is attached to B27.
                            If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" And Trim(AppStartup.DataSheet.Cells(12, l_int_ErrRow).DisplayText.ToString) = "" Then
                                AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66444), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            End If
                            ' When B13 is filled, B12 becomes required. It is reported with the
                            ' literal row 12, which matches the index + 1 numbering used
                            ' elsewhere.
                            If Trim(AppStartup.DataSheet.Cells(12, l_int_ErrRow).DisplayText.ToString) <> "" Then
                                If Trim(AppStartup.DataSheet.Cells(11, l_int_ErrRow).DisplayText.ToString) = "" Then
                                    AppStartup.DataSheet.Cells(11, l_int_ErrRow).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(32983), 12, AppStartup.SummarySheet.Cells(11, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66487), AppStartup.SummarySheet.Cells(11, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            End If
                        End If

                    Case Is = 27

                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.White
                        If CDbl(Bal_year) > 2009 Then

                            ' At least one of row 27 and row 13 must be filled. Row 13 must
                            ' also pass IsThreeDigits and is reported as row 14. Both
                            ' messages use the same text.
                            If Trim(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) = "" And Trim(AppStartup.DataSheet.Cells(13, l_int_ErrRow).DisplayText.ToString) = "" Then
                                AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(32983), l_int_ErrNo1 + 1, AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66518), AppStartup.SummarySheet.Cells(l_int_ErrNo1, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            End If
                            ' IsThreeDigits is applied to B14 even when it is blank. Its result
                            ' for empty text therefore decides whether a blank B14 is flagged even
                            ' when B28 satisfies the pair check above.
                            If Not IsThreeDigits(AppStartup.DataSheet.Cells(13, l_int_ErrRow).DisplayText.ToString) Then
                                AppStartup.DataSheet.Cells(13, l_int_ErrRow).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(32983), 14, AppStartup.SummarySheet.Cells(13, l_int_ErrRow).DisplayText.ToString, StringDecoder.ReadString(66518), AppStartup.SummarySheet.Cells(13, l_int_ErrRow).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            End If
                        End If
                    Case Is = 32
                        If Val(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).Value = 0
                        End If
                        ' Whatever the check above left, B33 ends holding
                        ' Val(AppStartup.Threshold). Val reads only a leading number, so a value
                        ' with none writes 0.
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).Value = Val(AppStartup.Threshold)
                    Case Is = 33
                        If Val(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).Value = 0
                        End If
                        ' B34 and B35 are overwritten the same way, from the form's
                        ' _differenceAmount and RunningTotal, so anything typed there is replaced.
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).SetValue(Val(_differenceAmount))
                    Case Is = 34
                        If Val(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).Value = 0
                        End If
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).SetValue(Val(RunningTotal))
                    Case Is = 35
                        If Val(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).Value = 0
                        End If
                        ' The + 1 is applied to AppStartup.TaxRate inside the Val call, and the
                        ' result overwrites B36.
                        AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).SetValue(Val(AppStartup.TaxRate + 1))
                    Case Is = 36
                        If Val(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) <= 0 Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).Value = 0
                        End If
                        ' B37 is written only when it differs numerically from AppStartup.Total.
                        ' For example, a cell showing 100.00 and a Total of 100 both give 100
                        ' through Val, so the cell is left as it is.
                        If Val(AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).DisplayText.ToString) <> Val(AppStartup.Total) Then
                            AppStartup.DataSheet.Cells(l_int_ErrNo1, l_int_ErrRow).SetValue(Val(AppStartup.Total))
                        End If

                    ' Row indices 37 to 50 match cases with no body, so they keep only the white
                    ' reset from the top of the loop.
                    Case Is = 37
                    Case Is = 38
                    Case Is = 39
                    Case Is = 40
                    Case Is = 41
                    Case Is = 42
                    Case Is = 43
                    Case Is = 44
                    Case Is = 45
                    Case Is = 46
                    Case Is = 47
                    Case Is = 48
                    Case Is = 49
                    Case Is = 50
                    Case Is = 51
                End Select
            Next
            ' Completion log entry, reached only when no row threw.
            AppStartup.WriteLog(StringDecoder.ReadString(66545), StringDecoder.ReadString(52074), StringDecoder.ReadString(65426))

        Catch ex As Exception
            ' Any exception shows only its message and ends the method. Rows after the failing one
            ' keep whatever fill they had, and the completion log entry is skipped.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

    End Sub

End Class
