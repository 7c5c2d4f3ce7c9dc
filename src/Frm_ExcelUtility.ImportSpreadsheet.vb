' Copies each data row of one named worksheet in the form's spreadsheet control into the shared
' result table, producing one DataRow per sheet row whose column 27 is not blank.
' ImportSpreadsheet first rebuilds the table through BuildResultTable, then maps cells by fixed
' column index. Text columns are copied as display text, and numeric columns are parsed with Val.
' The worksheet is kept in AppStartup.ArchiveSheet, and progress is reported through the
' AppStartup wait message and log.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ImportSpreadsheet()
        ' The table is rebuilt before any rows are added, so every call starts from an empty set
        ' of rows.
        Call BuildResultTable()
        _addedRowCount = 0
        Dim ctr As Double
        ' This runs before the Try. Strings.Left takes at most four characters, so display text
        ' shorter than four characters is kept as it is.
        AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)

        Dim workbook As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document
        ' The worksheet is looked up by name and stored in the shared AppStartup field, so the
        ' loop and any other code using that field read the same sheet.
        AppStartup.ArchiveSheet = workbook.Worksheets(StringDecoder.ReadString(29700))

        ' BottomRowIndex is zero-based, so the displayed total below is rowCount + 1; a sheet
        ' whose data ends at row 0 gives rowCount 0 and the loop does not run.
        Dim rowCount As Integer = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex

        ' Batches changes to the workbook; the Finally block below pairs this call with EndUpdate
        ' whether or not the loop throws.
        workbook.BeginUpdate()

        AppStartup.WriteLog(StringDecoder.ReadString(66944), StringDecoder.ReadString(51845), StringDecoder.ReadString(66991))
        AppStartup.ShowWaitMessage("")

        _addedRowCount = 0
        Try

            ' Cell indexes are zero-based, so starting at 2 skips the first two sheet rows.
            For ctr = 2 To rowCount Step 1
                Dim sec_code As String = AppStartup.ArchiveSheet.Cells(ctr, 27).DisplayText.ToString.ToUpper
                AppStartup.ShowWaitMessage(StringDecoder.ReadString(36902) & (rowCount + 1) & StringDecoder.ReadString(35228) & _addedRowCount)

                ' A blank column 27 skips the row, but the counter below is still incremented, so
                ' it counts rows visited, not rows added.
                If sec_code <> "" Then
                    Dim newRow As System.Data.DataRow
                    newRow = _resultTable.NewRow()
                    newRow.Item(StringDecoder.ReadString(53737)) = AppStartup.ArchiveSheet.Cells(ctr, 0).DisplayText.ToString
                    newRow.Item(StringDecoder.ReadString(53779)) = AppStartup.ArchiveSheet.Cells(ctr, 1).DisplayText.ToString
                    newRow.Item(StringDecoder.ReadString(53792)) = AppStartup.ArchiveSheet.Cells(ctr, 2).DisplayText.ToString
                    ' Only column 3 is passed through StripDisallowedChars; the other text columns
                    ' are stored exactly as displayed.
                    newRow.Item(StringDecoder.ReadString(53805)) = StripDisallowedChars(AppStartup.ArchiveSheet.Cells(ctr, 3).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(53820)) = AppStartup.ArchiveSheet.Cells(ctr, 4).DisplayText.ToString
                    newRow.Item(StringDecoder.ReadString(53843)) = AppStartup.ArchiveSheet.Cells(ctr, 5).DisplayText.ToString
                    newRow.Item(StringDecoder.ReadString(53858)) = AppStartup.ArchiveSheet.Cells(ctr, 6).DisplayText.ToString

                    ' Val parses the leading numeric part of the text and gives 0 when none is
                    ' found, so "12abc" becomes 12 and a blank cell becomes 0.
                    newRow.Item(StringDecoder.ReadString(54293)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 7).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(54734)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 8).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(54761)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 9).DisplayText.ToString)

                    newRow.Item(StringDecoder.ReadString(53926)) = 0
                    newRow.Item(StringDecoder.ReadString(53977)) = 0
                    newRow.Item(StringDecoder.ReadString(54681)) = 0

                    ' This value is derived from the two fields just stored, not from a cell;
                    ' cells 8 and 9 showing "3" and "4.5" give 7.5.
                    newRow.Item(StringDecoder.ReadString(54790)) = Val(newRow.Item(StringDecoder.ReadString(54734))) + Val(newRow.Item(StringDecoder.ReadString(54761)))

                    newRow.Item(StringDecoder.ReadString(57301)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 11).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(57328)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 12).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(54978)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 13).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(57351)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 14).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(57368)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 15).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(57385)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 16).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(57414)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 17).DisplayText.ToString)

                    newRow.Item(StringDecoder.ReadString(57443)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 18).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(55814)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 19).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(23733)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 20).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(55856)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 21).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(55865)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 22).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(55886)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 23).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(55911)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 24).DisplayText.ToString)
                    ' Sheet column 24 feeds two result columns, the one above and this one.
                    newRow.Item(StringDecoder.ReadString(23811)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 24).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(56036)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 25).DisplayText.ToString)
                    newRow.Item(StringDecoder.ReadString(57657)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 26).DisplayText.ToString)

                    ' The column 27 text is uppercased before each comparison; if none of the
                    ' three cases matches, this result column is left unassigned for the row.
                    If AppStartup.ArchiveSheet.Cells(ctr, 27).DisplayText.ToString.ToUpper = StringDecoder.ReadString(28199).ToUpper Then
                        newRow.Item(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(34671)
                    ElseIf AppStartup.ArchiveSheet.Cells(ctr, 27).DisplayText.ToString.ToUpper = StringDecoder.ReadString(50190) Then
                        newRow.Item(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(34644)
                    ElseIf AppStartup.ArchiveSheet.Cells(ctr, 27).DisplayText.ToString.ToUpper = StringDecoder.ReadString(25585).ToUpper Then
                        newRow.Item(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(67057)
                    End If

                    newRow.Item(StringDecoder.ReadString(53756)) = Val(AppStartup.ArchiveSheet.Cells(ctr, 49).DisplayText.ToString)

                    _resultTable.Rows.Add(newRow)
                End If

                _addedRowCount = _addedRowCount + 1
            Next
            ' AcceptChanges marks the rows added by the loop as unchanged, so later change
            ' tracking on the table starts from this import.
            If rowCount > 0 Then
                _resultTable.AcceptChanges()
            End If

            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(StringDecoder.ReadString(67062), StringDecoder.ReadString(51845), StringDecoder.ReadString(66991))
        Catch ex As Exception
            AppStartup.CloseWaitMessage()
            ' The exception is logged and shown in a message box, then swallowed. Rows added
            ' before the failure stay in the table, and AcceptChanges is not reached.
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(66991))
            Dim msg As MsgBoxResult
            msg = MsgBox(ex.Message.ToString)
        Finally
            workbook.EndUpdate()
        End Try

    End Sub
End Class
