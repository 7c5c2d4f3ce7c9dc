' Validates and normalises the report worksheet of the workbook shown in SpreadsheetControl1, row
' by row, starting at row index 3. A first pass counts the contiguous data rows and stores that
' count in AppStartup.TaxRate, where it also serves as the upper limit for column 0 values. A
' second pass walks columns 0 to 29 of each row: it fills blank cells with a default decoded
' value, clears one particular fill colour, hands amount, date, length and row checks to helper
' methods, and reports failures through AddErrorListItem. It also keeps RunningTotal and RowCount
' in form-level fields, raises the AppStartup.IsUploading and IsCancelled flags from column 29,
' and logs the start, the end and any exception.
Imports DevExpress
Imports DevExpress.Spreadsheet
Imports DevExpress.Office

Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Menu
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Forms
Imports DevExpress.XtraSpreadsheet.Localization

Imports MySql.Data.MySqlClient
Imports MySql.Data

Imports DevExpress.Utils
Imports WatiN.Core
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    Private Sub ProcessReportSheet()

        Try


            Dim TotalRows As Double
            Dim RowNo, ColNo As Double
            Dim Rng As DevExpress.Spreadsheet.Range
            Dim MaxColHeading As Integer
            Dim DescVal As String
            Dim LastRowNo As Integer
            ' RunningTotal and RowCount are form fields, so they are reset on every call. Column 7
            ' adds to RunningTotal, and each row that finishes all 30 columns adds one to
            ' RowCount.
            RunningTotal = 0
            RowCount = 0
            ' AppStartup now holds the control's current document and sheet, so the helper methods
            ' called below read and write the same worksheet through AppStartup.ReportSheet.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(29510))
            ' BottomRowIndex is zero-based. The loops start at index 3, the fourth visible row,
            ' which is why user-facing row numbers are passed as RowNo + 1.
            Rng = AppStartup.ReportSheet.GetDataRange
            TotalRows = Rng.BottomRowIndex




            MaxColHeading = 0


            AppStartup.WriteLog(StringDecoder.ReadString(33236), StringDecoder.ReadString(33236), StringDecoder.ReadString(33236))


            ' The first pass counts consecutive rows until one has blank columns 0, 2 and 3. For
            ' example, if rows 3 to 7 hold data and row 8 is blank in those columns, MaxColHeading
            ' ends at 5.
            For RowNo = 3 To TotalRows

                If Trim(AppStartup.ReportSheet.Cells(RowNo, 0).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(RowNo, 2).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(RowNo, 3).DisplayText.ToString) = "" Then Exit For


                MaxColHeading = MaxColHeading + 1
            Next
            ' The count is also the largest value allowed in column 0 later. With 5 data rows, a
            ' column 0 value of 6 is rejected.
            AppStartup.TaxRate = MaxColHeading

            LastRowNo = Rng.BottomRowIndex

            For RowNo = 3 To LastRowNo

                ' The marker is tested on the current row, so the pass ends at the marker row and
                ' every row before it is processed.
                If Trim(AppStartup.ReportSheet.Cells(RowNo, 1).DisplayText.ToString) = StringDecoder.ReadString(51556) Then Exit For

                If Trim(AppStartup.ReportSheet.Cells(RowNo, 0).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(RowNo, 1).DisplayText.ToString) = "" Then Exit For


                ' A blank column 0 ends the second pass even when column 1 has text, so data rows
                ' must be contiguous from index 3.
                If Trim(AppStartup.ReportSheet.Cells(RowNo, 0).DisplayText.ToString) = "" Then Exit For


                ' The progress text combines the last data-range row index with the number of rows
                ' completed so far.
                AppStartup.ShowWaitMessage(StringDecoder.ReadString(51579) & LastRowNo & StringDecoder.ReadString(35228) & RowCount)

                ' Column 29 is read once per row, before the cell loop. The comparisons use
                ' trimmed, upper-cased text, so letter case and surrounding spaces do not matter.
                DescVal = AppStartup.ReportSheet.Cells(RowNo, 29).DisplayText.ToString

                ' These two flags are only ever set to True here and never reset. Once any row
                ' matches, they stay True for the rest of this run.
                If AppStartup.IsUploading = False Then

                    If UCase(Trim(DescVal)) = UCase(StringDecoder.ReadString(28448)) Then AppStartup.IsUploading = True

                End If
                If AppStartup.IsCancelled = False Then


                    If UCase(Trim(DescVal)) = UCase(StringDecoder.ReadString(28087)) Then AppStartup.IsCancelled = True

                End If



                ' The inner loop visits columns 0 to 29 inclusive. Columns without a Case (24 to
                ' 28) get only the fill-colour reset below.
                ColNo = 0
                Do

                    ' A cell filled with the known colour named by the decoded string is turned
                    ' white first. That colour therefore does not persist unless a check further
                    ' down sets it again.
                    Dim CellColor As Color = AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor
                    Dim c As KnownColor = CellColor.ToKnownColor
                    If c.ToString.ToUpper = StringDecoder.ReadString(34634) Then
                        AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor = Color.White
                    End If


                    Select Case ColNo

                        Case 0
                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString

                            ' Val returns 0 for text that does not start with a number, so such
                            ' text passes this limit check. Exit Sub stops the whole pass, so
                            ' later cells and rows are left unchecked and the completion log is
                            ' not written.
                            If Val(_cellText) > MaxColHeading Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor = Color.Red
                                AddErrorListItem(StringDecoder.ReadString(29510), RowNo + 1, AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString, StringDecoder.ReadString(51622), AppStartup.ReportSheet.Cells(RowNo, ColNo).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                                Exit Sub
                            End If


                            ' A blank column 0 is reported with the same message and location
                            ' format as an out-of-range value, and it also ends the pass.
                            If _cellText = "" Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor = Color.Red

                                AddErrorListItem(StringDecoder.ReadString(29510), RowNo + 1, AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString, StringDecoder.ReadString(51622), AppStartup.ReportSheet.Cells(RowNo, ColNo).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                Exit Sub
                            End If

                        ' Columns 1 to 6 share one rule: a blank cell first receives the default
                        ' value, and then CheckAmountroundoff checks that column of the row.
                        Case 1, 2, 3, 4, 5, 6
                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString
                            If ColNo = 1 Then

                                If _cellText = "" Then

                                    AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                                End If

                                CheckAmountroundoff(RowNo, ColNo)

                            ElseIf ColNo = 2 Then
                                If _cellText = "" Then

                                    AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                                End If
                                CheckAmountroundoff(RowNo, ColNo)
                            ElseIf ColNo = 3 Then
                                If _cellText = "" Then
                                    AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))

                                End If
                                CheckAmountroundoff(RowNo, ColNo)
                            ElseIf ColNo = 4 Then
                                If _cellText = "" Then
                                    AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))

                                End If

                                CheckAmountroundoff(RowNo, ColNo)
                            ElseIf ColNo = 5 Then
                                If _cellText = "" Then
                                    AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))

                                End If
                                CheckAmountroundoff(RowNo, ColNo)

                            ElseIf ColNo = 6 Then
                                If _cellText = "" Then
                                    AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                                End If


                                CheckAmountroundoff(RowNo, ColNo)
                            End If

                        ' Order matters here. The challan amount is checked, then WriteRowTotal
                        ' runs, and only then is the resulting display text added to RunningTotal.
                        Case 7 ''challan total amount, here adding the challan amount

                            CheckAmountChallan(RowNo, ColNo)
                            WriteRowTotal(RowNo, ColNo)

                            ' Val stops at the first character it cannot parse, so the current
                            ' culture's group separator is removed first. With a comma separator,
                            ' "1,250.00" would give 1 unstripped but gives 1250 once stripped.
                            RunningTotal = RunningTotal + Val(Replace(AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator, ""))
                            _cellText = TextHelper.ToText(AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText)


                            ' A blank or zero amount is replaced with the default value only after
                            ' it has been added. Either way it adds nothing to RunningTotal.
                            If _cellText = "" Or Val(_cellText) = 0 Then

                                AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))

                            End If


                        Case 8 ' condition (BCSY)



                        Case 9

                            ' Column 9 is required only when column 10 holds a specific decoded
                            ' value and AppStartup.VersionText is at or above a decoded threshold.
                            ' In every other case, a filled column 9 only goes through the length
                            ' highlight check.
                            If Trim(AppStartup.ReportSheet.Cells(RowNo, 10).DisplayText.ToString) = StringDecoder.ReadString(958) Then

                                If Trim(AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString) = "" Then
                                    If AppStartup.VersionText >= StringDecoder.ReadString(51673) Then
                                        AddErrorListItem(StringDecoder.ReadString(29510), RowNo + 1, AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString, StringDecoder.ReadString(51692), AppStartup.ReportSheet.Cells(RowNo, ColNo).GetReferenceA1.ToString, StringDecoder.ReadString(21330))
                                    End If
                                Else
                                    HighlightCellIfLong(RowNo, ColNo)
                                End If


                            Else

                                HighlightCellIfLong(RowNo, ColNo)

                            End If

                        Case 10

                            ' MarkFutureDate runs before CheckDate on the same column 10 cell.
                            MarkFutureDate(RowNo, ColNo)

                            CheckDate(RowNo, ColNo)

                        Case 11

                            ValidateCell(RowNo, ColNo)

                        Case 12, 13

                            ' Columns 12 and 13 repeat the colour reset and then branch on the
                            ' column. Column 12 has no checks of its own, while column 13 calls
                            ' ValidateRow when the column 7 amount is positive.
                            CellColor = AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor
                            c = CellColor.ToKnownColor

                            If c.ToString.ToUpper = StringDecoder.ReadString(34634) Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor = Color.White
                            End If


                            Select Case ColNo

                                Case 12

                                Case 13
                                    _cellText = TextHelper.ToText(AppStartup.ReportSheet.Cells(RowNo, 7).DisplayText)


                                    If Val(_cellText) > 0 Then
                                        ValidateRow(RowNo, ColNo)
                                    End If

                                Case Else


                                    If Trim(AppStartup.ReportSheet.Cells(RowNo, 12).DisplayText.ToString) <> StringDecoder.ReadString(958) Then


                                        If Trim(AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString) = "" Then

                                        Else

                                            If AppStartup.VersionText >= 2011 Then

                                                AppStartup.ReportSheet.Cells(RowNo, 14).FillColor = Color.Red
                                                AddErrorListItem(StringDecoder.ReadString(29510), RowNo + 1, AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString, StringDecoder.ReadString(51725), AppStartup.ReportSheet.Cells(RowNo, 14).GetReferenceA1.ToString, StringDecoder.ReadString(21330))

                                            End If


                                        End If

                                    End If


                            End Select
                            ' This column 7 check runs for both columns 12 and 13, in addition to
                            ' the column 13 call inside the inner Select.
                            _cellText = TextHelper.ToText(AppStartup.ReportSheet.Cells(RowNo, 7).DisplayText)

                            If Val(_cellText) > 0 Then
                                ValidateRow(RowNo, ColNo)
                            End If

                        Case 15

                            ' Column 15 is tested on its Value rather than its display text. Its
                            ' default is a different decoded value from the one the other columns
                            ' use.
                            If TextHelper.ToText(AppStartup.ReportSheet.Cells(RowNo, 15).Value) = "" Then

                                AppStartup.ReportSheet.Cells(RowNo, 15).Value = StringDecoder.ReadString(42596)
                            End If

                        Case 16

                            If (AppStartup.VersionText > 2012) And (Val(RowNo - 3) = (LastRowNo - 3)) Then

                            End If

                        Case 17

                            ' Columns 17 to 20 only receive the default value when blank. No other
                            ' check is made on them here.
                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString
                            If _cellText = "" Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                            End If


                        Case 18

                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString

                            If _cellText = "" Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                            End If


                        Case 19
                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString


                            If _cellText = "" Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                            End If

                        Case 20

                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString
                            If _cellText = "" Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                            End If


                        Case 21

                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString
                            If _cellText = "" Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                            End If



                            ' Column 21 is defaulted and then always overwritten. When VersionText
                            ' is strictly between 2011 and 2013, it becomes column 5 plus column 6
                            ' (for example, 100 and 18 give 118). Otherwise it is column 5 alone.
                            If AppStartup.VersionText > 2011 And AppStartup.VersionText < 2013 Then

                                AppStartup.ReportSheet.Cells(RowNo, ColNo).Value = Val(AppStartup.ReportSheet.Cells(RowNo, 5).DisplayText) + Val(AppStartup.ReportSheet.Cells(RowNo, 6).DisplayText)

                            Else

                                AppStartup.ReportSheet.Cells(RowNo, ColNo).Value = Val(AppStartup.ReportSheet.Cells(RowNo, 5).DisplayText)


                            End If


                        Case 22

                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString

                            If _cellText = "" Then

                                AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                            End If

                            ' Column 22 is set to white unconditionally, whatever its colour, so
                            ' HighlightOverflowCell alone decides whether it ends up highlighted.
                            AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor = Color.White

                            HighlightOverflowCell(RowNo, ColNo)

                        Case 23


                            _cellText = AppStartup.ReportSheet.Cells(RowNo, ColNo).DisplayText.ToString

                            If _cellText = "" Then

                                AppStartup.ReportSheet.Cells(RowNo, ColNo).SetValue(StringDecoder.ReadString(1013))
                            End If

                            ' Column 23 only loses the one specific colour before
                            ' HighlightOverflowCell runs, so other fill colours already on the
                            ' cell remain.
                            CellColor = AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor
                            c = CellColor.ToKnownColor
                            If c.ToString.ToUpper = StringDecoder.ReadString(34634) Then
                                AppStartup.ReportSheet.Cells(RowNo, ColNo).FillColor = Color.White
                            End If


                            HighlightOverflowCell(RowNo, ColNo)



                        Case 29

                            Dim ChallanType As String
                            Dim rowRange As String


                            ' Column 47 holds the challan type. Together with the column 29
                            ' description, it chooses which span of this row is coloured.
                            ChallanType = AppStartup.ReportSheet.Cells(RowNo, 47).DisplayText

                            DescVal = AppStartup.ReportSheet.Cells(RowNo, 29).DisplayText.ToString

                            ' The A1 range text is built from decoded column letters around RowNo
                            ' + 1, the one-based sheet row. It always covers a single row.
                            rowRange = (StringDecoder.ReadString(34644) & RowNo + 1 & StringDecoder.ReadString(50084) & RowNo + 1)


                            ' An uploading description colours the row yellow. Which span is
                            ' coloured depends on the column 47 value, and the second branch
                            ' rebuilds rowRange with different decoded bounds. A cancelled
                            ' description colours the default span light green. Any other
                            ' description leaves the row's colour unchanged.
                            If DescVal.Trim.ToUpper = StringDecoder.ReadString(28448).ToUpper And ChallanType = StringDecoder.ReadString(29815) Then
                                AppStartup.ReportSheet.Range(rowRange).FillColor = Color.Yellow

                            ElseIf DescVal.Trim.ToUpper = StringDecoder.ReadString(28448).ToUpper And ChallanType = StringDecoder.ReadString(29797) Then
                                rowRange = StringDecoder.ReadString(29815) & RowNo + 1 & StringDecoder.ReadString(36612) & RowNo + 1

                                AppStartup.ReportSheet.Range(rowRange).FillColor = Color.Yellow

                            ElseIf DescVal.Trim.ToUpper = StringDecoder.ReadString(28087).ToUpper Then

                                AppStartup.ReportSheet.Range(rowRange).FillColor = Color.LightGreen

                            End If


                    End Select

                    ColNo = ColNo + 1

                Loop Until ColNo > 29


                ' RowCount counts only rows that reached the end of the column loop. It is
                ' incremented after column 29, so an Exit Sub partway through a row leaves that
                ' row uncounted.
                RowCount = RowCount + 1

            Next


            ' The completion entry is logged only when the row loop ends normally, not after an
            ' Exit Sub or an exception.
            AppStartup.WriteLog(StringDecoder.ReadString(51786), StringDecoder.ReadString(51845), StringDecoder.ReadString(51864))


        Catch ex As Exception
            ' On an exception, the wait message is closed and the error is logged with the form
            ' name. The exception is not rethrown, so the caller returns normally with the sheet
            ' partly processed.
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(51893))
        End Try

    End Sub

End Class
