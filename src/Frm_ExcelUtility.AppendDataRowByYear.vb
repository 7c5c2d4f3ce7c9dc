' Handles a menu click that closes off the spreadsheet row under the active cell and appends a new
' row at the end of an archive worksheet. The year read from the setup sheet picks the worksheet,
' the marker column and the address pieces. Each of the three year branches runs the same
' sequence: test the active row's marker cell; unless it already shows the marker that appended
' rows receive, stamp it, lock and yellow-fill its range, then add a row below the last used row,
' copy the active row's formulas into it, number it one above the previous last row, mark it,
' unlock it and fill it light green. SourceWorkbook and ArchiveSheet are shared state on
' AppStartup that this method overwrites and that stay set after the click. Edits to a protected
' sheet sit inside an Unprotect/Protect pair that uses one password throughout, and each append
' runs between BeginUpdate and EndUpdate.
Imports System.Data.OleDb
Imports System.Data.Sql
Imports DevExpress.XtraSpreadsheet.Menu
Imports WatiN.Core
Imports DevExpress.XtraSpreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All input comes from the spreadsheet control's active cell and the setup sheet held on
    ''' AppStartup; the event arguments are not read.
    ''' </summary>
    Private Sub AppendDataRowByYear(sender As Object, e As EventArgs) Handles DeleteAdd_MenuItem1.Click
        ' Must come first, because every branch looks up its archive sheet through SourceWorkbook,
        ' so it is pointed at the document now loaded in the control.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document

        ' The year is the first four characters shown in B31 of the setup sheet (zero-based row
        ' 30, column 1). Shorter text ends the command without changes. Non-numeric text gives
        ' Val 0, which falls to the last branch.
        Dim fyearText As String = AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString()
        If fyearText.Length < 4 Then Return
        ' Characters after the fourth are ignored, so text such as "2019-20" becomes "2019" and
        ' Val gives 2019.
        Dim fyear As String = fyearText.Substring(0, 4)

        '///////////////////////   For CY 2018  Start
        If Val(fyear) >= 2018 Then
            ' Years 2018 and later work on this sheet, fetched by decoded name and stored on
            ' AppStartup.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630))


            ' The row index comes from the control's active cell but is applied to the archive
            ' sheet, so the intended row must be selected; index 4 gives RowID "5".
            Dim row As Integer = SpreadsheetControl1.ActiveCell.RowIndex
            ' Implicit Integer-to-String conversion; this 1-based text is spliced into the
            ' A1-style addresses below.
            Dim RowID As String = row + 1

            ' One-row range for the active row, built as decoded prefix + row number + decoded
            ' middle + row number; with RowID "5", both row parts read 5.
            Dim MyDEducet302B_condi As String = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(48843) + RowID
            ' Fixed address with no row number, so the same cells are unlocked on every run
            ' whatever row is active.
            Dim MyDEducet302B_yesno As String = StringDecoder.ReadString(48955)
            ' Same address as the row range, but it is never rebuilt below, so it keeps pointing
            ' at the active row and becomes the formula source for the appended row.
            Dim MyDEducet302BTDS_copy As String = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(48843) + RowID

            ' Zero-based column 92 (column CO) holds the row's marker. The test uses DisplayText,
            ' so the shown text is what counts. A row already showing the appended-row marker goes
            ' to the message branch, and nothing is edited.
            If AppStartup.ArchiveSheet.Cells(row, 92).DisplayText <> StringDecoder.ReadString(28087) Then


                ' Batches the edits below until EndUpdate. The message branch never opens an
                ' update, so it needs no closing call.
                AppStartup.SourceWorkbook.BeginUpdate()

                If AppStartup.ArchiveSheet.IsProtected = True Then
                    ' Cell values and Locked flags are written while the sheet is unprotected; the
                    ' same password is later passed to Protect.
                    Dim str As Boolean = AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))

                    ' Stamps the active row with a second marker, then locks its range and fills
                    ' it yellow. Locking only takes effect once the sheet is protected again.
                    AppStartup.ArchiveSheet.Cells(row, 92).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.Yellow

                    ' Default permissions keep locked cells read-only while the fixed range just
                    ' unlocked stays editable.
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)

                Else

                    ' Same steps as the protected path. Protect is still called at the end, so the
                    ' sheet is protected after either branch.
                    AppStartup.ArchiveSheet.Cells(row, 92).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.Yellow

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)

                End If

                ' The data range is read after the active row is stamped, so its bottom edge is
                ' the last used row, and the new row goes directly beneath it.
                Dim sumdata As DevExpress.Spreadsheet.Range = AppStartup.ArchiveSheet.GetDataRange()
                Dim sum_row As Integer = sumdata.BottomRowIndex + 1
                ' Example: with BottomRowIndex 40, sum_row is 41 and the serial is Val of A41's
                ' shown text plus 1, so 17 becomes 18. Empty or non-numeric text gives Val 0, so
                ' the serial becomes 1.
                Dim sum As Double = Val(AppStartup.ArchiveSheet.Cells(sumdata.BottomRowIndex, 0).DisplayText) + 1
                ' Continuing the example, RowID becomes "42", the A1-style number of zero-based
                ' row 41.
                RowID = sum_row + 1

                ' Both row addresses are rebuilt for the new row, while the copy source still
                ' names the active row.
                MyDEducet302B_condi = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(48843) + RowID
                MyDEducet302B_yesno = StringDecoder.ReadString(48955)


                If AppStartup.ArchiveSheet.IsProtected = True Then
                    Dim str As Boolean = AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                    ' Pastes the active row's range into the same columns of the new row using the
                    ' Formulas paste mode. This comes before the serial and marker writes, so any
                    ' overlap with column A or the marker column ends with the values written
                    ' next.
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).CopyFrom(AppStartup.ArchiveSheet.Range(MyDEducet302BTDS_copy), DevExpress.Spreadsheet.PasteSpecial.Formulas)


                    ' Column A gets the running serial, and the marker column gets the value
                    ' tested at the top. With this new row active, a second run therefore shows
                    ' the message.
                    AppStartup.ArchiveSheet.Cells(sum_row, 0).SetValue(sum)
                    AppStartup.ArchiveSheet.Cells(sum_row, 92).SetValue(StringDecoder.ReadString(28087))

                    ' The new row is left editable and light green, the reverse of the yellow
                    ' locked row above it.
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False

                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.LightGreen

                    ' Restores protection so the new row's Locked=False setting takes effect.
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    ' Same append steps, without an initial unlock.
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).CopyFrom(AppStartup.ArchiveSheet.Range(MyDEducet302BTDS_copy), DevExpress.Spreadsheet.PasteSpecial.Formulas)


                    AppStartup.ArchiveSheet.Cells(sum_row, 0).SetValue(sum)
                    AppStartup.ArchiveSheet.Cells(sum_row, 92).SetValue(StringDecoder.ReadString(28087))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = False

                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.LightGreen

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)

                End If

                ' Ends the batch after the sheet has been protected again.
                AppStartup.SourceWorkbook.EndUpdate()
            Else

                Dim dialogResult As DialogResult
                ' Shown when the active row already carries the marker; the method then ends with
                ' the workbook unchanged.
                dialogResult = MessageBox.Show(StringDecoder.ReadString(48861))

            End If
            '///////////////////////   For CY 2018  END

            '///////////////////////   For CY 2013 - 2017  Start
        ElseIf Val(fyear) < 2018 And Val(fyear) >= 2013 Then
            ' Years 2013 to 2017 use another archive sheet, another middle address piece, another
            ' fixed unlocked range and marker column 59 (column BH); the steps match the branch
            ' above.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663))


            Dim row As Integer = SpreadsheetControl1.ActiveCell.RowIndex
            Dim RowID As String = row + 1

            Dim MyDEducet302B_condi As String = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(37012) + RowID

            Dim MyDEducet302B_yesno As String = StringDecoder.ReadString(48944)

            Dim MyDEducet302BTDS_copy As String = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(37012) + RowID


            ' Same marker test as above, on column 59.
            If AppStartup.ArchiveSheet.Cells(row, 59).DisplayText <> StringDecoder.ReadString(28087) Then


                AppStartup.SourceWorkbook.BeginUpdate()

                If AppStartup.ArchiveSheet.IsProtected = True Then
                    Dim str As Boolean = AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))

                    ' Stamps, locks and yellow-fills the active row exactly as in the later-year
                    ' branch.
                    AppStartup.ArchiveSheet.Cells(row, 59).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.Yellow

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else

                    AppStartup.ArchiveSheet.Cells(row, 59).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.Yellow

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)

                End If

                ' Append position again comes from the data range after the active row is stamped;
                ' the serial rule is the same.
                Dim sumdata As DevExpress.Spreadsheet.Range = AppStartup.ArchiveSheet.GetDataRange()
                Dim sum_row As Integer = sumdata.BottomRowIndex + 1
                Dim sum As Double = Val(AppStartup.ArchiveSheet.Cells(sumdata.BottomRowIndex, 0).DisplayText) + 1
                RowID = sum_row + 1

                MyDEducet302B_condi = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(37012) + RowID

                MyDEducet302B_yesno = StringDecoder.ReadString(48944)

                If AppStartup.ArchiveSheet.IsProtected = True Then
                    AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))

                    ' Formulas come from the active row's range, because the copy address was
                    ' built before RowID changed.
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).CopyFrom(AppStartup.ArchiveSheet.Range(MyDEducet302BTDS_copy), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(sum_row, 0).SetValue(sum)
                    ' Marks the new row in column 59 so it blocks a repeat run from that row.
                    AppStartup.ArchiveSheet.Cells(sum_row, 59).SetValue(StringDecoder.ReadString(28087))

                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False


                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.LightGreen

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).CopyFrom(AppStartup.ArchiveSheet.Range(MyDEducet302BTDS_copy), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(sum_row, 0).SetValue(sum)
                    AppStartup.ArchiveSheet.Cells(sum_row, 59).SetValue(StringDecoder.ReadString(28087))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = False

                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.LightGreen

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)

                End If

                ' Closes the batch opened for this branch.
                AppStartup.SourceWorkbook.EndUpdate()
            Else

                Dim dialogResult As DialogResult
                dialogResult = MessageBox.Show(StringDecoder.ReadString(48861))

            End If
            '///////////////////////   For CY 2013- 2017  END

            '///////////////////////   Before CY 2013  Start
        Else
            ' Years below 2013 use a third archive sheet, its own address pieces and marker column
            ' 27 (column AB).
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700))


            Dim row As Integer = SpreadsheetControl1.ActiveCell.RowIndex
            Dim RowID As String = row + 1

            Dim MyDEducet302B_condi As String = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(48827) + RowID

            Dim MyDEducet302B_yesno As String = StringDecoder.ReadString(48832)

            Dim MyDEducet302BTDS_copy As String = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(48827) + RowID


            ' Same marker test, on column 27.
            If AppStartup.ArchiveSheet.Cells(row, 27).DisplayText <> StringDecoder.ReadString(28087) Then


                AppStartup.SourceWorkbook.BeginUpdate()

                If AppStartup.ArchiveSheet.IsProtected = True Then
                    Dim str As Boolean = AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))

                    ' Stamps the active row, locks its range and fills it yellow before
                    ' re-protecting.
                    AppStartup.ArchiveSheet.Cells(row, 27).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.Yellow

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else

                    AppStartup.ArchiveSheet.Cells(row, 27).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.Yellow

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)

                End If

                ' The new row again goes below the last used row, with its serial one above column
                ' A of that row.
                Dim sumdata As DevExpress.Spreadsheet.Range = AppStartup.ArchiveSheet.GetDataRange()
                Dim sum_row As Integer = sumdata.BottomRowIndex + 1
                Dim sum As Double = Val(AppStartup.ArchiveSheet.Cells(sumdata.BottomRowIndex, 0).DisplayText) + 1
                RowID = sum_row + 1

                MyDEducet302B_condi = StringDecoder.ReadString(34644) + RowID + StringDecoder.ReadString(48827) + RowID

                MyDEducet302B_yesno = StringDecoder.ReadString(48832)

                If AppStartup.ArchiveSheet.IsProtected = True Then
                    AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))

                    ' Copies the active row's formulas into the new row before the serial and
                    ' marker are written.
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).CopyFrom(AppStartup.ArchiveSheet.Range(MyDEducet302BTDS_copy), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(sum_row, 0).SetValue(sum)
                    ' Column 27 gets the appended-row marker.
                    AppStartup.ArchiveSheet.Cells(sum_row, 27).SetValue(StringDecoder.ReadString(28087))

                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_yesno).Protection.Locked = False


                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.LightGreen

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).CopyFrom(AppStartup.ArchiveSheet.Range(MyDEducet302BTDS_copy), DevExpress.Spreadsheet.PasteSpecial.Formulas)
                    AppStartup.ArchiveSheet.Cells(sum_row, 0).SetValue(sum)
                    AppStartup.ArchiveSheet.Cells(sum_row, 27).SetValue(StringDecoder.ReadString(28087))
                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).Protection.Locked = False

                    AppStartup.ArchiveSheet.Range(MyDEducet302B_condi).FillColor = Color.LightGreen

                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)

                End If

                ' Closes the batch once the sheet is protected again.
                AppStartup.SourceWorkbook.EndUpdate()
            Else

                Dim dialogResult As DialogResult
                ' Same message as the other branches, shown only when the active row already has
                ' the marker.
                dialogResult = MessageBox.Show(StringDecoder.ReadString(48861))

            End If
            '///////////////////////   Before CY 2013  END

        End If

    End Sub

End Class
