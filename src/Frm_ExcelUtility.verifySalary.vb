' Checks and normalizes the data rows of one worksheet in the spreadsheet control, starting at row
' index 2 and stopping at the first row whose columns 0 and 3 are both blank. For each row whose
' column 27 text equals one particular type value, each of columns 0 to 27 is checked in turn. A
' bad cell is filled red and reported through AddErrorListItem, and some cells are overwritten
' with reformatted or computed values. State is shared through AppStartup (ArchiveSheet, Total,
' HasErrors) and the form field _addedRowCount. The steps run between a wait message and start and
' end log entries, and any exception is shown in a message box.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' AppStartup.DataSheet and the named worksheet are read before the Try block, so a failure
    ''' there goes to the caller instead of the message box.
    ''' </summary>
    Sub verifySalary()
        ' Both loop counters are Doubles; they step by whole numbers and are converted implicitly
        ' wherever they are used as cell indexes.
        Dim i As Double
        Dim j As Double
        Dim BasicPay As Double = 0
        Dim totPayment As Double = 0

        ' Resetting the counter makes the progress message count only the rows handled in this
        ' call.
        _addedRowCount = 0

        ' This is outside the Try block. A cell shorter than four characters gives its whole text.
        AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
        AppStartup.ArchiveSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29700))

        ' For example, a data range whose bottom row index is 50 gives lastRow 49, so the loop
        ' runs from 2 to 51, one row past the range; the blank-row exit then ends it.
        Dim lastRow As Integer = AppStartup.ArchiveSheet.GetDataRange.BottomRowIndex - 1


        Try

            AppStartup.WriteLog(StringDecoder.ReadString(69465), StringDecoder.ReadString(51845), StringDecoder.ReadString(69528))
            AppStartup.ShowWaitMessage("")

            ' Indexes are zero-based, so index 2 is the third sheet row; errors are reported with
            ' i + 1 as the one-based row number.
            For i = 2 To lastRow + 2

                ' The loop stops only when both columns are blank; a row with just one of them
                ' empty is still processed.
                If Trim(AppStartup.ArchiveSheet.Cells(i, 0).DisplayText.ToString) = "" And Trim(AppStartup.ArchiveSheet.Cells(i, 3).DisplayText.ToString) = "" Then Exit For

                ' Total is only assigned while it is zero; starting from zero, the pass at i = 2
                ' writes 0, the next pass writes 1, and later passes leave it alone.
                If AppStartup.Total = 0 Then
                    AppStartup.Total = i - 2
                End If

                Dim xCrntPartyType = AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToString

                AppStartup.ShowWaitMessage(StringDecoder.ReadString(36902) & lastRow & StringDecoder.ReadString(35228) & _addedRowCount)

                ' HasErrors latches: once either trimmed, case-insensitive type value is seen,
                ' later rows do not clear it.
                If AppStartup.HasErrors = False Then
                    If UCase(Trim(xCrntPartyType)) = UCase(StringDecoder.ReadString(28199)) Or UCase(Trim(xCrntPartyType)) = UCase(StringDecoder.ReadString(28087)) Then
                        AppStartup.HasErrors = True
                    End If
                End If

                For j = 0 To 27

                    ' This comparison is exact (case-sensitive and untrimmed), unlike the
                    ' HasErrors test above, so rows of any other type get no checks or colouring.
                    If xCrntPartyType = StringDecoder.ReadString(28087) Then

                        Select Case j

                            Case 0

                                ' Only column 0 is reset to white before it is checked, so an old
                                ' red mark here clears once the cell has a value; other columns
                                ' keep earlier fills.
                                AppStartup.ArchiveSheet.Cells(i, j).FillColor = Color.White


                                If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText) = "" Then
                                    AppStartup.ArchiveSheet.Cells(i, j).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(29700), i + 1, AppStartup.ArchiveSheet.Cells(i, j).DisplayText.ToString, StringDecoder.ReadString(69557), AppStartup.ArchiveSheet.Cells(i, j).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                End If

                            Case 1

                                ' The check runs on the upper-cased text. CheckHigherRatePan runs
                                ' whether or not this check passes.
                                If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText))) Then
                                    AppStartup.ArchiveSheet.Cells(i, j).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(29700), i + 1, AppStartup.ArchiveSheet.Cells(i, j).DisplayText.ToString, StringDecoder.ReadString(68722), AppStartup.ArchiveSheet.Cells(i, j).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                End If

                                CheckHigherRatePan(i, j)

                            Case 2

                                ' Empty cells are left as they are; any other value is rewritten
                                ' by FormatAmountToWidth with width 10.
                                If Len(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText)) > 0 Then
                                    AppStartup.ArchiveSheet.Cells(i, j).SetValue(AppStartup.FormatAmountToWidth(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText), 10))
                                End If

                            Case 3

                                ' Column 3 is always rewritten, even when it is empty.
                                AppStartup.ArchiveSheet.Cells(i, j).SetValue(xplaceName(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText)))

                            Case 4

                                ' Column 4 must exactly equal one of four allowed values; an empty
                                ' cell and a disallowed value get the same message.
                                If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText) = "" Then
                                    AppStartup.ArchiveSheet.Cells(i, j).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(29700), i + 1, AppStartup.ArchiveSheet.Cells(i, j).DisplayText.ToString, StringDecoder.ReadString(69614), AppStartup.ArchiveSheet.Cells(i, j).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                ElseIf Not (TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText) = StringDecoder.ReadString(69665) Or TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText) = StringDecoder.ReadString(34677) Or TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText) = StringDecoder.ReadString(29881) Or TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText) = StringDecoder.ReadString(34823)) Then
                                    AppStartup.ArchiveSheet.Cells(i, j).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(29700), i + 1, AppStartup.ArchiveSheet.Cells(i, j).DisplayText.ToString, StringDecoder.ReadString(69614), AppStartup.ArchiveSheet.Cells(i, j).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                End If

                            ' Both columns are required and must pass IsValidDate.
                            Case 5, 6

                                If TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText) = "" Then
                                    AppStartup.ArchiveSheet.Cells(i, j).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(29700), i + 1, AppStartup.ArchiveSheet.Cells(i, j).DisplayText.ToString, StringDecoder.ReadString(69668), AppStartup.ArchiveSheet.Cells(i, j).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                ElseIf Not IsValidDate(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText)) Then
                                    AppStartup.ArchiveSheet.Cells(i, j).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(29700), i + 1, AppStartup.ArchiveSheet.Cells(i, j).DisplayText.ToString, StringDecoder.ReadString(69668), AppStartup.ArchiveSheet.Cells(i, j).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                End If

                            Case 7, 8, 9

                                CheckAmountSalary(i, j)

                            Case 10

                                ' CheckAmount sees the cell's old text, because CalculateTotal
                                ' overwrites the cell only afterwards.
                                CheckAmount(i, j)

                                AppStartup.ArchiveSheet.Cells(i, j).SetValue(CalculateTotal(i, j, StringDecoder.ReadString(74294)))

                            Case 11

                                CheckAmount(i, j)

                                AppStartup.ArchiveSheet.Cells(i, j).SetValue(CalculateSubstract(i, j, StringDecoder.ReadString(74301)))

                            ' Column 12 gets no check.
                            Case 12


                            Case 13

                                CheckAmountSalary(i, j)

                                AppStartup.ArchiveSheet.Cells(i, j).SetValue(CalculateTotal(i, j, StringDecoder.ReadString(74310)))

                            Case 14

                                CheckAmountSalary(i, j)

                                ' Val reads only the leading numeric part, so text with thousands
                                ' separators counts as its first digits; the error here uses a
                                ' different sheet-name string from the other errors.
                                If Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, j).DisplayText)) > 100000 Then
                                    AppStartup.ArchiveSheet.Cells(i, j).FillColor = Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(29630), i + 1, AppStartup.ArchiveSheet.Cells(i, j).DisplayText.ToString, StringDecoder.ReadString(70108), AppStartup.ArchiveSheet.Cells(i, j).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                End If


                            Case 15, 16

                                CheckAmountSalary(i, j)

                            Case 17

                                CheckAmountSalary(i, j)

                                AppStartup.ArchiveSheet.Cells(i, j).SetValue(CalculateTotal(i, j, StringDecoder.ReadString(74321)))

                            Case 18

                                CheckAmountSalary(i, j)

                                AppStartup.ArchiveSheet.Cells(i, j).SetValue(CalculateSubstract(i, j, StringDecoder.ReadString(74338)))

                            Case 19, 20, 21, 22

                                CheckAmountSalary(i, j)


                            Case 23

                                CheckAmountSalary(i, j)

                                ' Both values are cleared so that nothing from a previous row
                                ' carries over.
                                BasicPay = 0 : totPayment = 0

                                BasicPay = CalculateTotal(i, j, StringDecoder.ReadString(74349))
                                ' Column 22 has already been visited earlier in this row's column
                                ' loop, so its displayed text at this point is used.
                                totPayment = Val(TextHelper.ToText(AppStartup.ArchiveSheet.Cells(i, 22).DisplayText))

                                ' For example, a CalculateTotal result of 50000 with column 22
                                ' showing 12000 stores 38000.
                                AppStartup.ArchiveSheet.Cells(i, j).SetValue(BasicPay - totPayment)

                            Case 24
                                CheckAmountSalary(i, j)


                            Case 25

                                CheckAmountSalary(i, j)
                                AppStartup.ArchiveSheet.Cells(i, j).SetValue(CalculateSubstract(i, j, StringDecoder.ReadString(74366)))

                            Case 26

                                CheckAmountSalary(i, j)

                            Case 27

                                xCrntPartyType = AppStartup.ArchiveSheet.Cells(i, 27).DisplayText.ToString

                                ' Both ends of the range use the one-based row number, so the fill
                                ' covers part of this single row.
                                Dim RangeCountry As String = StringDecoder.ReadString(34644) & i + 1 & StringDecoder.ReadString(48827) & i + 1

                                ' The fill colour is chosen by the trimmed, upper-cased type
                                ' value: yellow for one value and light green for the other.
                                If xCrntPartyType.Trim.ToUpper = StringDecoder.ReadString(28199).ToUpper Then
                                    AppStartup.ArchiveSheet.Range(RangeCountry).FillColor = System.Drawing.Color.Yellow
                                ElseIf xCrntPartyType.Trim.ToUpper = StringDecoder.ReadString(28087).ToUpper Then
                                    AppStartup.ArchiveSheet.Range(RangeCountry).FillColor = System.Drawing.Color.LightGreen
                                End If

                            Case Else

                        End Select

                    End If

                Next

                ' Every row that passes the blank-row test is counted, whether or not its columns
                ' were checked.
                _addedRowCount = _addedRowCount + 1

            Next

            ' The wait message is closed before the end-of-run log entry is written.
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(StringDecoder.ReadString(72902), StringDecoder.ReadString(51845), StringDecoder.ReadString(74377))

        Catch ex As Exception
            ' On an error the wait message is closed so it does not stay open. Rows after the
            ' failure are not processed, and cells already changed keep their new values and
            ' fills.
            AppStartup.CloseWaitMessage()

            MsgBox(ex.Message.ToString)

        End Try

    End Sub

End Class
