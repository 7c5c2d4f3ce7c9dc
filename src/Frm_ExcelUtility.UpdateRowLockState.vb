' Unlocks part of the spreadsheet row under the active cell for editing when the menu item is
' clicked. The handler first points the shared workbook fields at this control's document and at a
' worksheet named from a resource. It then picks one of four form-type branches, and inside each
' branch one of two cases based on the text in column index 47 of that row. A matching case writes
' a resource value into column index 29 or 30, unlocks and colours one or two ranges of the row,
' and re-protects the sheet with a resource password. Each edit runs between BeginUpdate and
' EndUpdate, and any exception ends in a message box showing its text.
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each click of ModifyChallanMenuItem1 and ignores sender and e, working only from the
    ''' active cell's row. If the form type or the column-47 text matches none of the compared
    ''' resource strings, the handler sets the shared fields but makes no change to the sheet and
    ''' shows no message.
    ''' </summary>
    Private Sub UpdateRowLockState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModifyChallanMenuItem1.Click

        Try

            ' oDoc and oSheet are shared fields on AppHelper.ExcelWorkbook, so code that reads
            ' them after this handler sees this control's document and the worksheet chosen below.
            AppHelper.ExcelWorkbook.oDoc = SpreadsheetControl1.Document

            ' Every later read and write goes to this named sheet, while the row index comes from
            ' the control's active cell, so the two are assumed to refer to the same sheet.
            AppHelper.ExcelWorkbook.oSheet = AppHelper.ExcelWorkbook.oDoc.Worksheets(AppHelper.StringResources.GetString(29510))

            Dim aRowInx As Integer

            ' RowIndex is zero-based, and it is passed unchanged to Cells(row, column), which is
            ' also zero-based, so cell access needs no adjustment.
            aRowInx = SpreadsheetControl1.ActiveCell.RowIndex

            Dim aRowInx1 As Integer

            ' One-based row number for the A1-style range text. For example, active row index 4
            ' gives aRowInx1 = 5, so each range string below becomes a resource piece, 5, another
            ' resource piece and 5 again.
            aRowInx1 = aRowInx + 1

            ' Set inside the branches. Some inner cases rebuild it, so its final value depends on
            ' both the form type and the column-47 text.
            Dim ColRg As String = ""

            ' The four form-type strings are tested in order with plain string equality, so only
            ' the first match runs. A form type that matches none of them skips all sheet changes.
            If AppHelper.ExcelWorkbook.FormType = AppHelper.StringResources.GetString(18055) Then

                ColRg = AppHelper.StringResources.GetString(34644) & aRowInx1 & AppHelper.StringResources.GetString(49595) & aRowInx1

                ' DisplayText is the formatted text as shown in the cell, not its raw value, so
                ' the comparisons below depend on the cell's number format as well as its content.
                Dim cValP_DED10 As String = AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 47).DisplayText

                ' In the first case, one range is unlocked and no message follows. The second case
                ' further down rebuilds the range and shows a message.
                If cValP_DED10 = AppHelper.StringResources.GetString(29815) Then

                    ' BeginUpdate batches the changes below so the control does not redraw after
                    ' each step. The Finally block pairs it with EndUpdate even when a step
                    ' throws.
                    AppHelper.ExcelWorkbook.oDoc.BeginUpdate()

                    Try

                    ' Both arms make the same writes. The only difference is that a protected
                    ' sheet is first unprotected with the resource password. Both arms end by
                    ' protecting the sheet, so it finishes protected whichever state it started
                    ' in.
                    If AppHelper.ExcelWorkbook.oSheet.IsProtected Then

                        ' Protection is lifted before the value write and the lock and colour
                        ' changes, so all of them are made on an unprotected sheet.
                        AppHelper.ExcelWorkbook.oSheet.Unprotect(AppHelper.StringResources.GetString(31643))

                        ' Column index 29 of the active row receives the resource value. The
                        ' fourth form type writes to index 30 instead.
                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        ' Clearing Locked takes effect once the sheet is protected again: the
                        ' range then stays editable while cells still marked locked do not.
                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        ' The yellow fill marks the range that has just been unlocked.
                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        ' Protection is restored with the same resource password and default
                        ' permissions, so any later Unprotect call must use that same password.
                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    Else

                        ' The sheet was already unprotected here, so no password is needed before
                        ' the writes, yet it is still protected at the end.
                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    End If

                    Finally

                    ' If a step throws after Unprotect and before Protect, the sheet would
                    ' otherwise stay open, so this check protects it before the exception reaches
                    ' the outer Catch. After a normal run, IsProtected is already True and nothing
                    ' is repeated.
                    If Not AppHelper.ExcelWorkbook.oSheet.IsProtected Then AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    ' Ends the batch started by BeginUpdate. Skipping this would leave the
                    ' document's update batch open.
                    AppHelper.ExcelWorkbook.oDoc.EndUpdate()

                    End Try

                ElseIf cValP_DED10 = AppHelper.StringResources.GetString(29797) Then

                    ' The second case replaces the range, using a different resource for the start
                    ' piece and another for the end piece, around the same one-based row number.
                    ColRg = AppHelper.StringResources.GetString(29815) & aRowInx1 & AppHelper.StringResources.GetString(36612) & aRowInx1

                    AppHelper.ExcelWorkbook.oDoc.BeginUpdate()

                    Try

                    If AppHelper.ExcelWorkbook.oSheet.IsProtected Then

                        AppHelper.ExcelWorkbook.oSheet.Unprotect(AppHelper.StringResources.GetString(31643))

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    Else

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    End If

                    Finally

                    If Not AppHelper.ExcelWorkbook.oSheet.IsProtected Then AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    AppHelper.ExcelWorkbook.oDoc.EndUpdate()

                    End Try

                    Dim bOk3 As MsgBoxResult

                    ' This message appears only when the second case finishes without an
                    ' exception. An exception skips it and goes to the outer Catch instead.
                    bOk3 = MsgBox(AppHelper.StringResources.GetString(49783),,)

                End If

            ElseIf AppHelper.ExcelWorkbook.FormType = AppHelper.StringResources.GetString(29164) Then

                ' The second form type uses the same start piece as the first but a different end
                ' piece for its range.
                ColRg = AppHelper.StringResources.GetString(34644) & aRowInx1 & AppHelper.StringResources.GetString(49778) & aRowInx1

                ' As before, the case is chosen from the displayed text of column index 47 in the
                ' active row.
                Dim cValP_DED12 As String = AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 47).DisplayText

                If cValP_DED12 = AppHelper.StringResources.GetString(29815) Then

                    AppHelper.ExcelWorkbook.oDoc.BeginUpdate()

                    Try

                    If AppHelper.ExcelWorkbook.oSheet.IsProtected Then

                        AppHelper.ExcelWorkbook.oSheet.Unprotect(AppHelper.StringResources.GetString(31643))

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    Else

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    End If

                    Finally

                    If Not AppHelper.ExcelWorkbook.oSheet.IsProtected Then AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    AppHelper.ExcelWorkbook.oDoc.EndUpdate()

                    End Try

                ElseIf cValP_DED12 = AppHelper.StringResources.GetString(29797) Then

                    ' This case opens two ranges of the same row, ColRg and ColRg12, each built
                    ' from its own pair of resource pieces around the one-based row number.
                    ColRg = AppHelper.StringResources.GetString(50081) & aRowInx1 & AppHelper.StringResources.GetString(50084) & aRowInx1

                    Dim ColRg12 As String = AppHelper.StringResources.GetString(34641) & aRowInx1 & AppHelper.StringResources.GetString(50089) & aRowInx1

                    AppHelper.ExcelWorkbook.oDoc.BeginUpdate()

                    Try

                    If AppHelper.ExcelWorkbook.oSheet.IsProtected Then

                        AppHelper.ExcelWorkbook.oSheet.Unprotect(AppHelper.StringResources.GetString(31643))

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        ' Both ranges get the same unlock and yellow fill before protection is
                        ' restored.
                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    Else

                        ' The unprotected arm handles the two ranges in the opposite order.
                        ' Because each range is set on its own, the result is the same.
                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    End If

                    Finally

                    ' This re-protects the sheet if an exception interrupted either range change
                    ' after Unprotect.
                    If Not AppHelper.ExcelWorkbook.oSheet.IsProtected Then AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    AppHelper.ExcelWorkbook.oDoc.EndUpdate()

                    End Try

                    Dim bOk3 As MsgBoxResult

                    ' As in the first form type, only the second case ends with this message.
                    bOk3 = MsgBox(AppHelper.StringResources.GetString(49783),,)

                End If


            ElseIf AppHelper.ExcelWorkbook.FormType = AppHelper.StringResources.GetString(29157) Then

                ' The third form type builds its ranges from the same resources and writes the
                ' same column as the second, so both make identical sheet changes. Only the
                ' compared form-type string differs.
                ColRg = AppHelper.StringResources.GetString(34644) & aRowInx1 & AppHelper.StringResources.GetString(49778) & aRowInx1

                Dim cValP_DED13 As String = AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 47).DisplayText

                If cValP_DED13 = AppHelper.StringResources.GetString(29815) Then

                    AppHelper.ExcelWorkbook.oDoc.BeginUpdate()

                    Try

                    If AppHelper.ExcelWorkbook.oSheet.IsProtected Then

                        AppHelper.ExcelWorkbook.oSheet.Unprotect(AppHelper.StringResources.GetString(31643))

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    Else

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    End If

                    Finally

                    If Not AppHelper.ExcelWorkbook.oSheet.IsProtected Then AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    AppHelper.ExcelWorkbook.oDoc.EndUpdate()

                    End Try

                ElseIf cValP_DED13 = AppHelper.StringResources.GetString(29797) Then

                    ' The same two ranges as the second form type's second case.
                    ColRg = AppHelper.StringResources.GetString(50081) & aRowInx1 & AppHelper.StringResources.GetString(50084) & aRowInx1

                    Dim ColRg12 As String = AppHelper.StringResources.GetString(34641) & aRowInx1 & AppHelper.StringResources.GetString(50089) & aRowInx1

                    AppHelper.ExcelWorkbook.oDoc.BeginUpdate()

                    Try

                    If AppHelper.ExcelWorkbook.oSheet.IsProtected Then

                        AppHelper.ExcelWorkbook.oSheet.Unprotect(AppHelper.StringResources.GetString(31643))

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    Else

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 29).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    End If

                    Finally

                    If Not AppHelper.ExcelWorkbook.oSheet.IsProtected Then AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    AppHelper.ExcelWorkbook.oDoc.EndUpdate()

                    End Try

                    Dim bOk3 As MsgBoxResult

                    bOk3 = MsgBox(AppHelper.StringResources.GetString(49783),,)

                End If

            ElseIf AppHelper.ExcelWorkbook.FormType = AppHelper.StringResources.GetString(29148) Then

                ' The fourth form type uses yet another end piece for its first-case range and
                ' writes to column index 30 rather than 29.
                ColRg = AppHelper.StringResources.GetString(34644) & aRowInx1 & AppHelper.StringResources.GetString(48827) & aRowInx1

                Dim cValP_DED14 As String = AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 47).DisplayText

                If cValP_DED14 = AppHelper.StringResources.GetString(29815) Then

                    AppHelper.ExcelWorkbook.oDoc.BeginUpdate()

                    Try

                    If AppHelper.ExcelWorkbook.oSheet.IsProtected Then

                        AppHelper.ExcelWorkbook.oSheet.Unprotect(AppHelper.StringResources.GetString(31643))

                        ' Column index 30 is used here, unlike in the other three form types.
                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 30).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    Else

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 30).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    End If

                    Finally

                    If Not AppHelper.ExcelWorkbook.oSheet.IsProtected Then AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    AppHelper.ExcelWorkbook.oDoc.EndUpdate()

                    End Try

                ElseIf cValP_DED14 = AppHelper.StringResources.GetString(29797) Then

                    ' The second case reuses the two ranges built by the second and third form
                    ' types.
                    ColRg = AppHelper.StringResources.GetString(50081) & aRowInx1 & AppHelper.StringResources.GetString(50084) & aRowInx1

                    Dim ColRg12 As String = AppHelper.StringResources.GetString(34641) & aRowInx1 & AppHelper.StringResources.GetString(50089) & aRowInx1

                    AppHelper.ExcelWorkbook.oDoc.BeginUpdate()

                    Try

                    If AppHelper.ExcelWorkbook.oSheet.IsProtected Then

                        AppHelper.ExcelWorkbook.oSheet.Unprotect(AppHelper.StringResources.GetString(31643))

                        ' Column index 30 again, with both ranges unlocked and coloured before
                        ' protection is restored.
                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 30).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    Else

                        AppHelper.ExcelWorkbook.oSheet.Cells(aRowInx, 30).SetValue(AppHelper.StringResources.GetString(28448))

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg12).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).Protection.Locked = False

                        AppHelper.ExcelWorkbook.oSheet.Range(ColRg).FillColor = Color.Yellow

                        AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    End If

                    Finally

                    ' As in every other case, the sheet is re-protected and the update batch
                    ' closed before any exception leaves this block.
                    If Not AppHelper.ExcelWorkbook.oSheet.IsProtected Then AppHelper.ExcelWorkbook.oSheet.Protect(AppHelper.StringResources.GetString(31643), WorksheetProtectionPermissions.Default)

                    AppHelper.ExcelWorkbook.oDoc.EndUpdate()

                    End Try

                    Dim bOk3 As MsgBoxResult

                    ' The message follows only a second case that completes without an exception.
                    bOk3 = MsgBox(AppHelper.StringResources.GetString(49783),,)

                End If

            End If

        Catch ex As Exception

            ' Exceptions from any step above arrive here, including those that passed through an
            ' inner Finally after it re-protected the sheet and ended the update. The user sees
            ' only the exception message and the handler returns.
            Dim bOk3 As MsgBoxResult

            bOk3 = MsgBox(ex.Message.ToString,,)

        End Try

    End Sub


End Class
