' Handles a menu click that marks the active spreadsheet row in one of three worksheets and locks
' that row against editing. A four-character code from the shared data sheet picks the worksheet,
' the marker column and the address pieces, and each of the three branches then runs the same
' steps. The worksheet references live in shared AppStartup fields. SourceWorkbook is pointed at
' the control's document before any sheet is looked up, and ArchiveSheet is left pointing at the
' chosen sheet afterwards. The edits are wrapped in BeginUpdate and EndUpdate and end by
' protecting the sheet again, which is what makes the Locked flags take effect.
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ApplyProtectionByVersion(sender As Object, e As EventArgs) Handles DeleteMenuItem1.Click
        ' Reads the first four characters of the display text in row 31, column B (Cells is
        ' zero-based). Text shorter than four characters ends the command without changes. Val
        ' returns 0 for non-numeric text, so such codes fall to the final branch.
        If Len(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString) < 4 Then Exit Sub
        Dim myasscode As String = AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
        ' The sheet lookups below go through this shared field, so it must be set to the control's
        ' document first.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        ' A code of 2018 or above takes this branch. For example, "2015" goes to the middle
        ' branch, and "2012" or "1999" go to the last one.
        If Val(myasscode) >= 2018 Then
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(29630))
            ' RowIndex of the control's active cell is zero-based and is reused as a row index on
            ' ArchiveSheet, whichever sheet is on screen.
            Dim myrow As Integer = SpreadsheetControl1.ActiveCell.RowIndex
            ' Adding 1 gives the one-based number used in the text address, so index 9 becomes
            ' "10".
            Dim myrow1 As String = myrow + 1
            ' The row number is spliced in twice, so both ends of the address refer to the same
            ' row that Cells(myrow, ...) touches. Only the middle piece differs between the
            ' branches.
            Dim mycelladdress As String = StringDecoder.ReadString(34644) & myrow1 & StringDecoder.ReadString(48843) & myrow1
            ' This fixed address does not depend on the active row and is unlocked every time a
            ' row is locked.
            Dim mycelladdress1 As String = StringDecoder.ReadString(48850)
            ' Zero-based column 92 holds the row's marker. When it already shows the compared
            ' text, nothing is changed and a message is shown instead.
            If AppStartup.ArchiveSheet.Cells(myrow, 92).DisplayText <> StringDecoder.ReadString(28087) Then
                ' Changes are batched from here until the matching EndUpdate.
                AppStartup.SourceWorkbook.BeginUpdate()
                ' A protected sheet would refuse these edits, so it is first unprotected with the
                ' same password that Protect uses afterwards. Both inner paths then run identical
                ' steps.
                If AppStartup.ArchiveSheet.IsProtected Then
                    Dim up As Boolean = AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                    AppStartup.ArchiveSheet.Cells(myrow, 92).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(mycelladdress).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(mycelladdress1).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(mycelladdress).FillColor = Color.Yellow
                    ' Protecting with default permissions enforces the Locked flags just set,
                    ' leaving only unlocked cells editable. The sheet ends up protected whether or
                    ' not it started that way.
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                Else
                    AppStartup.ArchiveSheet.Cells(myrow, 92).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(mycelladdress).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(mycelladdress1).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(mycelladdress).FillColor = Color.Yellow
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                End If
                AppStartup.SourceWorkbook.EndUpdate()
            Else
                ' Shown when the marker column already holds the compared text.
                MessageBox.Show(StringDecoder.ReadString(48861))
            End If
        ElseIf Val(myasscode) < 2018 And Val(myasscode) >= 2013 Then
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(29663))
            Dim myrow As Integer = SpreadsheetControl1.ActiveCell.RowIndex
            Dim myrow1 As String = myrow + 1
            Dim mycelladdress As String = StringDecoder.ReadString(34644) & myrow1 & StringDecoder.ReadString(37012) & myrow1
            Dim mycelladdress1 As String = StringDecoder.ReadString(48944)
            ' Column 59 is the marker column for this sheet, and the check works the same way as
            ' for column 92 in the branch above.
            If AppStartup.ArchiveSheet.Cells(myrow, 59).DisplayText <> StringDecoder.ReadString(28087) Then
                AppStartup.SourceWorkbook.BeginUpdate()
                If AppStartup.ArchiveSheet.IsProtected Then
                    Dim up As Boolean = AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                    AppStartup.ArchiveSheet.Cells(myrow, 59).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(mycelladdress).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(mycelladdress1).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(mycelladdress).FillColor = Color.Yellow
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                Else
                    AppStartup.ArchiveSheet.Cells(myrow, 59).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(mycelladdress).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(mycelladdress1).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(mycelladdress).FillColor = Color.Yellow
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                End If
                AppStartup.SourceWorkbook.EndUpdate()
            Else
                MessageBox.Show(StringDecoder.ReadString(48861))
            End If
        Else
            ' Every remaining code, including any below 2013, uses this sheet with marker column
            ' 27.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets.Item(StringDecoder.ReadString(29700))
            Dim myrow As Integer = SpreadsheetControl1.ActiveCell.RowIndex
            Dim myrow1 As String = myrow + 1
            Dim mycelladdress As String = StringDecoder.ReadString(34644) & myrow1 & StringDecoder.ReadString(48827) & myrow1
            Dim mycelladdress1 As String = StringDecoder.ReadString(48832)
            If AppStartup.ArchiveSheet.Cells(myrow, 27).DisplayText <> StringDecoder.ReadString(28087) Then
                AppStartup.SourceWorkbook.BeginUpdate()
                If AppStartup.ArchiveSheet.IsProtected Then
                    AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
                    AppStartup.ArchiveSheet.Cells(myrow, 27).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(mycelladdress).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(mycelladdress1).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(mycelladdress).FillColor = Color.Yellow
                    ' As in the other branches, the sheet is protected again with the same
                    ' password after the edits.
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                Else
                    AppStartup.ArchiveSheet.Cells(myrow, 27).SetValue(StringDecoder.ReadString(28199))
                    AppStartup.ArchiveSheet.Range(mycelladdress).Protection.Locked = True
                    AppStartup.ArchiveSheet.Range(mycelladdress1).Protection.Locked = False
                    AppStartup.ArchiveSheet.Range(mycelladdress).FillColor = Color.Yellow
                    AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
                End If
                ' This closes the update batch opened above for the last branch.
                AppStartup.SourceWorkbook.EndUpdate()
            Else
                MessageBox.Show(StringDecoder.ReadString(48861))
            End If
        End If
    End Sub

    Private Sub InitializeComponent2()
    End Sub

End Class
