' Runs when the mouse leaves SpreadsheetControl1 and re-applies worksheet protection using
' workbook and sheet references held in shared AppStartup state. It writes entry and exit log
' records, and only acts when AppStartup.DownloadUrl equals a stored value. It then makes sure the
' summary sheet is protected and, if the report sheet is active, reads a type value from one fixed
' cell and a marker from the current row. Depending on those two values, it unlocks a range built
' from the row number, shades it yellow or light green, and protects the sheet again with the same
' password. Any exception is shown in a message box.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because this handles MouseLeave, it runs every time the pointer exits the control, not only
    ''' after an edit, and each pass repeats the protection work.
    ''' </summary>
    Private Sub ProtectWorksheet(ByVal sender As Object, ByVal e As EventArgs) Handles SpreadsheetControl1.MouseLeave
        Try
            ' The matching exit record is written just before the Catch with the same second and
            ' third arguments, so a thrown exception leaves only this entry record.
            AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(92594), StringDecoder.ReadString(30708))
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                ' Looks the summary sheet up by name and stores it in AppStartup.SummarySheet,
                ' replacing any earlier reference.
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))

                If AppStartup.SummarySheet.IsProtected = False Then
                    ' Protect takes the password first. The same stored string is used for every
                    ' Protect and Unprotect call here, so it must be changed everywhere together.
                    AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
                    Dim selectedRange As DevExpress.Spreadsheet.Range = AppStartup.ReportSheet.SelectedCell
                    Dim cell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell
                    Dim colIndex As Integer = cell.ColumnIndex
                    ' Refreshes the shared ReportSheet reference by name before any cell is read
                    ' from it.
                    AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                    Dim rowIndex As Integer = cell.RowIndex
                    ' Indexes are zero-based, so rows 1 to 3 map to index 3 (sheet row 4). This
                    ' keeps the range built below out of the top three rows.
                    If rowIndex < 3 Then rowIndex = 3
                    ' Row 3 and column 29 are zero-based, so this is always the single cell AD4,
                    ' not a value from the current row.
                    Dim enteredType As String = AppStartup.ReportSheet.Cells.Item(3, 29).DisplayText

                    ' The marker in column AV (index 47) of the current row chooses which branch
                    ' runs.
                    Dim colValue As String = AppStartup.ReportSheet.Cells.Item(rowIndex, 47).DisplayText
                    ' The implicit conversion gives the one-based number of the active row as
                    ' text. For example, index 7 gives "8".
                    Dim nextRow As String = rowIndex + 1
                    ' The address text is built by inserting that row number twice between stored
                    ' strings.
                    Dim synNextRow As String = StringDecoder.ReadString(34644) + nextRow + StringDecoder.ReadString(50084) + nextRow
                    If enteredType = StringDecoder.ReadString(28448) And colValue = StringDecoder.ReadString(29815) Then
                        ' BeginUpdate and EndUpdate batch the unprotect, unlock, fill and protect
                        ' steps into one update.
                        AppStartup.SourceWorkbook.BeginUpdate()
                        If AppStartup.ReportSheet.IsProtected = True Then
                            ' Lock and fill changes need the sheet unprotected first. Both
                            ' branches end by protecting it, so the sheet is left protected either
                            ' way.
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            ' Unlocking lets the user edit this range after protection is
                            ' restored.
                            AppStartup.ReportSheet.Range(synNextRow).Protection.Locked = False
                            AppStartup.ReportSheet.Range(synNextRow).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(synNextRow).Protection.Locked = False
                            AppStartup.ReportSheet.Range(synNextRow).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                        End If
                        AppStartup.SourceWorkbook.EndUpdate()
                    ElseIf enteredType = StringDecoder.ReadString(28448) And colValue = StringDecoder.ReadString(29797) Then

                        ' Like nextRow, this is rowIndex + 1, the one-based sheet row number. For
                        ' example, index 5 gives "6".
                        Dim refNo As String = rowIndex + 1
                        ' This uses the same row number but a different pair of stored strings, so
                        ' it addresses a different range than synNextRow.
                        Dim synB2cTdsNextRow As String = StringDecoder.ReadString(29815) + refNo + StringDecoder.ReadString(36612) + refNo

                        AppStartup.SourceWorkbook.BeginUpdate()

                        If AppStartup.ReportSheet.IsProtected = True Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(synB2cTdsNextRow).Protection.Locked = False
                            AppStartup.ReportSheet.Range(synB2cTdsNextRow).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(synB2cTdsNextRow).Protection.Locked = False
                            AppStartup.ReportSheet.Range(synB2cTdsNextRow).FillColor = Color.Yellow
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                        End If

                        AppStartup.SourceWorkbook.EndUpdate()

                        ' Only this branch increments _changedCount. The other two branches leave
                        ' it unchanged.
                        _changedCount = _changedCount + 1
                    ElseIf enteredType = StringDecoder.ReadString(28087) Then
                        Dim answer As DialogResult
                        ' The returned DialogResult is stored, but the shading below runs
                        ' whichever button is pressed.
                        answer = MessageBox.Show(StringDecoder.ReadString(49600))

                        AppStartup.SourceWorkbook.BeginUpdate()

                        If AppStartup.ReportSheet.IsProtected = True Then
                            AppStartup.ReportSheet.Unprotect(StringDecoder.ReadString(31643))
                            AppStartup.ReportSheet.Range(synNextRow).Protection.Locked = False
                            ' Light green, rather than yellow, marks ranges unlocked through this
                            ' branch.
                            AppStartup.ReportSheet.Range(synNextRow).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                        Else
                            AppStartup.ReportSheet.Range(synNextRow).Protection.Locked = False
                            AppStartup.ReportSheet.Range(synNextRow).FillColor = Color.LightGreen
                            AppStartup.ReportSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                        End If

                        AppStartup.SourceWorkbook.EndUpdate()

                    End If
                End If
            End If
            AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(92594), StringDecoder.ReadString(30708))
        Catch ex As Exception
            ' The exception text is shown in a message box, and the handler then returns normally.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

    Private Sub HandleMouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles SpreadsheetControl1.MouseClick

    End Sub
End Class
