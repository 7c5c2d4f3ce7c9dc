' Reads the rows of a summary worksheet in the form's spreadsheet control into _sourceTable, one
' DataRow per sheet row that has text in column index 21. It first picks one ItemType for every
' row from the data sheet. It then unprotects the summary sheet and opens a workbook update batch.
' Each row's cells are copied into named columns, either as text or as their Val number, and
' markers in column 21 can switch on the AppStartup auto, verbose and debug flags. blnUpdating and
' blnSheetOpened tell the Finally whether EndUpdate and re-protection are still owed after an
' early exit or an exception.
Imports DevExpress.Spreadsheet
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ImportSheetRows3()
        ' Runs before anything else; the loop builds every row with _sourceTable.NewRow and adds
        ' it with Rows.Add.
        BuildSourceTable()
        Dim strFile As New StringBuilder
        Dim drExcel As DataRow
        Dim intCol As Integer = 0
        Dim strPanSnType As String = ""
        Dim blnUpdating As Boolean = False
        Dim blnSheetOpened As Boolean = False
        Try
            ' Resets shared state so the counters and totals describe only this import;
            ' _addedRowCount and MinimumAmount are incremented in the loop.
            AppStartup.SheetIndex = 0
            AppStartup.Threshold = 0.0
            _differenceAmount = 0.0
            _addedRowCount = 0.0
            MinimumAmount = 0

            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(29541))
            ' Set only after the sheet lookup returns, so if the lookup throws, the Finally does
            ' not touch the protection of a sheet that was never obtained.
            blnSheetOpened = True
            If AppStartup.SummarySheet.IsProtected = True Then
                ' The cell writes below need the sheet unprotected; the same password argument is
                ' used to protect it again after the loop, or in the Finally on the other exits.
                AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
            End If
            AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(31610))

            ' The loop's end, or the Finally on every other exit, calls EndUpdate to pair with this.
            AppStartup.SourceWorkbook.BeginUpdate()
            blnUpdating = True
            ' Cells are zero-based: row index 15, column index 11 on the data sheet. Non-blank
            ' text there is used as ItemType for every row. Otherwise the trimmed, uppercased text
            ' at row 16, column 2 chooses between two fixed values.
            If Trim(AppStartup.DataSheet.Cells(15, 11).DisplayText) <> "" Then
                ItemType = AppStartup.DataSheet.Cells(15, 11).DisplayText
            Else
                Select Case UCase(Trim(AppStartup.DataSheet.Cells(16, 2).DisplayText))
                    Case StringDecoder.ReadString(34644), StringDecoder.ReadString(34677), StringDecoder.ReadString(34671), StringDecoder.ReadString(34823), StringDecoder.ReadString(59294), StringDecoder.ReadString(34686), StringDecoder.ReadString(34826), StringDecoder.ReadString(955)
                        ItemType = StringDecoder.ReadString(59297)
                    Case Else
                        ItemType = StringDecoder.ReadString(59304)
                End Select
            End If

            Dim rA = AppStartup.SummarySheet.GetDataRange()
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(35809))
            Dim lngRows As Integer = 0
            Dim intChkDelS = 0
            lngRows = rA.BottomRowIndex
            ' Guard: a blank cell at row 3, column 1 with a filled one below it marks the sheet as
            ' invalid. A value is written there, columns 1 to 5 of that row turn red, and the sub
            ' exits. This write works because the sheet was unprotected above, and the Finally
            ' still calls EndUpdate and re-protects.
            If Trim(AppStartup.SummarySheet.Cells(3, 1).DisplayText.ToString) = "" And Trim(AppStartup.SummarySheet.Cells(4, 1).DisplayText.ToString) <> "" Then
                AppStartup.SummarySheet.Cells(3, 1).Value = StringDecoder.ReadString(51928)
                For i = 1 To 5
                    AppStartup.SummarySheet.Cells(3, i).FillColor = Color.Red
                Next
                Exit Sub
            End If

            intChkDelS = 0

            AppStartup.WriteLog(StringDecoder.ReadString(68167), StringDecoder.ReadString(51845), StringDecoder.ReadString(68234))

            ' Data starts at row index 2 and is bounded by the used range's BottomRowIndex. The
            ' loop ends at the first row whose columns 0, 4 and 2 are all blank, even if rows
            ' below it hold data.
            For lngCounter = 2 To lngRows

                If Trim(AppStartup.SummarySheet.Cells(lngCounter, 0).DisplayText.ToString) = "" And
                Trim(AppStartup.SummarySheet.Cells(lngCounter, 4).DisplayText.ToString) = "" And
                Trim(AppStartup.SummarySheet.Cells(lngCounter, 2).DisplayText.ToString) = "" Then
                    Exit For
                End If

                strPanSnType = AppStartup.SummarySheet.Cells(lngCounter, 21).DisplayText.ToString

                ' A row with blank column 21 is skipped but does not end the loop. For example, if
                ' row 7 has blank column 21 and row 8 has columns 0, 2 and 4 blank, row 7 is not
                ' added and the loop stops at row 8.
                If UCase(Trim(strPanSnType)) <> "" Then

                    ' These flags are only ever turned on here, never off. The debug marker also
                    ' turns on verbose. The comparison trims the cell text but does not apply the
                    ' removal used for the stored column.
                    If AppStartup.IsAutoMode = False Then
                        If UCase(Trim(strPanSnType)) = UCase(StringDecoder.ReadString(60194)) Then AppStartup.IsAutoMode = True
                    End If

                    If AppStartup.IsVerbose = False Then
                        If UCase(Trim(strPanSnType)) = UCase(StringDecoder.ReadString(52093)) Then AppStartup.IsVerbose = True
                    End If

                    If AppStartup.IsDebugMode = False Then

                        If UCase(Trim(strPanSnType)) = UCase(StringDecoder.ReadString(50190)) Then
                            AppStartup.IsDebugMode = True
                            AppStartup.IsVerbose = True
                        End If
                    End If

                    drExcel = _sourceTable.NewRow

                    intCol = 0
                    ' Val reads the leading number of the text, so "12abc" gives 12, and blank or
                    ' non-numeric text gives 0. A value of 0 or below falls back to column 17,
                    ' which is also stored in its own column just below.
                    intCol = Val(AppStartup.SummarySheet.Cells(lngCounter, 49).DisplayText)

                    If intCol > 0 Then
                        drExcel(StringDecoder.ReadString(24119)) = intCol
                    Else
                        drExcel(StringDecoder.ReadString(24119)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 17).DisplayText)
                    End If

                    drExcel(StringDecoder.ReadString(58389)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 17).DisplayText)
                    drExcel(StringDecoder.ReadString(52677)) = ItemType
                    drExcel(StringDecoder.ReadString(57694)) = ""
                    drExcel(StringDecoder.ReadString(57978)) = ""
                    drExcel(StringDecoder.ReadString(58056)) = ""
                    drExcel(StringDecoder.ReadString(57764)) = AppStartup.SummarySheet.Cells(lngCounter, 2).DisplayText
                    drExcel(StringDecoder.ReadString(58553)) = AppStartup.SummarySheet.Cells(lngCounter, 18).DisplayText
                    drExcel(StringDecoder.ReadString(58588)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 19).DisplayText)
                    drExcel(StringDecoder.ReadString(53457)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 20).DisplayText)
                    ' Column 21 is stored uppercased, with one substring removed and no trimming.
                    ' The rank below trims it before comparing.
                    drExcel(StringDecoder.ReadString(53621)) = AppStartup.SummarySheet.Cells(lngCounter, 21).DisplayText.ToUpper.Replace(StringDecoder.ReadString(29794), "")
                    drExcel(StringDecoder.ReadString(58650)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 23).DisplayText)
                    drExcel(StringDecoder.ReadString(58665)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 24).DisplayText)
                    drExcel(StringDecoder.ReadString(58692)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 25).DisplayText)

                    ' Ranks the row: 2 for the debug marker, 1 for the verbose marker and 3 for
                    ' anything else. The comparison is against the decoded strings as they are,
                    ' without uppercasing them.
                    If drExcel(StringDecoder.ReadString(53621)).ToString.Trim.ToUpper = StringDecoder.ReadString(50190) Then
                        drExcel(StringDecoder.ReadString(58629)) = 2
                    ElseIf drExcel(StringDecoder.ReadString(53621)).ToString.Trim.ToUpper = StringDecoder.ReadString(52093) Then
                        drExcel(StringDecoder.ReadString(58629)) = 1
                    Else
                        drExcel(StringDecoder.ReadString(58629)) = 3
                    End If

                    ' Counts rank-1 rows, using the same uppercase-and-remove step as above, then
                    ' Trim.
                    If AppStartup.SummarySheet.Cells(lngCounter, 21).DisplayText.ToUpper.Replace(StringDecoder.ReadString(29794), "").Trim = StringDecoder.ReadString(52093) Then
                        MinimumAmount = MinimumAmount + 1
                    End If

                    ' Only column 3 is uppercased; the other text columns keep the display text
                    ' exactly as shown.
                    drExcel(StringDecoder.ReadString(57719)) = AppStartup.SummarySheet.Cells(lngCounter, 3).DisplayText.ToUpper
                    drExcel(StringDecoder.ReadString(57820)) = AppStartup.SummarySheet.Cells(lngCounter, 4).DisplayText
                    drExcel(StringDecoder.ReadString(57935)) = AppStartup.SummarySheet.Cells(lngCounter, 5).DisplayText
                    drExcel(StringDecoder.ReadString(57849)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 6).DisplayText)
                    drExcel(StringDecoder.ReadString(15639)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 7).DisplayText)
                    drExcel(StringDecoder.ReadString(23733)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 8).DisplayText)
                    drExcel(StringDecoder.ReadString(52717)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 9).DisplayText)
                    drExcel(StringDecoder.ReadString(58095)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 10).DisplayText)
                    drExcel(StringDecoder.ReadString(58298)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 11).DisplayText)
                    drExcel(StringDecoder.ReadString(23811)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 12).DisplayText)
                    drExcel(StringDecoder.ReadString(58144)) = AppStartup.SummarySheet.Cells(lngCounter, 13).DisplayText
                    drExcel(StringDecoder.ReadString(58191)) = AppStartup.SummarySheet.Cells(lngCounter, 14).DisplayText
                    drExcel(StringDecoder.ReadString(58329)) = AppStartup.SummarySheet.Cells(lngCounter, 15).DisplayText
                    drExcel(StringDecoder.ReadString(58372)) = Val(AppStartup.SummarySheet.Cells(lngCounter, 16).DisplayText)
                    drExcel(StringDecoder.ReadString(58709)) = AppStartup.SummarySheet.Cells(lngCounter, 27).DisplayText
                    ' Counts only rows that were actually added, so it equals the number of rows
                    ' in the range with non-blank column 21.
                    _addedRowCount = _addedRowCount + 1
                    _sourceTable.Rows.Add(drExcel)
                End If

            Next

            AppStartup.SourceWorkbook.EndUpdate()
            ' Cleared so the Finally does not call EndUpdate a second time.
            blnUpdating = False

            If lngRows > 0 Then
                ' Marks the added rows as Unchanged. Rows added before an exception keep their
                ' Added state, because this line is skipped on that path.
                _sourceTable.AcceptChanges()
            End If

            ' Protects the sheet whether or not it was protected on entry, so a sheet that started
            ' unprotected also ends protected.
            If AppStartup.SummarySheet.IsProtected = False Then
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
            End If
            AppStartup.WriteLog(StringDecoder.ReadString(60622), StringDecoder.ReadString(51845), StringDecoder.ReadString(68273))

        Catch ex As Exception
            ' The exception is logged under the form's name and shown to the user, but not
            ' rethrown, so the caller continues with whatever rows were already added.
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(68273))
            MsgBox(ex.Message.ToString)
        Finally
            If blnUpdating Then AppStartup.SourceWorkbook.EndUpdate()
            ' On the normal path the sheet is already protected at this point, so this only acts
            ' on the early exit or after an exception.
            If blnSheetOpened AndAlso AppStartup.SummarySheet.IsProtected = False Then
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
            End If
        End Try
    End Sub

End Class
