' Marks the worksheet row under the active cell as edited and opens selected cells on that row for
' editing. The click handler reads the active row and picks a branch by matching
' AppStartup.DownloadUrl against decoded strings. Each branch builds range addresses for that row,
' writes a decoded value into one flag column and unlocks and fills yellow its ranges on
' AppStartup.SummarySheet. It then reapplies sheet protection. All edits sit between BeginUpdate
' and EndUpdate on AppStartup.SourceWorkbook, and a Finally block makes sure EndUpdate runs even
' when an edit throws.
Imports DevExpress.Spreadsheet
Imports D = DevExpress.Utils
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each click of ModifyDeducteeMenuItem1 and acts only on the row of
    ''' SpreadsheetControl1's active cell, not on the whole selection.
    ''' </summary>
    Private Sub HighlightEditableCells(sender As Object, e As EventArgs) Handles ModifyDeducteeMenuItem1.Click
        ' RowIndex is zero-based, so it can be passed straight to Cells(row, column), which also
        ' counts from zero.
        Dim rw As Integer = SpreadsheetControl1.ActiveCell.RowIndex
        ' A1-style addresses count rows from one, so the index gets one added. For example,
        ' RowIndex 4 gives strrw "5".
        Dim strrw As String = CStr(rw + 1)

        Dim Sq_cell As String = ""
        Dim Sq_cell1 As String = ""
        Dim Sq_cell2 As String = ""
        ' Has no Case Else, so a DownloadUrl that matches none of the four decoded strings leaves
        ' the sheet and its protection untouched.
        Select Case AppStartup.DownloadUrl
            Case StringDecoder.ReadString(18055)
                ' Each address joins a decoded prefix, the row number, a decoded middle part and
                ' the row number again. Both row parts are the same, so the range stays on the
                ' active row. With strrw "5" the result is prefix & "5" & middle & "5".
                Sq_cell = StringDecoder.ReadString(34644) & strrw & StringDecoder.ReadString(49244) & strrw
                Sq_cell1 = StringDecoder.ReadString(29797) & strrw & StringDecoder.ReadString(36335) & strrw
                ' Suspends workbook updates so the several cell edits below are applied together.
                ' The Finally block pairs this call with EndUpdate.
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    ' The protected and unprotected branches do the same cell work. The protected
                    ' branch first lifts protection so that the value write and the changes to
                    ' Locked and fill are made on an unprotected sheet.
                    If AppStartup.SummarySheet.IsProtected Then
                        ' Uses the same decoded string as the later Protect calls, so the
                        ' protection removed here matches the protection put back.
                        AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                        ' Column index 21 is zero-based, so it is column V. The decoded value is
                        ' written into the active row there, and later branches use other columns.
                        AppStartup.SummarySheet.Cells(rw, 21).SetValue(StringDecoder.ReadString(28448))

                        ' Unlocking does not take effect until the sheet is protected again at the
                        ' end of the branch. Until then, every cell on the sheet can be edited.
                        AppStartup.SummarySheet.Range(Sq_cell).Protection.Locked = False
                        ' The yellow fill shows the user which cells on the row are now open for
                        ' input.
                        AppStartup.SummarySheet.Range(Sq_cell).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell1).FillColor = Color.Yellow

                        ' Protects the sheet again with default permissions, so only the ranges
                        ' unlocked above stay editable. The unprotected branch also calls Protect,
                        ' so a sheet that started out unprotected ends up protected.
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    Else
                        ' No Unprotect call is made here because IsProtected was false.
                        AppStartup.SummarySheet.Cells(rw, 21).SetValue(StringDecoder.ReadString(28448))

                        AppStartup.SummarySheet.Range(Sq_cell).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell1).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                Finally
                    ' Always runs, even when a range address or an edit throws, so the workbook is
                    ' never left in the suspended-update state.
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            ' From this branch on, the row value is written to column index 27, which is column
            ' AB, and three ranges are unlocked instead of two.
            Case StringDecoder.ReadString(29164)
                Sq_cell = StringDecoder.ReadString(34644) & strrw & StringDecoder.ReadString(49249) & strrw
                Sq_cell1 = StringDecoder.ReadString(34674) & strrw & StringDecoder.ReadString(36612) & strrw
                ' This third range uses prefixes that differ from those of the next two branches.
                ' The first two ranges are built the same way as in the next branch.
                Sq_cell2 = StringDecoder.ReadString(49213) & strrw & StringDecoder.ReadString(49218) & strrw
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    If AppStartup.SummarySheet.IsProtected Then
                        ' Keeps the Boolean result of Unprotect in a local variable, and nothing
                        ' in this method reads it.
                        Dim rtn As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                        AppStartup.SummarySheet.Cells(rw, 27).SetValue(StringDecoder.ReadString(28448))

                        AppStartup.SummarySheet.Range(Sq_cell).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell1).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell2).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell2).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.SummarySheet.Cells(rw, 27).SetValue(StringDecoder.ReadString(28448))

                        AppStartup.SummarySheet.Range(Sq_cell).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell1).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell2).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell2).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            ' Writes to the same column and builds the first two ranges the same way as the branch
            ' above. Only the third range address differs.
            Case StringDecoder.ReadString(29157)
                Sq_cell = StringDecoder.ReadString(34644) & strrw & StringDecoder.ReadString(49249) & strrw
                Sq_cell1 = StringDecoder.ReadString(34674) & strrw & StringDecoder.ReadString(36612) & strrw
                ' Declared inside the Case, so its scope is limited to this branch rather than
                ' shared with Sq_cell2.
                Dim Sq_cell12 As String = StringDecoder.ReadString(49225) & strrw & StringDecoder.ReadString(49230) & strrw
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    If AppStartup.SummarySheet.IsProtected Then
                        Dim rtn As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                        AppStartup.SummarySheet.Cells(rw, 27).SetValue(StringDecoder.ReadString(28448))

                        AppStartup.SummarySheet.Range(Sq_cell).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell1).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell12).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell12).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.SummarySheet.Cells(rw, 27).SetValue(StringDecoder.ReadString(28448))

                        AppStartup.SummarySheet.Range(Sq_cell).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell1).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell12).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell12).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
            ' Writes the row value to column index 28, which is column AC, and builds all three
            ' ranges from its own mix of prefixes and middle parts.
            Case StringDecoder.ReadString(29148)
                Sq_cell = StringDecoder.ReadString(34644) & strrw & StringDecoder.ReadString(49254) & strrw
                Sq_cell1 = StringDecoder.ReadString(49213) & strrw & StringDecoder.ReadString(49237) & strrw
                ' Shares its middle part with Sq_cell1 of the two branches above but uses a
                ' different starting prefix.
                Dim Sq_cell11 As String = StringDecoder.ReadString(29815) & strrw & StringDecoder.ReadString(36612) & strrw
                AppStartup.SourceWorkbook.BeginUpdate()
                Try
                    If AppStartup.SummarySheet.IsProtected Then
                        Dim rtn As Boolean = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                        AppStartup.SummarySheet.Cells(rw, 28).SetValue(StringDecoder.ReadString(28448))

                        AppStartup.SummarySheet.Range(Sq_cell).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell1).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell11).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell11).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    Else
                        AppStartup.SummarySheet.Cells(rw, 28).SetValue(StringDecoder.ReadString(28448))

                        AppStartup.SummarySheet.Range(Sq_cell).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell1).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell1).FillColor = Color.Yellow

                        AppStartup.SummarySheet.Range(Sq_cell11).Protection.Locked = False
                        AppStartup.SummarySheet.Range(Sq_cell11).FillColor = Color.Yellow

                        ' Protection is always reapplied, whichever way the branch started, so
                        ' every path through a matched Case leaves SummarySheet protected.
                        AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                    End If
                Finally
                    AppStartup.SourceWorkbook.EndUpdate()
                End Try
        End Select
    End Sub

End Class
