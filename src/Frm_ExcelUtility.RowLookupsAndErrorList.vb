' Supports the form's spreadsheet checks. It decides whether summary rows are flagged, either
' through _lookupMap or through a zero amount in a column chosen by AppStartup.DownloadUrl. It
' matches codes between the summary sheet and "Sheet2", runs license verification on a background
' worker, and appends entries to the error list view. The methods share state through AppStartup.
' LookupRelatedValue reassigns SourceWorkbook from the spreadsheet control, and FindNameByCode
' reads it, so FindNameByCode needs SourceWorkbook set beforehand.
Imports System.ComponentModel
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Function IsFlaggedCell(ByVal row As Double, ByVal col As Double) As Boolean
        Dim RslCheck As Boolean
        RslCheck = False
        Dim SrNo As Integer = 0
        ' Val reads the leading number of the displayed text, so "12abc" gives 12 and non-numeric
        ' text gives 0.
        SrNo = Val(AppStartup.SummarySheet.Cells(row, col).DisplayText)
        ' The match is against the map's values, not its keys.
        If _lookupMap.ContainsValue(SrNo) Then
            RslCheck = True
        End If

        ' The amount column depends on the mode: 10 for EXPENSE, 16 for INCOME and 13 otherwise.
        ' An empty or non-numeric amount evaluates to 0, so that row counts as flagged even when
        ' the map has no match.
        If AppStartup.DownloadUrl = "EXPENSE" Then
            If Val(AppStartup.SummarySheet.Cells(row, 10).Value.ToString()) = 0 Then

                Return True

            End If
        ElseIf AppStartup.DownloadUrl = "INCOME" Then
            If Val(AppStartup.SummarySheet.Cells(row, 16).Value.ToString()) = 0 Then

                Return True

            End If
        Else
            If Val(AppStartup.SummarySheet.Cells(row, 13).Value.ToString()) = 0 Then

                Return True

            End If
        End If

        Return RslCheck
    End Function

    ''' <summary>
    ''' The row number itself is matched against the map. The amount is read from the row at
    ''' LicenseValidator.RetryCount, not from the row passed in.
    ''' </summary>
    Private Function IsFlaggedRow(ByVal row As Double) As Boolean
        Dim RslCheck As Boolean
        RslCheck = False

        If _lookupMap.ContainsValue(row) Then
            RslCheck = True
        End If

        If AppStartup.DownloadUrl = "EXPENSE" Then
            If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 10).Value.ToString()) = 0 Then

                Return True

            End If
        ElseIf AppStartup.DownloadUrl = "INCOME" Then
            If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).Value.ToString()) = 0 Then

                Return True

            End If
        Else
            If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 13).Value.ToString()) = 0 Then

                Return True

            End If
        End If

        Return RslCheck
    End Function


    Private Sub OpenFileMerger(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMergingToolStripMenuItem.Click

        AppStartup.FileMergerForm = New FrmFileMerger
        AppStartup.FileMergerForm.ShowDialog()

    End Sub

    Private Function FindNameByCode(ByVal ID As Double) As String

        Dim SrNo As String = ""
        Try

            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets("Sheet2")

            ' BottomRowIndex is zero-based. Adding 1 extends the scan one index past it, and the
            ' scan starts at index 2.
            Dim rowCount As Integer = AppStartup.ReportSheet.GetDataRange().BottomRowIndex
            rowCount = rowCount + 1
            ' EXPENSE codes are matched in column 12 and all other modes in column 13. The first
            ' match returns column 0 of its row.
            If AppStartup.DownloadUrl = "EXPENSE" Then
                For i As Integer = 2 To rowCount
                    If Val(AppStartup.ReportSheet.Cells(i, 12).Value.ToString()) = ID Then
                        SrNo = AppStartup.ReportSheet.Cells(i, 0).Value.ToString
                        Exit For
                    End If
                Next
            Else
                For i As Integer = 2 To rowCount
                    If Val(AppStartup.ReportSheet.Cells(i, 13).Value.ToString()) = ID Then
                        SrNo = AppStartup.ReportSheet.Cells(i, 0).Value.ToString
                        Exit For
                    End If
                Next
            End If
            Return SrNo
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

        Return SrNo
    End Function
    Private Sub RunBackgroundLoad(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BkgdworkerBlockCd.DoWork

        Try
            ' _dataLoaded becomes True only when verification succeeds. Any exception is
            ' swallowed, and the flag keeps its earlier value.
            If LicenseValidator.VerifyLicenseFile(LicenseValidator.LastErrorText) Then
                _dataLoaded = True
            End If

        Catch ex As Exception

        End Try

    End Sub
    Private Function LookupRelatedValue(ByVal row As Double, ByVal col As Double) As String
        Dim SrNo As String = ""
        ' Resetting the shared workbook here changes what FindNameByCode later reads.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets("Sheet2")
        ' The scan runs from index 2 to BottomRowIndex inclusive. The summary cell is compared
        ' with column 0, and column 10 of the first matching row is returned, or "" if none
        ' matches.
        For i As Integer = 2 To AppStartup.ReportSheet.GetDataRange().BottomRowIndex
            If Val(AppStartup.SummarySheet.Cells(row, col).Value.ToString()) = Val(AppStartup.ReportSheet.Cells(i, 0).Value.ToString()) Then
                SrNo = AppStartup.ReportSheet.Cells(i, 10).Value.ToString()
                Exit For
            End If
        Next
        Return SrNo
    End Function
    Private Sub AddErrorListItem(ByVal StrErrorType As String, ByVal row As Integer, ByVal StrRemark As String, ByVal BearerName As String, ByVal AccountNo As String, ByVal IFSCCode As String)
        Dim i As Integer

        ' Serial numbers continue from the current count, so the first entry is "1" and the third
        ' is "3".
        i = LVErrorList.Items.Count + 1

        Dim lvi As ListViewItem
        Dim lvsiRow As ListViewItem.ListViewSubItem, _
           lvsiRemark As ListViewItem.ListViewSubItem, _
           lvsiAccountNo As ListViewItem.ListViewSubItem
        lvi = LVErrorList.Items.Add(i.ToString)

        ' Sub-items are added in column order: error type, row, remark, bearer name, account
        ' number and IFSC code.
        lvi.SubItems.Add(StrErrorType)
        lvsiRow = lvi.SubItems.Add(row.ToString)
        lvsiRemark = lvi.SubItems.Add(StrRemark)
        lvi.SubItems.Add(BearerName)
        lvsiAccountNo = lvi.SubItems.Add(AccountNo)

        lvi.SubItems.Add(IFSCCode)

    End Sub

End Class
