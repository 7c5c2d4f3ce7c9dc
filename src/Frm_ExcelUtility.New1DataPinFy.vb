' Copies the rows of the worksheet named in AppStartup.SummarySheet into _sourceTable, one DataRow
' per row whose column 28 is not blank, mapping fixed column indexes to named fields. The same
' column-28 text can also switch on the shared auto, verbose and debug flags in AppStartup.
' Numeric cells go through Val, so non-numeric text becomes 0. Yes/no-style cells are reduced to
' one of two stored values or empty. The workbook stays in BeginUpdate for the whole read, and the
' Catch block ends that update if the loop fails.
Imports BrasatiaDownload.Ext
Imports BrasatiaDownload.Ext.Common
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports ExtExpress.Express
Imports System.Threading
Imports DevExpress.Spreadsheet

Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Services
Imports System.Security.Permissions
Imports DevExpress.XtraSpreadsheet.Menus
Imports DevExpress.XtraSpreadsheet.Commands
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the sheet top to bottom, then leaves AppStartup.Total and AppStartup.SheetIndex set
    ''' for the caller to check.
    ''' </summary>
    Private Sub New1DataPinFy()
        ' Runs before the loop, which takes every new row from _sourceTable through NewRow.
        BuildSourceTable()
        Dim exQry As New System.Text.StringBuilder
        Dim k As Integer = 0
        Dim sPAN As String
        Dim inUpdate As Boolean = False
        Dim waitEvent As Threading.ManualResetEvent = Nothing
        Try
            ' Resets the progress counter that the wait message shows on every pass.
            _addedRowCount = 0
            ' Stores the workbook and sheet in AppStartup, where the rest of the loop and other
            ' code read them.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
            Dim myRng As Range
            myRng = AppStartup.SummarySheet.GetDataRange
            ' Batches the reads as one update; inUpdate records that EndUpdate is still owed.
            AppStartup.SourceWorkbook.BeginUpdate()
            inUpdate = True

            Dim lastRow As Integer = 0
            ' Scans 100 rows past the data range, so the blank-row test below decides where the
            ' loop really ends. Example: if the bottom row index is 57, the loop may run up to row
            ' 157.
            lastRow = AppStartup.SummarySheet.GetDataRange.BottomRowIndex + 100
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(35809))


            Dim srNo As Integer = 0
            ' The event is never set here, so waits on its handle in the loop return on their zero
            ' timeout.
            waitEvent = New Threading.ManualResetEvent(False)
            Dim waitHandles(0) As IntPtr
            waitHandles(0) = waitEvent.SafeWaitHandle.DangerousGetHandle()
            Dim signaledIndex As Integer = 0


            ' MinimumAmount starts at 0 on each call and counts matching rows below.
            MinimumAmount = 0
            ' Logs the start; the log call after the loop passes the same last two arguments.
            AppStartup.WriteLog(StringDecoder.ReadString(59964), StringDecoder.ReadString(60047), StringDecoder.ReadString(60068))


            ' Row index 2 is the third sheet row, because Cells is zero-based.
            For R As Integer = 2 To lastRow

                ' The first row with columns 0, 4 and 2 all blank ends the read, even if later
                ' rows hold data.
                If Trim(AppStartup.SummarySheet.Cells(R, 0).DisplayText.ToString) = "" And Trim(AppStartup.SummarySheet.Cells(R, 4).DisplayText.ToString) = "" And Trim(AppStartup.SummarySheet.Cells(R, 2).DisplayText.ToString) = "" Then
                    Exit For
                End If
                AppStartup.ShowWaitMessage(StringDecoder.ReadString(60111) & lastRow & StringDecoder.ReadString(35228) & _addedRowCount)
                ' Column 28 is the key cell. A row whose column 28 is blank is not added, but it
                ' still counts toward the progress total.
                sPAN = AppStartup.SummarySheet.Cells(R, 28).DisplayText.ToString.ToUpper
                If Trim(sPAN) <> "" Then
                    ' Each flag can only be switched on here. A later row never turns it off, so
                    ' one matching row anywhere sets it for the whole run.
                    If AppStartup.IsAutoMode = False Then
                        If UCase(Trim(sPAN)) = UCase(StringDecoder.ReadString(60194)) Then
                            AppStartup.IsAutoMode = True
                        End If
                    End If


                    If AppStartup.IsVerbose = False Then
                        If UCase(Trim(sPAN)) = UCase(StringDecoder.ReadString(52093)) Then
                            AppStartup.IsVerbose = True
                        End If
                    End If

                    If AppStartup.IsDebugMode = False Then
                        If UCase(Trim(sPAN)) = UCase(StringDecoder.ReadString(50190)) Then
                            ' The debug code also turns on verbose output.
                            AppStartup.IsDebugMode = True
                            AppStartup.IsVerbose = True
                        End If
                    End If


                    Dim dtRow As DataRow
                    dtRow = _sourceTable.NewRow
                    srNo = 0
                    ' Val returns 0 for blank or non-numeric text (for example "abc" gives 0 and
                    ' "12A" gives 12). The fallback below then applies.
                    srNo = Val(AppStartup.SummarySheet.Cells(R, 49).DisplayText)
                    ' A positive value in column 49 is used as the row's number. Otherwise column
                    ' 23 is used, for example when column 49 is blank and column 23 holds "5", the
                    ' field gets 5.
                    If srNo > 0 Then
                        dtRow(StringDecoder.ReadString(24119)) = srNo
                    Else
                        dtRow(StringDecoder.ReadString(24119)) = Val(AppStartup.SummarySheet.Cells(R, 23).DisplayText)
                    End If
                    dtRow(StringDecoder.ReadString(52677)) = AppStartup.SummarySheet.Cells(R, 0).DisplayText
                    dtRow(StringDecoder.ReadString(58389)) = Val(AppStartup.SummarySheet.Cells(R, 23).DisplayText)
                    dtRow(StringDecoder.ReadString(57694)) = Val(AppStartup.SummarySheet.Cells(R, 1).DisplayText)
                    dtRow(StringDecoder.ReadString(57719)) = AppStartup.SummarySheet.Cells(R, 2).DisplayText.ToUpper
                    dtRow(StringDecoder.ReadString(57764)) = AppStartup.SummarySheet.Cells(R, 3).DisplayText


                    ' The key is stored upper-cased with one substring removed. The code derived
                    ' from it below uses that cleaned value.
                    dtRow(StringDecoder.ReadString(53621)) = AppStartup.SummarySheet.Cells(R, 28).DisplayText.ToUpper.Replace(StringDecoder.ReadString(29794), "")
                    ' The debug code maps to 2, the verbose code to 1, and anything else to 3.
                    If dtRow(StringDecoder.ReadString(53621)).ToString.Trim.ToUpper = StringDecoder.ReadString(50190) Then
                        dtRow(StringDecoder.ReadString(58629)) = 2
                    ElseIf dtRow(StringDecoder.ReadString(53621)).ToString.Trim.ToUpper = StringDecoder.ReadString(52093) Then
                        dtRow(StringDecoder.ReadString(58629)) = 1
                    Else
                        dtRow(StringDecoder.ReadString(58629)) = 3
                    End If


                    dtRow(StringDecoder.ReadString(58650)) = Val(AppStartup.SummarySheet.Cells(R, 38).DisplayText)


                    dtRow(StringDecoder.ReadString(58665)) = Val(AppStartup.SummarySheet.Cells(R, 39).DisplayText)
                    dtRow(StringDecoder.ReadString(58692)) = Val(AppStartup.SummarySheet.Cells(R, 40).DisplayText)
                    dtRow(StringDecoder.ReadString(57781)) = AppStartup.SummarySheet.Cells(R, 53).DisplayText
                    ' A blank column 70 stores a fixed default instead of an empty string.
                    If Trim(AppStartup.SummarySheet.Cells(R, 70).DisplayText) = "" Then
                        dtRow(StringDecoder.ReadString(58736)) = StringDecoder.ReadString(60215)
                    Else
                        dtRow(StringDecoder.ReadString(58736)) = AppStartup.SummarySheet.Cells(R, 70).DisplayText
                    End If
                    ' Counts rows whose cleaned key matches the same code that turns on verbose
                    ' mode.
                    If AppStartup.SummarySheet.Cells(R, 28).DisplayText.ToUpper.Replace(StringDecoder.ReadString(29794), "") = StringDecoder.ReadString(52093) Then
                        MinimumAmount = MinimumAmount + 1
                    End If

                    dtRow(StringDecoder.ReadString(57820)) = AppStartup.SummarySheet.Cells(R, 4).DisplayText
                    dtRow(StringDecoder.ReadString(57892)) = Val(AppStartup.SummarySheet.Cells(R, 5).DisplayText)
                    dtRow(StringDecoder.ReadString(57849)) = Val(AppStartup.SummarySheet.Cells(R, 6).DisplayText)
                    dtRow(StringDecoder.ReadString(57935)) = AppStartup.SummarySheet.Cells(R, 7).DisplayText
                    dtRow(StringDecoder.ReadString(57978)) = AppStartup.SummarySheet.Cells(R, 8).DisplayText
                    dtRow(StringDecoder.ReadString(58011)) = Val(AppStartup.SummarySheet.Cells(R, 9).DisplayText)
                    dtRow(StringDecoder.ReadString(58056)) = AppStartup.SummarySheet.Cells(R, 10).DisplayText.ToString
                    dtRow(StringDecoder.ReadString(15639)) = Val(AppStartup.SummarySheet.Cells(R, 11).DisplayText)
                    dtRow(StringDecoder.ReadString(23733)) = Val(AppStartup.SummarySheet.Cells(R, 12).DisplayText)
                    dtRow(StringDecoder.ReadString(52717)) = Val(AppStartup.SummarySheet.Cells(R, 13).DisplayText)
                    dtRow(StringDecoder.ReadString(58095)) = Val(AppStartup.SummarySheet.Cells(R, 14).DisplayText)
                    dtRow(StringDecoder.ReadString(58144)) = AppStartup.SummarySheet.Cells(R, 15).DisplayText
                    dtRow(StringDecoder.ReadString(23811)) = Val(AppStartup.SummarySheet.Cells(R, 16).DisplayText)
                    dtRow(StringDecoder.ReadString(58228)) = AppStartup.SummarySheet.Cells(R, 17).DisplayText
                    dtRow(StringDecoder.ReadString(58257)) = AppStartup.SummarySheet.Cells(R, 18).DisplayText
                    dtRow(StringDecoder.ReadString(58298)) = Val(AppStartup.SummarySheet.Cells(R, 19).DisplayText)
                    dtRow(StringDecoder.ReadString(58329)) = AppStartup.SummarySheet.Cells(R, 20).DisplayText
                    ' When the numeric values of columns 6 and 19 are both 0 and column 18 has
                    ' text, the column-19 field is replaced by the FindNameByCode lookup of column
                    ' 18's numeric value.
                    If Val(dtRow(StringDecoder.ReadString(57849))) = 0 And Val(dtRow(StringDecoder.ReadString(58298))) = 0 And AppStartup.SummarySheet.Cells(R, 18).DisplayText <> "" Then
                        dtRow(StringDecoder.ReadString(58298)) = FindNameByCode(Val(dtRow(StringDecoder.ReadString(58257))))
                    End If
                    ' Column 21 wins when it is filled; otherwise column 42 supplies the field.
                    If Trim(AppStartup.SummarySheet.Cells(R, 21).DisplayText) <> "" Then
                        dtRow(StringDecoder.ReadString(58709)) = AppStartup.SummarySheet.Cells(R, 21).DisplayText
                    Else
                        dtRow(StringDecoder.ReadString(58709)) = AppStartup.SummarySheet.Cells(R, 42).DisplayText
                    End If
                    dtRow(StringDecoder.ReadString(58372)) = Val(AppStartup.SummarySheet.Cells(R, 22).DisplayText)
                    dtRow(StringDecoder.ReadString(58553)) = AppStartup.SummarySheet.Cells(R, 24).DisplayText
                    dtRow(StringDecoder.ReadString(58588)) = Val(AppStartup.SummarySheet.Cells(R, 25).DisplayText)
                    dtRow(StringDecoder.ReadString(53457)) = Val(AppStartup.SummarySheet.Cells(R, 26).DisplayText)

                    ' Either of two accepted values maps to one stored value, a second pair maps
                    ' to another, and anything else, including blank, stores an empty string.
                    If UCase(Trim(AppStartup.SummarySheet.Cells(R, 34).DisplayText)) = StringDecoder.ReadString(35730) Or UCase(Trim(AppStartup.SummarySheet.Cells(R, 34).DisplayText)) = StringDecoder.ReadString(958) Then
                        dtRow(StringDecoder.ReadString(59052)) = StringDecoder.ReadString(958)
                    ElseIf UCase(Trim(AppStartup.SummarySheet.Cells(R, 34).DisplayText)) = StringDecoder.ReadString(21832) Or UCase(Trim(AppStartup.SummarySheet.Cells(R, 34).DisplayText)) = StringDecoder.ReadString(955) Then
                        dtRow(StringDecoder.ReadString(59052)) = StringDecoder.ReadString(955)
                    Else
                        dtRow(StringDecoder.ReadString(59052)) = ""
                    End If

                    dtRow(StringDecoder.ReadString(59089)) = AppStartup.SummarySheet.Cells(R, 35).DisplayText
                    dtRow(StringDecoder.ReadString(59126)) = AppStartup.SummarySheet.Cells(R, 36).DisplayText

                    ' Column 43 is checked first. Column 42 is consulted only when column 43
                    ' matches neither pair, and the field is empty only if both columns fail.
                    If UCase(Trim(AppStartup.SummarySheet.Cells(R, 43).DisplayText)) = StringDecoder.ReadString(35730) Or UCase(Trim(AppStartup.SummarySheet.Cells(R, 43).DisplayText)) = StringDecoder.ReadString(958) Then
                        dtRow(StringDecoder.ReadString(59163)) = StringDecoder.ReadString(958)
                    ElseIf UCase(Trim(AppStartup.SummarySheet.Cells(R, 43).DisplayText)) = StringDecoder.ReadString(21832) Or UCase(Trim(AppStartup.SummarySheet.Cells(R, 43).DisplayText)) = StringDecoder.ReadString(955) Then
                        dtRow(StringDecoder.ReadString(59163)) = StringDecoder.ReadString(955)
                    ElseIf UCase(Trim(AppStartup.SummarySheet.Cells(R, 42).DisplayText)) = StringDecoder.ReadString(35730) Or UCase(Trim(AppStartup.SummarySheet.Cells(R, 42).DisplayText)) = StringDecoder.ReadString(958) Then
                        dtRow(StringDecoder.ReadString(59163)) = StringDecoder.ReadString(958)
                    ElseIf UCase(Trim(AppStartup.SummarySheet.Cells(R, 42).DisplayText)) = StringDecoder.ReadString(21832) Or UCase(Trim(AppStartup.SummarySheet.Cells(R, 42).DisplayText)) = StringDecoder.ReadString(955) Then
                        dtRow(StringDecoder.ReadString(59163)) = StringDecoder.ReadString(955)
                    Else
                        dtRow(StringDecoder.ReadString(59163)) = ""
                    End If

                    If UCase(Trim(AppStartup.SummarySheet.Cells(R, 44).DisplayText)) = StringDecoder.ReadString(35730) Or UCase(Trim(AppStartup.SummarySheet.Cells(R, 44).DisplayText)) = StringDecoder.ReadString(958) Then
                        dtRow(StringDecoder.ReadString(59204)) = StringDecoder.ReadString(958)
                    ElseIf UCase(Trim(AppStartup.SummarySheet.Cells(R, 44).DisplayText)) = StringDecoder.ReadString(21832) Or UCase(Trim(AppStartup.SummarySheet.Cells(R, 44).DisplayText)) = StringDecoder.ReadString(955) Then
                        dtRow(StringDecoder.ReadString(59204)) = StringDecoder.ReadString(955)
                    Else
                        dtRow(StringDecoder.ReadString(59204)) = ""
                    End If
                    ' Unlike the other flag fields, an unrecognized or blank column 45 stores the
                    ' second value rather than an empty string.
                    If AppStartup.SummarySheet.Cells(R, 45).DisplayText.Trim.ToUpper = StringDecoder.ReadString(35730) Or AppStartup.SummarySheet.Cells(R, 45).DisplayText.Trim.ToUpper = StringDecoder.ReadString(958) Then
                        dtRow(StringDecoder.ReadString(59263)) = StringDecoder.ReadString(958)
                    Else
                        dtRow(StringDecoder.ReadString(59263)) = StringDecoder.ReadString(955)
                    End If
                    ' Only rows with a non-blank key reach the table.
                    _sourceTable.Rows.Add(dtRow)

                End If
                _addedRowCount += 1
                ' A zero-timeout wait on the unsignalled event, once per row, gives pending
                ' messages a chance to run so the wait message can repaint during a long read.
                CoWaitForMultipleHandles(0, 0, waitHandles.Length, waitHandles, signaledIndex)

            Next

            If lastRow > 0 Then
                ' AcceptChanges marks the added rows Unchanged, so later RowState checks treat
                ' them as the loaded baseline.
                _sourceTable.AcceptChanges()
            End If

            ' Ends the batch before the checks below. Clearing inUpdate stops the Catch block from
            ' calling EndUpdate a second time.
            AppStartup.SourceWorkbook.EndUpdate()
            inUpdate = False


            ' If Total is still 0 but row index 2 has columns 0, 4 and 2 all filled, Total is
            ' raised to 1.
            If AppStartup.Total = 0 Then
                If Trim(AppStartup.SummarySheet.Cells(2, 0).DisplayText.ToString) <> "" And Trim(AppStartup.SummarySheet.Cells(2, 4).DisplayText.ToString) <> "" And Trim(AppStartup.SummarySheet.Cells(2, 2).DisplayText.ToString) <> "" Then
                    AppStartup.Total = 1
                End If
            End If

            Dim dv As New DataView(_sourceTable)

            AppStartup.WriteLog(StringDecoder.ReadString(60220), StringDecoder.ReadString(60047), StringDecoder.ReadString(60068))
            ' When no total was found, the caller sees SheetIndex moved on by one after the user
            ' is informed.
            If AppStartup.Total < 1 Then
                AppStartup.SheetIndex = AppStartup.SheetIndex + 1
                MsgBox(StringDecoder.ReadString(60299), vbInformation, StringDecoder.ReadString(60376))
            End If


        Catch ex As Exception
            ' Closes the wait message and ends any open batch update, so a failed read does not
            ' leave the workbook suspended.
            AppStartup.CloseWaitMessage()
            If inUpdate Then
                inUpdate = False
                AppStartup.SourceWorkbook.EndUpdate()
            End If
            ' Logs the exception under the form's name and then shows only its message to the
            ' user.
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(60068))
            MsgBox(ex.Message.ToString)
        Finally
            ' waitEvent is still Nothing if the failure came before it was created, hence the
            ' check before Dispose.
            If waitEvent IsNot Nothing Then waitEvent.Dispose()
        End Try
    End Sub

End Class
