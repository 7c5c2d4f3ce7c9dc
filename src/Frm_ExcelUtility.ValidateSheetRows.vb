' Validates and normalises a fixed block of rows in column B of one named worksheet of the form's
' spreadsheet, for a given assessment year. ValidateSheetRows walks rows 0 to 50. For each row
' that has a rule, it first resets the cell fill to white, then paints the cell red and calls
' AddErrorListItem when the rule fails, so a rerun clears marks left by an earlier pass. Some rows
' also trim and uppercase their text in place, and rows 32 to 36 are overwritten with figures held
' in form fields. Later rows read cells that earlier rows normalised in the same pass, so the row
' order matters, and any exception inside the loop ends the pass with a message box.
Imports Activation
Imports Activation.AppStartup

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes the assessment year as text. It is only converted with CDbl when rows 26 and 27 are
    ''' reached, so a non-numeric year fails there rather than on entry.
    ''' </summary>
    Private Sub ValidateSheetRows(ByVal assessmentYear As String)

        ' The workbook and sheet are stored in form-level fields rather than locals. These lines
        ' sit outside the Try, so a failure to find the named worksheet propagates to the caller
        ' instead of reaching the message box.
        SourceWorkbook = SpreadsheetControl1.Document
        DataSheet = SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))

        Dim lastRow As Integer = DataSheet.GetDataRange.BottomRowIndex

        Dim rowIndex = 0
        ' Cells are addressed zero-based, so columnIndex 1 is column B and rowIndex 0 is
        ' spreadsheet row 1. This is why every error entry reports rowIndex + 1.
        Dim columnIndex = 1

        ' Start-of-pass log entry. The matching end entry is written only when the loop finishes
        ' without an exception.
        WriteLog(StringDecoder.ReadString(65361), StringDecoder.ReadString(52074), StringDecoder.ReadString(65426))

        Try

            ' The range is fixed at 0 to 50 whatever the data range holds. Rows with no Case of
            ' their own, such as 11 to 13 or 37 to 42, are left untouched unless another row's
            ' case reaches them by a fixed index.
            For rowIndex = 0 To 50

                ' Select Case picks the rule by row number. Each case works on its own row in
                ' column B, except where it addresses column C (index 2) or rows 11, 12, 13 and 15
                ' directly.
                Select Case rowIndex

                    Case 0

                        ' Every validated cell is reset to white before its check, so a red mark
                        ' from an earlier run disappears once the value is corrected.
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White

                        ' Row 0 must pass IsUnsignedDecimal. The error entry takes its display
                        ' text and A1 reference from SummarySheet at the same coordinates, not
                        ' from DataSheet.
                        If IsUnsignedDecimal(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString()) = False Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65457), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                        ' The uppercased text is kept in the shared PeriodText field and written
                        ' back. Row 43 later overwrites the same field, so after a full pass
                        ' PeriodText holds row 43's text.
                        PeriodText = DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString.ToUpper
                        DataSheet.Cells(rowIndex, columnIndex).SetValue(PeriodText)

                    Case 1
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White

                        ' A blank cell, or one equal to the decoded sentinel string after trimming
                        ' and uppercasing, skips the check. Only other non-empty text is tested by
                        ' IsPlaceholderOrSevenDigits.
                        If Not (UCase(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) = "" Or UCase(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) = StringDecoder.ReadString(65482)) Then

                            If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) <> "" Then
                                If IsPlaceholderOrSevenDigits(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = False Then
                                    DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65503), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                                End If
                            End If
                        End If

                        ' Normalisation runs whether or not the check failed, so row 1 always ends
                        ' trimmed and uppercased. Row 19 relies on this when it reads this cell
                        ' later in the same pass.
                        Dim trimmedValue As String = Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)
                        DataSheet.Cells(rowIndex, columnIndex).SetValue(trimmedValue.ToUpper)

                    Case 2

                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        ' Length must be 1 to 75 after trimming. A blank value gives 0 and fails,
                        ' a 76-character value fails, and exactly 75 passes.
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) <= 0 Or Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 75 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65528), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 3
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = "" Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65577), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 4
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        ' Row 4 needs non-blank text of at most 25 characters. Rows 5 to 8 keep
                        ' only the 25-character limit, so a blank value is accepted there.
                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = "" Or Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 25 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65626), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 5
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        ' Blank passes here. Only trimmed text longer than 25 characters, for
                        ' example 26 characters, is marked.
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 25 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65687), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 6
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 25 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65758), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 7
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 25 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65815), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 8
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 25 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(66606), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 9
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        ' A blank row 9 is reported directly. A filled one is handed to
                        ' HighlightMismatchedCell instead of being reported here.
                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = "" Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65862), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        Else
                            HighlightMismatchedCell(rowIndex, columnIndex)
                        End If

                    Case 10
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = "" Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65889), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 14
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = "" Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(65912), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 15
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        ' Len of the trimmed text being at most 0 is the same test as a blank
                        ' cell, so rows 15 to 17 simply require text.
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) <= 0 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString, StringDecoder.ReadString(65989), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                        ' The comparison trims and uppercases the text, so any casing of the first
                        ' decoded value is replaced by a second decoded value. Any other text is
                        ' left as typed.
                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString.ToUpper) = StringDecoder.ReadString(29881) Then
                            DataSheet.Cells(rowIndex, columnIndex).SetValue(StringDecoder.ReadString(49354))
                        End If

                    Case 16
                        ' Column B is validated, and column C is also recoloured and
                        ' normalised in this case.
                        DataSheet.Cells(rowIndex, 2).FillColor = Color.White
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White

                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) <= 0 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString, StringDecoder.ReadString(66044), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                        ' Column C is trimmed and uppercased here without a check of its own in
                        ' this row.
                        DataSheet.Cells(rowIndex, 2).SetValue(Trim(DataSheet.Cells(rowIndex, 2).DisplayText.ToString).ToUpper)

                    Case 17
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) <= 0 Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString, StringDecoder.ReadString(66151), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If


                        ' Column C of row 17 is passed to IsPlaceholderOrSevenDigits even when
                        ' blank, unlike row 1, so whether an empty cell is accepted rests on that
                        ' function. Its fill is set to white only on success, after the check
                        ' rather than before.
                        If IsPlaceholderOrSevenDigits(DataSheet.Cells(rowIndex, 2).DisplayText.ToString) = False Then
                            DataSheet.Cells(rowIndex, 2).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, 2).DisplayText.ToString, StringDecoder.ReadString(66244), SummarySheet.Cells(rowIndex, 2).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        Else
                            DataSheet.Cells(rowIndex, 2).FillColor = Color.White
                        End If

                    Case 18

                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White

                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = "" Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString, StringDecoder.ReadString(66313), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                        End If

                    Case 19


                        Dim valueLength As Integer = Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString))
                        ' Reads row 1, column B, which case 1 has already trimmed and uppercased
                        ' earlier in this pass, so the comparisons below see the normalised text.
                        Dim firstCellText = Trim(DataSheet.Cells(1, 1).DisplayText.ToString)

                        DataSheet.Cells(rowIndex, 2).FillColor = Color.White
                        ' ValidateCellRow runs only when both row 19 column C and row 1 column B
                        ' hold text.
                        If Trim(DataSheet.Cells(rowIndex, 2).DisplayText.ToString) <> "" And firstCellText <> "" Then
                            ValidateCellRow(rowIndex, 2)
                        End If

                        ' Column C is forced red when row 1 is blank or equals one of four decoded
                        ' values. This runs after ValidateCellRow, so it overrides any colour that
                        ' call set, and no error list entry is added on these paths.
                        If Trim(DataSheet.Cells(rowIndex, 2).DisplayText.ToString) <> "" Then

                            If Trim(DataSheet.Cells(rowIndex, 2).DisplayText.ToString) <> "" And firstCellText = "" Then
                                DataSheet.Cells(rowIndex, 2).FillColor = Color.Red
                            ElseIf Trim(DataSheet.Cells(rowIndex, 2).DisplayText.ToString) <> "" And (firstCellText = StringDecoder.ReadString(65482) Or firstCellText = StringDecoder.ReadString(34445) Or firstCellText = StringDecoder.ReadString(34466) Or firstCellText = StringDecoder.ReadString(34487)) Then
                                DataSheet.Cells(rowIndex, 2).FillColor = Color.Red
                            ElseIf Trim(DataSheet.Cells(rowIndex, 2).DisplayText.ToString) <> "" And firstCellText <> "" Then

                            End If
                        End If

                        ' Column C is normalised only after all checks, so the checks above saw
                        ' the text as typed.
                        DataSheet.Cells(rowIndex, 2).SetValue(Trim(DataSheet.Cells(rowIndex, 2).DisplayText.ToString).ToUpper)
                    Case 20
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 25 Then
                        End If

                    Case 21
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 25 Then
                        End If

                    Case 22
                        If Len(Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString)) > 25 Then
                        End If

                    Case 23
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = "" Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString, StringDecoder.ReadString(66390), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        Else
                            HighlightMismatchedCell(rowIndex, columnIndex)
                        End If

                    Case 24
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = "" Then
                            DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                            AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString, StringDecoder.ReadString(66419), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                        End If

                    Case 26
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        ' Row 11 is reset together with row 26 because this case may mark it
                        ' below.
                        DataSheet.Cells(11, columnIndex).FillColor = Color.White

                        ' The checks apply only to years above 2009. "2010" gives 2010 and runs
                        ' them, while "2009" skips them and leaves both cells white. CDbl throws
                        ' on text that is not a number, which ends the whole loop through the
                        ' Catch.
                        If CDbl(assessmentYear) > 2009 Then
                            ' Row 26 fails only when both it and row 12 are blank, so text in
                            ' either cell satisfies it.
                            If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString()) = "" And Trim(DataSheet.Cells(12, columnIndex).DisplayText.ToString()) = "" Then
                                DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(66444), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                            End If

                            ' When row 12 has text, row 11 becomes required. The entry reports 12,
                            ' the one-based number of zero-based row 11.
                            If Trim(DataSheet.Cells(12, columnIndex).DisplayText.ToString()) <> "" Then
                                If Trim(DataSheet.Cells(11, columnIndex).DisplayText.ToString()) = "" Then
                                    DataSheet.Cells(11, columnIndex).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(32983), 12, SummarySheet.Cells(11, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(66487), SummarySheet.Cells(11, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                                End If
                            End If
                        End If

                    Case 27
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White
                        DataSheet.Cells(13, columnIndex).FillColor = Color.White

                        If CDbl(assessmentYear) > 2009 Then
                            ' Row 27 fails only when both it and row 13 are blank, mirroring the
                            ' pairing of rows 26 and 12.
                            If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString()) = "" And Trim(DataSheet.Cells(13, columnIndex).DisplayText.ToString()) = "" Then
                                DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(66518), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                            End If

                            ' Row 13 is checked with IsThreeDigits whenever the year passes, even
                            ' when row 13 is blank. The entry reports 14, the one-based number of
                            ' that row.
                            If IsThreeDigits(DataSheet.Cells(13, columnIndex).DisplayText.ToString()) = False Then
                                DataSheet.Cells(13, columnIndex).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(32983), 14, SummarySheet.Cells(13, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(66518), SummarySheet.Cells(13, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                            End If
                        End If


                    Case 32


                        If Val(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) <= 0 Then
                            DataSheet.Cells(rowIndex, columnIndex).Value = 0
                        End If


                        ' Row 32 ends holding Val of the Threshold field. Val reads leading digits
                        ' and gives 0 for text that does not start with a number, for example
                        ' "12abc" gives 12 and "abc" gives 0.
                        DataSheet.Cells(rowIndex, columnIndex).Value = Val(Threshold)


                    Case 33
                        If Val(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) <= 0 Then
                            DataSheet.Cells(rowIndex, columnIndex).Value = 0
                        End If

                        ' Rows 33 to 35 follow the same pattern, ending with Val of
                        ' _differenceAmount, RunningTotal and TaxRate respectively.
                        DataSheet.Cells(rowIndex, columnIndex).SetValue(Val(_differenceAmount))


                    Case 34

                        If Val(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) <= 0 Then
                            DataSheet.Cells(rowIndex, columnIndex).Value = 0
                        End If

                        DataSheet.Cells(rowIndex, columnIndex).SetValue(Val(RunningTotal))

                    Case 35

                        If Val(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) <= 0 Then
                            DataSheet.Cells(rowIndex, columnIndex).Value = 0
                        End If

                        DataSheet.Cells(rowIndex, columnIndex).SetValue(Val(TaxRate))

                    Case 36

                        If Val(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) <= 0 Then
                            DataSheet.Cells(rowIndex, columnIndex).Value = 0
                        End If

                        ' Row 36 is rewritten only when its numeric value differs from Val(Total).
                        ' For example, a cell showing 100 with Total at "100" is left as is, while
                        ' a cell showing 90 is replaced by 100.
                        If Val(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString) = Val(Total) Then

                        Else
                            DataSheet.Cells(rowIndex, columnIndex).SetValue(Val(Total))
                        End If

                    Case 43
                        ' Row 43 gets the same uppercase normalisation as row 0 and replaces the
                        ' PeriodText value stored there.
                        PeriodText = DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString.ToUpper
                        DataSheet.Cells(rowIndex, columnIndex).SetValue(PeriodText)
                    Case 49
                        DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.White

                        ' Row 49 is required only when the type code derived from row 15, column B
                        ' equals one of two decoded values and CheckBookEntryForAIN(13) returns
                        ' True. Otherwise the cell is only reset to white.
                        If GetDeductorTypeCode(Trim(DataSheet.Cells(15, columnIndex).DisplayText.ToString)) = StringDecoder.ReadString(34644) Or GetDeductorTypeCode(Trim(DataSheet.Cells(15, columnIndex).DisplayText.ToString)) = StringDecoder.ReadString(34677) Then
                            If CheckBookEntryForAIN(13) = True Then
                                If Trim(DataSheet.Cells(rowIndex, columnIndex).DisplayText.ToString()) = "" Then
                                    DataSheet.Cells(rowIndex, columnIndex).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(32983), rowIndex + 1, SummarySheet.Cells(rowIndex, columnIndex).DisplayText.ToString(), StringDecoder.ReadString(66651), SummarySheet.Cells(rowIndex, columnIndex).GetReferenceA1.ToString(), StringDecoder.ReadString(21330))
                                End If
                            End If
                        End If

                End Select

            Next

            ' End-of-pass log entry, reached only when every row from 0 to 50 completed.
            WriteLog(StringDecoder.ReadString(66545), StringDecoder.ReadString(52074), StringDecoder.ReadString(65426))
        Catch ex As Exception
            ' The exception message is shown and the method returns normally. Rows after the
            ' failing one keep whatever colour and text they had, and the end log entry is not
            ' written.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

    End Sub

End Class
