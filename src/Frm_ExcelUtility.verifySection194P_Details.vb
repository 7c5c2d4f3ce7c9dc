Imports DevExpress.Export
Imports DevExpress.Spreadsheet
Imports WatiN.Core.Native.Windows
Imports System.Threading.Thread
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks each row of the control sheet, normalizes blanks to 0, and recalculates the count and
    ''' total columns in place.
    ''' </summary>
    Sub verifySection194P_Details()
        ' The zero-based row index shared by the outer loop, every cell read and every helper
        ' call. The helpers therefore always work on the row currently being checked.
        Dim rowno As Double
        ' The column index the inner loop steps from 0 to 70. The Select Case below chooses each
        ' column's rule by this value, and the helpers receive it as the target column.
        Dim colno As Double
        ' This and the next variable hold the two helper results that are added together for
        ' column 65. They are declared once for the whole method, so they keep their values across
        ' columns and rows unless cleared.
        Dim checkcolno As Double = 0
        Dim checkcolno2 As Double = 0
        ' The zero-based index of the bottom row of the control sheet's used data range. It is the
        ' highest row the loop can reach.
        Dim lastRowIndex As Integer

        ' Reset on every call, so the count covers only this run.
        _addedRowCount = 0
        ' The whole run sits in this Try, including the sheet lookup and every helper call. Any
        ' exception is handled by the Catch at the end and is not passed to the caller, so the
        ' caller cannot tell a finished run from one that stopped partway.
        Try
            ' RecordIndex is set to 0 at the start of each run. Nothing else in this method reads
            ' or changes it.
            RecordIndex = 0
            ' A workbook with fewer than 9 sheets returns here without logging, and _addedRowCount
            ' stays at 0.
            If AppStartup.SourceWorkbook.Sheets.Count < 9 Then
                ' A workbook with exactly 9 sheets is enough to continue past this check.
                Exit Sub
            End If

            ' Takes the first four characters of that cell, or all of its text when shorter.
            AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString(), 4)
            ' The same decoded string used to find the control sheet is passed as the first
            ' argument of every error entry below, so each entry is tagged with the name the sheet
            ' was looked up by.
            AppStartup.ControlSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(67152))
            ' The upper bound comes from the control sheet's data range, the same sheet the rows
            ' are read from.
            lastRowIndex = AppStartup.ControlSheet.GetDataRange().BottomRowIndex
            ' This is reset before the loop. Without it, a run that stops at a blank first row
            ' would keep the row index left by an earlier run.
            _challanSerial = 0
            ' Formno is declared outside both loops and overwritten at the start of every column,
            ' beginning with column 0. By the time columns 7 onward compare it with 37G, it
            ' already holds the current row's column 4 text.
            Dim Formno As String = ""
            ' Rows are zero-based. Row index 2 is the third sheet row, and rowno + 1 is the
            ' one-based row number shown in the error list.
            For rowno = 2 To lastRowIndex

                ' Stops at the first row where columns 0 and 2 are both blank. Rows below it are
                ' not checked, even if they hold data.
                If Trim(AppStartup.ControlSheet.Cells(rowno, 0).DisplayText.ToString) = "" And Trim(AppStartup.ControlSheet.Cells(rowno, 2).DisplayText.ToString) = "" Then Exit For
                ' Holds the index of the last row checked. It stays 0 when the first data row is
                ' blank.
                _challanSerial = rowno
                ' Columns are handled in ascending order, and every Case acts on the cell as the
                ' earlier Cases of the same row left it. Moving a Case or reordering columns
                ' therefore changes which values the calculated columns read.
                For colno = 0 To 70
                    ' Column 4 is not written in this loop, so the form number is the same for
                    ' every column of the row.
                    Formno = AppStartup.ControlSheet.Cells(rowno, 4).DisplayText.Trim.ToUpper
                    ' Every cell in columns 0 to 70 is reset to white before it is checked, so a
                    ' red mark from an earlier run clears once the value is valid. Columns 68 to
                    ' 70 get only this reset.
                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.White

                    ' Each Case reads DisplayText, the text as formatted on the sheet, not the
                    ' stored number. Checks and counts see what the user sees in the cell.
                    Select Case colno
                        Case 0
                            AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.White
                            ' Both a blank and non-numeric text are logged with the same message
                            ' key, so the two errors look the same in the list. IsNumeric accepts
                            ' text such as 12.5 or 3 with spaces around it, but not A5.
                            If TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                ' Each error entry carries the sheet name string, the one-based
                                ' row, the cell's shown text, a message key, the cell's A1 address
                                ' and a final key. Only the message key varies from one check to
                                ' another in this method; the final key is the same in every call.
                                AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73035), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            ElseIf Not IsNumeric(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText)) Then
                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73035), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            End If
                        Case 1
                            ' The trimmed, uppercased text is written back before the check, so it
                            ' is stored even when it then fails.
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(Trim(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString).ToUpper)

                            ' The check reads the cell again after the write above, so it tests
                            ' the trimmed, uppercased text, not what the user first typed.
                            If Not IsPlaceholderOrSevenDigits(UCase(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText))) Then
                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(68722), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            End If

                        Case 2
                            ' Column 2 is replaced by whatever xplaceName returns for its text.
                            ' This method adds no colouring or error entry for column 2.
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(xplaceName(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText)))

                        Case 3
                            ' Columns 3 and 4 are only checked for being non-blank. Column 4 also
                            ' sets Formno: it is compared after trimming and uppercasing, so a
                            ' cell holding " 37g " is treated as 37G.
                            If TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(69614), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            End If
                        Case 4
                            If TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73074), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            End If
                        Case 5

                            ' Val returns 0 for a blank cell or text with no leading number, so
                            ' both are flagged here. A negative value matches neither branch and
                            ' stays white from the reset above.
                            If Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText)) = 0 Then
                                ' For example, "abc" and a blank are both flagged, while "12abc"
                                ' reads as 12 and passes.
                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73149), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))

                            ElseIf Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText)) > 0 Then

                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.White

                            End If

                        Case 6
                            ' A Dim with an initializer inside a Case starts at 0 on every row.
                            ' The Case 13 block declares a separate variable with the same name.
                            Dim tcount As Integer = 0
                            ' This check sees what column 6 held before this run. The count
                            ' written below replaces that value. On a later run the stored count
                            ' is checked instead: for a row whose columns 7 and 8 are both blank,
                            ' this run writes 0, so the next run flags column 6.
                            If Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText)) = 0 Then
                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73192), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))

                            ElseIf Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText)) > 0 Then

                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.White

                            End If

                            ' After column 6 is checked, it is overwritten with the number of
                            ' columns 7 and 8 that are above 0, from 0 to 2. For example, 60000
                            ' and a blank give 1. Column 8 has not yet had a blank set to 0 here,
                            ' but Val of a blank is 0.
                            If Val(AppStartup.ControlSheet.Cells(rowno, 7).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 8).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(tcount)
                        ' VersionText is read once per run from the data sheet, not from the
                        ' control sheet. Every row compares the same version value, and only
                        ' Formno changes from row to row. For example, version text 2021 with form
                        ' 37G takes the first branch, while 2019 falls to the 50000 limit.
                        Case 7
                            ' VB's And does not short-circuit, so the version comparison runs for
                            ' every row, not only 37G rows. The string is compared to 2020 as a
                            ' number, so a VersionText that is not numeric throws and the Catch
                            ' below ends the whole run. For 37G rows, any positive amount is an
                            ' error and the 50000 limit is not checked.
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            ElseIf Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText)) > 50000 Then
                                AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(69855), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                            End If

                        Case 8
                            ' Inside the 37G branch a blank cell stays blank. Outside it, a blank
                            ' becomes "0". The same split applies to the columns below that share
                            ' this check.
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            ElseIf AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                ' Only a cell that is blank or all spaces is replaced. Text such
                                ' as "abc" is kept as it is and is not flagged in this column.
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If
                        ' Columns are filled left to right. This result uses what earlier columns
                        ' of the row already hold, while later columns still have their original
                        ' text.
                        Case 9
                            ' The helper gets the current row, the current column and a key
                            ' string. Its return value replaces whatever the user entered, so
                            ' column 9 is never checked as input.
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(CalculateTotal194P(rowno, colno, StringDecoder.ReadString(73352)))
                        Case 10
                            ' Column 10 is likewise replaced by the helper's result. When this
                            ' runs, column 9 already holds its calculated total for this row.
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(CalculateSubstract_194P(rowno, colno, StringDecoder.ReadString(73359)))
                        Case 11
                            ' Column 11 has no 37G branch, so a blank becomes 0 whatever the form
                            ' number.
                            If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If

                        Case 12
                            ' Column 11 has just had a blank set to 0, so this total reads a
                            ' number from it rather than a blank.
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(CalculateTotal194P(rowno, colno, StringDecoder.ReadString(69798)))
                        Case 13
                            ' The columns read here are to the right of the current one and have
                            ' not yet had blanks set to 0 in this pass. Val of a blank is 0, so
                            ' this does not change the count.
                            Dim tcount As Integer = 0
                            ' The count adds 1 for column 14 alone, then 1 for each of the 14
                            ' groups of three columns from 17 to 58. It ranges from 0 to 15, and
                            ' columns 15 and 16 are not counted. A group adds at most 1, however
                            ' many of its three columns are positive. For example, 1000 in column
                            ' 14, 500 in column 18 and 20 in column 40 give 3.
                            If Val(AppStartup.ControlSheet.Cells(rowno, 14).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 17).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 18).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 19).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 20).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 21).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 22).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 23).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 24).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 25).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 26).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 27).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 28).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 29).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 30).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 31).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 32).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 33).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 34).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If

                            If Val(AppStartup.ControlSheet.Cells(rowno, 35).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 36).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 37).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If

                            If Val(AppStartup.ControlSheet.Cells(rowno, 38).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 39).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 40).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 41).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 42).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 43).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 44).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 45).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 46).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 47).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 48).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 49).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 50).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 51).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 52).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 53).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 54).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 55).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If
                            If Val(AppStartup.ControlSheet.Cells(rowno, 56).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 57).DisplayText) > 0 Or Val(AppStartup.ControlSheet.Cells(rowno, 58).DisplayText) > 0 Then
                                tcount = tcount + 1
                            End If

                            ' Column 13's own entry is never checked. It is replaced by the count
                            ' on every row, whatever the form.
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(tcount)
                        Case 14
                            ' On a 37G row a positive amount here is flagged, even though Case 13
                            ' has already counted it for this row.
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            ElseIf AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If
                        Case 15
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            ElseIf AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If

                        Case 16
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            Else
                                ' Outside the 37G branch, amounts above 150000 are flagged. A
                                ' blank is set to 0 only after the check.
                                If Val(TextHelper.ToText(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText)) > 150000 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(70059), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If

                                If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                                End If
                            End If

                        ' Columns 17, 19 and 20 get only the 37G check and blank filling. No
                        ' amount limit applies to them outside the 37G branch.
                        Case 17
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            ElseIf AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If

                        Case 18
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            Else
                                ' This runs on the cell's original text. Blank-to-zero filling
                                ' comes after it, so a blank is checked as blank.
                                CheckAmountSalary_194P(rowno, colno)
                                If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                                End If
                            End If

                        Case 19
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            ElseIf AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If
                        Case 20
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            ElseIf AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If

                        ' Columns 18, 21 and 22 are the only ones passed to
                        ' CheckAmountSalary_194P. Outside the 37G branch, this method adds no
                        ' colouring or error entry of its own for them; any such marks come from
                        ' that helper.
                        Case 21
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If
                            Else
                                ' The helper sees the cell's original text, and blank filling
                                ' happens after it, in the same order as column 18.
                                CheckAmountSalary_194P(rowno, colno)
                                If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                                End If
                            End If

                        Case 22
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If

                            Else
                                ' The same order again: the helper runs first, then a blank
                                ' becomes 0.
                                CheckAmountSalary_194P(rowno, colno)

                                If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                                End If
                            End If
                        ' These three columns have no 37G branch. They are blank-filled on every
                        ' row and are never flagged by this method.
                        Case 23, 24, 25
                            If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If
                        ' These columns get only the 37G check. Blanks here are not set to 0.
                        Case 26, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38, 39, 40, 41, 42, 43, 44, 45, 46, 47, 48, 49, 50, 51, 52, 53, 54, 55, 56, 57, 58
                            If CStr(AppStartup.VersionText) >= 2020 And Formno = "37G" Then
                                If Val(AppStartup.ControlSheet.Cells(rowno, colno).DisplayText) > 0 Then
                                    AppStartup.ControlSheet.Cells(rowno, colno).FillColor = System.Drawing.Color.Red
                                    AddErrorListItem(StringDecoder.ReadString(67152), rowno + 1, AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.ToString, StringDecoder.ReadString(73279), AppStartup.ControlSheet.Cells(rowno, colno).GetReferenceA1().ToString, StringDecoder.ReadString(21330))
                                End If

                            End If
                        Case 59
                            ' Column 59 is blank-filled here, so the calculation for column 60
                            ' that follows reads 0 rather than a blank.
                            If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If

                        Case 60
                            ' Column 60 is replaced by the helper's result, with no check on what
                            ' it held before.
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(CalculateSubstract_194P(rowno, colno, StringDecoder.ReadString(73366)))
                        Case 61, 62, 63, 64
                            ' After this Case, columns 59 and 61 to 64 of the row hold a value
                            ' rather than a blank when columns 65 and 67 are computed.
                            If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If
                        Case 65
                            checkcolno = 0
                            checkcolno2 = 0
                            ' The cell becomes the sum of the two results. Both helpers are given
                            ' the same row and column.
                            checkcolno = CalculateTotal194P(rowno, colno, StringDecoder.ReadString(73377))
                            ' Both helper calls finish before the write below, so neither sees the
                            ' value this column is about to receive.
                            checkcolno2 = CalculateSubstract_194P(rowno, colno, StringDecoder.ReadString(73388))
                            ' The two results are added as Doubles before the write. For example,
                            ' 1200 and 300 give 1500.
                            AppStartup.ControlSheet.Cells(rowno, colno).SetValue(Val(checkcolno + checkcolno2))
                        Case 66

                            ' Column 66 is only blank-filled and is not checked.
                            If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            End If

                        Case 67

                            ' Reset so the value from column 65 is never reused here.
                            checkcolno2 = 0
                            ' A blank becomes 0 without any calculation. Only a non-blank cell is
                            ' replaced by the computed value.
                            If AppStartup.ControlSheet.Cells(rowno, colno).DisplayText.Trim = vbNullString Then
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue("0")
                            Else
                                checkcolno2 = CalculateSubstract_194P(rowno, colno, StringDecoder.ReadString(73399))
                                AppStartup.ControlSheet.Cells(rowno, colno).SetValue(checkcolno2)

                            End If

                    End Select
                Next

                ' Counts every row that reaches the end of the column pass, including rows with
                ' errors.
                _addedRowCount += 1
            Next
            ' Logged only when every row finishes without an exception.
            AppStartup.WriteLog(StringDecoder.ReadString(73410), StringDecoder.ReadString(51845), "verifySection194P_Details")
        Catch ex As Exception
            ' An exception ends the run midway. Rows already checked keep their colours, rewritten
            ' values and error entries.
            AppStartup.CloseWaitMessage()
            ' The exception is logged with the form's Name as its source and is not rethrown.
            ' _addedRowCount keeps only the rows that completed their column pass, so the row that
            ' failed is not counted.
            AppStartup.WriteLog(ex, Me.Name, "verifySection194P_Details")
        End Try

    End Sub

End Class
