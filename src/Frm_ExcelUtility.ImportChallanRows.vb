' Copies the data rows of one named worksheet in the form's spreadsheet document into
' `_dataTable`, one DataRow per sheet row, stopping at the first row whose first column is blank.
' The table is prepared by InitializeTable, then filled field by field from fixed column
' positions. The layout depends on AppStartup.DownloadUrl: one value moves the second field to
' column 25 and shifts the tail fields right by one. A category field may fall back to
' LookupCategoryValue, and an amount is raised to MinimumAmount. Progress, logging and error
' reporting go through AppStartup.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System.Windows.Forms
Imports System.Text
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeTable must run before any row is built, because each NewRow call takes its columns
    ''' from `_dataTable`. The shared RowCount ends equal to the number of rows added.
    ''' </summary>
    Private Sub ImportChallanRows()
        Dim sql As New StringBuilder
        Call InitializeTable()

        ' `i` is declared outside the Try so the Catch can report it. If the failure happens
        ' before the loop starts, the reported value is 2.
        Dim i As Double = 2
        Dim imsgtime As Double = 1
        RunningTotal = 0
        RowCount = 0
        ' These assignments sit outside the Try, so a missing worksheet name fails here and the
        ' exception goes to the caller instead of the message boxes.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
        ' BottomRowIndex is zero-based, like the row argument of Cells, so it can be used directly
        ' as the loop bound.
        Dim lastRow As Integer = AppStartup.ReportSheet.GetDataRange().BottomRowIndex
        Try
            AppStartup.WriteLog(StringDecoder.ReadString(59662), StringDecoder.ReadString(52074), StringDecoder.ReadString(59755))
            Dim dRow As DataRow
            ' Rows are read from zero-based index 3, which is the fourth sheet row.
            For i = 3 To lastRow
                If Trim(AppStartup.ReportSheet.Cells(i, 0).DisplayText.ToString) = "" And Trim(AppStartup.ReportSheet.Cells(i, 1).DisplayText.ToString) = "" Then
                    Exit For
                End If
                ' A blank first column alone also ends the import, so any rows after a gap are
                ' never read.
                If Trim(AppStartup.ReportSheet.Cells(i, 0).DisplayText.ToString) = "" Then
                    Exit For
                End If
                AppStartup.ShowWaitMessage(StringDecoder.ReadString(59798) + CStr(lastRow) + StringDecoder.ReadString(35228) + CStr(RowCount))
                dRow = _dataTable.NewRow
                ' Val returns a Double from the leading number in the text and gives 0 for blank
                ' or non-numeric text. For example, "12.5 kg" gives 12.5 and "abc" gives 0.
                dRow(StringDecoder.ReadString(24119)) = (Val(AppStartup.ReportSheet.Cells(i, 0).DisplayText))
                ' The same DownloadUrl test is repeated below, and the two must stay in step. When
                ' it matches, column 25 feeds this field and the tail fields come from columns
                ' 26–30 instead of 25–29.
                If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                    dRow(StringDecoder.ReadString(52677)) = (AppStartup.ReportSheet.Cells(i, 25).DisplayText)
                Else
                    dRow(StringDecoder.ReadString(52677)) = (AppStartup.ReportSheet.Cells(i, 1).DisplayText)
                End If
                dRow(StringDecoder.ReadString(52692)) = (Val(AppStartup.ReportSheet.Cells(i, 2).DisplayText.ToString.Trim()))
                dRow(StringDecoder.ReadString(23733)) = Val(AppStartup.ReportSheet.Cells(i, 3).DisplayText.ToString.Trim())
                dRow(StringDecoder.ReadString(52717)) = (Val(AppStartup.ReportSheet.Cells(i, 4).DisplayText.ToString.Trim()))
                dRow(StringDecoder.ReadString(52744)) = (Val(AppStartup.ReportSheet.Cells(i, 5).DisplayText.ToString.Trim()))
                dRow(StringDecoder.ReadString(52779)) = (Val(AppStartup.ReportSheet.Cells(i, 6).DisplayText.ToString.Trim()))
                dRow(StringDecoder.ReadString(52820)) = (Val(AppStartup.ReportSheet.Cells(i, 7).DisplayText.ToString.Trim()))
                dRow(StringDecoder.ReadString(52835)) = (Val(AppStartup.ReportSheet.Cells(i, 8).DisplayText.ToString.Trim()))
                dRow(StringDecoder.ReadString(52888)) = (AppStartup.ReportSheet.Cells(i, 9).DisplayText)
                dRow(StringDecoder.ReadString(52911)) = (AppStartup.ReportSheet.Cells(i, 10).DisplayText)
                dRow(StringDecoder.ReadString(52926)) = (AppStartup.ReportSheet.Cells(i, 11).DisplayText)
                dRow(StringDecoder.ReadString(52973)) = (AppStartup.ReportSheet.Cells(i, 12).DisplayText)
                ' `If(x, "")` stores an empty string when DisplayText is Nothing rather than
                ' leaving the field null.
                dRow(StringDecoder.ReadString(53034)) = (If(AppStartup.ReportSheet.Cells(i, 13).DisplayText, ""))
                dRow(StringDecoder.ReadString(53061)) = (If(AppStartup.ReportSheet.Cells(i, 14).DisplayText, ""))
                dRow(StringDecoder.ReadString(24065)) = (If(AppStartup.ReportSheet.Cells(i, 15).DisplayText, ""))
                dRow(StringDecoder.ReadString(53096)) = (If(AppStartup.ReportSheet.Cells(i, 16).DisplayText, ""))
                dRow(StringDecoder.ReadString(53115)) = (Val(If(AppStartup.ReportSheet.Cells(i, 17).DisplayText, "")))
                dRow(StringDecoder.ReadString(53140)) = (Val(If(AppStartup.ReportSheet.Cells(i, 18).DisplayText.ToString.Trim(), "")))
                dRow(StringDecoder.ReadString(53173)) = (Val(If(AppStartup.ReportSheet.Cells(i, 19).DisplayText.ToString.Trim(), "")))
                dRow(StringDecoder.ReadString(53218)) = (Val(If(AppStartup.ReportSheet.Cells(i, 20).DisplayText.ToString.Trim(), "")))
                dRow(StringDecoder.ReadString(53285)) = (Val(If(AppStartup.ReportSheet.Cells(i, 21).DisplayText.ToString.Trim(), "")))
                dRow(StringDecoder.ReadString(53314)) = (Val(If(AppStartup.ReportSheet.Cells(i, 22).DisplayText.ToString.Trim(), "")))
                dRow(StringDecoder.ReadString(53337)) = (Val(If(AppStartup.ReportSheet.Cells(i, 23).DisplayText.ToString.Trim(), "")))
                dRow(StringDecoder.ReadString(53396)) = (Val(If(AppStartup.ReportSheet.Cells(i, 24).DisplayText.ToString.Trim(), "")))
                ' In this branch, column 25 has already been used for the second field, so every
                ' tail field reads one column further right.
                If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                    dRow(StringDecoder.ReadString(53457)) = (Val(If(AppStartup.ReportSheet.Cells(i, 26).DisplayText.ToString.Trim(), "")))
                    dRow(StringDecoder.ReadString(53500)) = (AppStartup.ReportSheet.Cells(i, 27).DisplayText)
                    dRow(StringDecoder.ReadString(53523)) = (AppStartup.ReportSheet.Cells(i, 28).DisplayText)
                    dRow(StringDecoder.ReadString(53578)) = (AppStartup.ReportSheet.Cells(i, 29).DisplayText)
                    ' At 2010 or above, the category is always the trimmed, upper-cased cell, even
                    ' when it is blank. Below 2010, a blank cell is replaced by
                    ' LookupCategoryValue applied to the row's first-column number.
                    If AppStartup.VersionText >= 2010 Then
                        dRow(StringDecoder.ReadString(53621)) = ((AppStartup.ReportSheet.Cells(i, 30).DisplayText).Trim.ToUpper)
                    Else
                        If AppStartup.ReportSheet.Cells(i, 30).DisplayText.Trim.ToUpper = "" Then
                            dRow(StringDecoder.ReadString(53621)) = (LookupCategoryValue(Val(AppStartup.ReportSheet.Cells(i, 0).DisplayText)))
                        Else
                            dRow(StringDecoder.ReadString(53621)) = ((AppStartup.ReportSheet.Cells(i, 30).DisplayText).Trim.ToUpper)
                        End If
                    End If
                Else
                    dRow(StringDecoder.ReadString(53457)) = (Val(If(AppStartup.ReportSheet.Cells(i, 25).DisplayText.ToString.Trim(), "")))
                    dRow(StringDecoder.ReadString(53500)) = (AppStartup.ReportSheet.Cells(i, 26).DisplayText)
                    dRow(StringDecoder.ReadString(53523)) = (AppStartup.ReportSheet.Cells(i, 27).DisplayText)
                    dRow(StringDecoder.ReadString(53578)) = (AppStartup.ReportSheet.Cells(i, 28).DisplayText)
                    If AppStartup.VersionText >= 2010 Then
                        dRow(StringDecoder.ReadString(53621)) = AppStartup.ReportSheet.Cells(i, 29).DisplayText.Trim.ToUpper
                    Else
                        If AppStartup.ReportSheet.Cells(i, 29).DisplayText.Trim.ToUpper = "" Then
                            dRow(StringDecoder.ReadString(53621)) = LookupCategoryValue(Val((AppStartup.ReportSheet.Cells(i, 0).DisplayText)))
                        Else
                            dRow(StringDecoder.ReadString(53621)) = AppStartup.ReportSheet.Cells(i, 29).DisplayText.Trim.ToUpper
                        End If
                    End If
                End If
                ' Columns 46, 47 and 49 are fixed and do not shift with the DownloadUrl layout.
                dRow(StringDecoder.ReadString(53646)) = (Val(AppStartup.ReportSheet.Cells(i, 49).DisplayText))
                dRow(StringDecoder.ReadString(53667)) = (Val(AppStartup.ReportSheet.Cells(i, 46).DisplayText))
                dRow(StringDecoder.ReadString(53700)) = (AppStartup.ReportSheet.Cells(i, 47).DisplayText)
                ' The amount is floored at MinimumAmount. With MinimumAmount 100, a cell showing
                ' 75 is stored as 100. A blank cell reads as 0, so it is raised as well whenever
                ' MinimumAmount is positive.
                If Val(AppStartup.ReportSheet.Cells(i, 46).DisplayText) < MinimumAmount Then
                    dRow(StringDecoder.ReadString(53667)) = MinimumAmount

                End If

                ' RowCount advances only after the row is added, so the progress message shows the
                ' rows completed before the current one.
                _dataTable.Rows.Add(dRow)

                RowCount += 1
            Next
            ' AcceptChanges sets the added rows to Unchanged, so later GetChanges or adapter
            ' updates will not see them as new.
            If lastRow > 0 Then
                _dataTable.AcceptChanges()
            End If

            AppStartup.WriteLog(StringDecoder.ReadString(59875), StringDecoder.ReadString(52074), StringDecoder.ReadString(59755))

        Catch ex As Exception
            ' Rows added before the failure stay in `_dataTable` with state Added, because
            ' AcceptChanges is skipped on this path. The exception is not rethrown, so the caller
            ' continues.
            MsgBox(StringDecoder.ReadString(34683) + CStr(i) + StringDecoder.ReadString(52267) + CStr(imsgtime))
            MsgBox(ex.Message.ToString)
            ' This method closes the wait message only on the error path.
            AppStartup.CloseWaitMessage()
        End Try
    End Sub
End Class
