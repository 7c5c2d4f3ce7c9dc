' Computes, for one serial number, how much of a workbook amount is still unused, by reading the
' spreadsheet loaded in SpreadsheetControl1. The value of AppStartup.DownloadUrl selects a mode,
' which fixes the sheet names and column positions. In each mode one loop sums the used quantities
' from a summary sheet and a second loop finds the serial's available quantity in a report sheet.
' The row counter LicenseValidator.RetryCount and the AppStartup sheet fields are shared state,
' and this method overwrites them.
Imports WatiN.Core
Imports MySql.Data.MySqlClient
Imports DevExpress.Spreadsheet
Imports AxWMPLib
Imports DevExpress.XtraSpreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the available quantity minus the used quantity, floored at zero. A DownloadUrl that
    ''' matches no branch, or any exception such as a missing sheet or a failed CInt, ends the
    ''' function without a Return, so the result is the Double default of 0.
    ''' </summary>
    Private Function ComputeRowDifference(srno As Integer) As Double
        Dim Utilized As Double
        Try
            Dim prInvNo As Integer = 0
            ' Three mode values share this branch. Inside it, the first of them picks different
            ' columns from the other two.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then

                AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
                Dim rngs As Range = AppStartup.SummarySheet.GetDataRange()
                Dim rngs1 As Range = AppStartup.SummarySheet.GetDataRange()
                ' Pairs with EndUpdate below so that the reads happen inside one update batch. A
                ' throw before EndUpdate skips it.
                AppStartup.SourceWorkbook.BeginUpdate()
                Dim VBottomRowIndex As Integer = rngs1.BottomRowIndex
                ' Counting from zero, data starts on the third row of the summary sheet, below two
                ' header rows. The counter is a shared field, so any other code using it sees the
                ' final row reached here.
                LicenseValidator.RetryCount = 2
                While LicenseValidator.RetryCount <= VBottomRowIndex
                    ' The scan stops at the first row where columns 0, 2 and 4 are all blank, even
                    ' if rows further down still hold data.
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText.ToString()) = "" Then
                        Exit While
                    End If
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                        ' Val reads a leading number and gives 0 for blank text, so a blank serial
                        ' cell matches only when srno is 0.
                        If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 11).DisplayText.ToString()) = Val(srno) Then
                            Utilized = Utilized + Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 12).DisplayText.ToString())
                        End If
                    Else
                        ' CInt throws on blank or non-numeric text, and the exception ends the
                        ' whole computation with 0.
                        If CInt(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 18).DisplayText.ToString()) = srno Then
                            Utilized = Utilized + Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 15).DisplayText.ToString())
                        End If
                    End If
                    LicenseValidator.RetryCount = LicenseValidator.RetryCount + 1
                End While

                ' The report sheet keeps three header rows, so its data starts at row index 3.
                ' Only the first row whose column 0 equals srno is used.
                AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                Dim VBottomRowIndex1 = AppStartup.ReportSheet.GetDataRange().BottomRowIndex
                LicenseValidator.RetryCount = 3
                While LicenseValidator.RetryCount <= VBottomRowIndex1
                    If Trim(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = "" And Trim(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 1).DisplayText.ToString()) = "" Then
                        Exit While
                    End If
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                        If Val(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = Val(srno) Then
                            ' The two report columns are added together and stored in an Integer,
                            ' so a fractional sum is rounded.
                            prInvNo = Val(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 7).DisplayText.ToString()) + Val(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 31).DisplayText.ToString())
                            Exit While
                        End If
                    Else
                        If CInt(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = srno Then
                            prInvNo = Val(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 8).DisplayText.ToString()) + Val(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 32).DisplayText.ToString())
                            Exit While
                        End If
                    End If
                    LicenseValidator.RetryCount = LicenseValidator.RetryCount + 1
                End While
                AppStartup.SourceWorkbook.EndUpdate()

            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
                Dim rngs As Range = AppStartup.SummarySheet.GetDataRange()
                Dim rngs1 As Range = AppStartup.SummarySheet.GetDataRange()
                AppStartup.SourceWorkbook.BeginUpdate()
                Dim VBottomRowIndex As Integer = rngs1.BottomRowIndex
                LicenseValidator.RetryCount = 2
                While LicenseValidator.RetryCount <= VBottomRowIndex
                    If Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 4).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 2).DisplayText.ToString()) = "" Then
                        Exit While
                    End If

                    If Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 19).DisplayText.ToString()) = Val(srno) Then
                        Utilized = Utilized + Val(AppStartup.SummarySheet.Cells(LicenseValidator.RetryCount, 16).DisplayText.ToString())
                    End If
                    LicenseValidator.RetryCount = LicenseValidator.RetryCount + 1
                End While

                AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                Dim VBottomRowIndex1 = AppStartup.ReportSheet.GetDataRange().BottomRowIndex
                LicenseValidator.RetryCount = 3
                While LicenseValidator.RetryCount <= VBottomRowIndex1
                    If Trim(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = "" And Trim(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 1).DisplayText.ToString()) = "" Then
                        Exit While
                    End If
                    If Val(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 0).DisplayText.ToString()) = Val(srno) Then
                        ' Here the available quantity is columns 8 plus 33, one column further
                        ' right than the second non-first-mode column used above.
                        prInvNo = Val(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 8).DisplayText.ToString()) + Val(AppStartup.ReportSheet.Cells(LicenseValidator.RetryCount, 33).DisplayText.ToString())

                        Exit While
                    End If
                    LicenseValidator.RetryCount = LicenseValidator.RetryCount + 1
                End While
                AppStartup.SourceWorkbook.EndUpdate()
            End If

            ' Worked example: two summary rows for serial 5 hold 30 and 20, so Utilized is 50. The
            ' report row holds 80 and 10, so prInvNo is 90 and the result is 40. If prInvNo were
            ' 40 instead, the result would be 0.
            If prInvNo > Utilized Then
                Return prInvNo - Utilized
            ElseIf prInvNo <= Utilized Then
                Return 0
            End If
        Catch ex As Exception

        End Try
    End Function

End Class
