' Reads the worksheet named by StringDecoder.ReadString(29541) from the spreadsheet control into
' _sourceTable, with one DataRow for each sheet row. Starting at row index 2, it maps fixed column
' indexes to named columns, turns numeric cells into numbers with Val, and stops at the first row
' whose columns 0, 2 and 4 are all blank. Rows with a blank column 27 are skipped, and matching
' column 27 text can switch on the AppStartup auto, verbose and debug flags for the rest of the
' run. After each row, a zero-timeout CoWaitForMultipleHandles call lets waiting messages be
' handled, and at the end AppStartup.Total and AppStartup.SheetIndex are adjusted when no data row
' was found.
Imports DevExpress.Spreadsheet
Imports System.Data.OleDb
Imports System.Text
Imports Express
Imports ExtExpress
Imports BrasatiaPostActivity
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills _sourceTable from the sheet; _addedRowCount and MinimumAmount are reset inside and
    ''' rebuilt as counts, so their values after the call describe only this import.
    ''' </summary>
    Private Sub ImportSheetRows()

        ' Runs before any row is read, since every row below is created with _sourceTable.NewRow
        ' and added with Rows.Add.
        Call BuildSourceTable()

        Dim xqltext As New StringBuilder
        Dim ColNo = 0
        Dim RowNo = 0
        Dim waitEvent As System.Threading.ManualResetEvent = Nothing

        Try

            _addedRowCount = 0

            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
            Dim insertedRange As Range = AppStartup.SummarySheet.GetDataRange()

            Dim newrow As DataRow
            Dim BDate As String

            Dim lastRow As Integer = 0

            ' The scan limit is the data range's last row index plus 100: for a bottom index of 48
            ' the loop may visit indexes 2 through 148, but it normally ends earlier at the first
            ' blank key row.
            lastRow = AppStartup.SummarySheet.GetDataRange.BottomRowIndex + 100

            AppStartup.ShowWaitMessage(StringDecoder.ReadString(35809))

            Dim signaledIndex As Integer = 0

            ' A never-signalled event whose raw handle goes to CoWaitForMultipleHandles;
            ' DangerousGetHandle does not keep the SafeHandle alive, hence GC.KeepAlive after the
            ' loop and Dispose in Finally.
            waitEvent = New System.Threading.ManualResetEvent(False)
            Dim waitHandles() As System.IntPtr = New System.IntPtr(0) {}
            waitHandles(0) = waitEvent.SafeWaitHandle.DangerousGetHandle()

            MinimumAmount = 0

            AppStartup.WriteLog(StringDecoder.ReadString(60415), StringDecoder.ReadString(52074), StringDecoder.ReadString(60496))


            ' Cell indexes are zero-based, so row indexes 0 and 1 are never read.
            For RowNo = 2 To lastRow
                ' The import ends only when columns 0, 4 and 2 are all blank after trimming; a row
                ' with any one of them filled is still processed.
                If Trim(AppStartup.SummarySheet.Cells(RowNo, 0).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(RowNo, 4).DisplayText.ToString()) = "" And Trim(AppStartup.SummarySheet.Cells(RowNo, 2).DisplayText.ToString()) = "" Then
                    Exit For
                End If
                ' The count shown includes rows skipped for a blank column 27, so it tracks rows
                ' scanned, not rows added.
                AppStartup.ShowWaitMessage("Revise TDS " & _addedRowCount & " of " & lastRow)
                BDate = AppStartup.SummarySheet.Cells(RowNo, 27).DisplayText.ToString().ToUpper

                ' A blank column 27 skips the row entirely; only the counter increment and the
                ' message wait below still run for it.
                If Trim(BDate) = "" Then
                Else

                    ' These checks only ever turn flags on, so a match on an earlier row stays in
                    ' effect for all later rows, and the debug match also forces verbose.
                    If Not AppStartup.IsAutoMode Then
                        If UCase(Trim(BDate)) = UCase(StringDecoder.ReadString(60194)) Then
                            AppStartup.IsAutoMode = True
                        End If
                    End If
                    If Not AppStartup.IsVerbose Then
                        If UCase(Trim(BDate)) = UCase(StringDecoder.ReadString(52093)) Then
                            AppStartup.IsVerbose = True
                        End If
                    End If

                    If Not AppStartup.IsDebugMode Then
                        If UCase(Trim(BDate)) = UCase(StringDecoder.ReadString(50190)) Then
                            AppStartup.IsDebugMode = True
                            AppStartup.IsVerbose = True
                        End If
                    End If

                    newrow = _sourceTable.NewRow

                    Dim temp_ACCOUNT_DETAILS_ID As Integer = 0
                    ' Val reads the leading number and gives 0 for text or blank, so column 49
                    ' values like "0" or "abc" fall back to column 22; column 49 "0" with column
                    ' 22 "17" gives 17.
                    temp_ACCOUNT_DETAILS_ID = CInt(Val(AppStartup.SummarySheet.Cells(RowNo, 49).DisplayText))
                    If temp_ACCOUNT_DETAILS_ID > 0 Then
                        newrow("ACCOUNT_DETAILS_DTL_ID") = temp_ACCOUNT_DETAILS_ID
                    Else
                        newrow("ACCOUNT_DETAILS_DTL_ID") = Val(AppStartup.SummarySheet.Cells(RowNo, 22).DisplayText)
                    End If

                    If Val(newrow("ACCOUNT_DETAILS_DTL_ID")) = 0 And
                        (Trim(BDate) = UCase(StringDecoder.ReadString(28448)) Or Trim(BDate) = UCase(StringDecoder.ReadString(25585))) Then
                        newrow("ACCOUNT_DETAILS_DTL_ID") = Val(AppStartup.SummarySheet.Cells(RowNo, 22).DisplayText)
                    End If
                    newrow("PROJECT_ID") = AppStartup.SummarySheet.Cells(RowNo, 0).DisplayText
                    newrow("IMPTRANSACTION_HEAD_ID") = Val(AppStartup.SummarySheet.Cells(RowNo, 22).DisplayText)
                    newrow("TRANSACTION_ID") = AppStartup.SummarySheet.Cells(RowNo, 1).DisplayText

                    newrow("TRANS_DBCR") = AppStartup.SummarySheet.Cells(RowNo, 2).DisplayText.ToUpper
                    newrow("CHEQUE_NO") = AppStartup.SummarySheet.Cells(RowNo, 3).DisplayText

                    newrow("NARRATION") = AppStartup.SummarySheet.Cells(RowNo, 23).DisplayText
                    newrow("AMOUNT") = Val(AppStartup.SummarySheet.Cells(RowNo, 24).DisplayText)
                    newrow("CHARGES_RATE") = Val(AppStartup.SummarySheet.Cells(RowNo, 25).DisplayText)
                    ' BDATE is stored upper-cased with one substring removed, and this cleaned
                    ' text drives SHOW_NRL just below.
                    newrow("BDATE") = AppStartup.SummarySheet.Cells(RowNo, 27).DisplayText.ToUpper.Replace(StringDecoder.ReadString(29794), "")

                    newrow("SURCHARGE_RATE") = Val(AppStartup.SummarySheet.Cells(RowNo, 37).DisplayText)
                    newrow("CESS_RATE") = Val(AppStartup.SummarySheet.Cells(RowNo, 38).DisplayText)
                    newrow("HSECCESS_RATE") = Val(AppStartup.SummarySheet.Cells(RowNo, 39).DisplayText)

                    newrow("PERIOD_OPTION") = AppStartup.SummarySheet.Cells(RowNo, 53).DisplayText

                    ' SHOW_NRL is 2 for the same text that turns on debug mode, 1 for the text
                    ' that turns on verbose mode, and 3 for any other non-blank text.
                    If newrow("BDATE").ToString.Trim().ToUpper = StringDecoder.ReadString(50190) Then
                        newrow("SHOW_NRL") = 2
                    ElseIf newrow("BDATE").ToString.Trim().ToUpper = StringDecoder.ReadString(52093) Then
                        newrow("SHOW_NRL") = 1
                    Else
                        newrow("SHOW_NRL") = 3
                    End If

                    ' A blank column 70 gets a fixed default status string instead of an empty
                    ' value.
                    If Trim(AppStartup.SummarySheet.Cells(RowNo, 70).DisplayText) = "" Then
                        newrow("DIRECTOR_STATUS") = StringDecoder.ReadString(60215)
                    Else
                        newrow("DIRECTOR_STATUS") = AppStartup.SummarySheet.Cells(RowNo, 70).DisplayText
                    End If

                    ' MinimumAmount counts rows whose cleaned column 27 equals the verbose text
                    ' exactly, compared without trimming.
                    If AppStartup.SummarySheet.Cells(RowNo, 27).DisplayText.ToUpper.Replace(StringDecoder.ReadString(29794), "") = StringDecoder.ReadString(52093) Then
                        MinimumAmount = MinimumAmount + 1
                    End If

                    newrow("PAY_SECTION") = AppStartup.SummarySheet.Cells(RowNo, 4).DisplayText

                    newrow("PAY_CODE") = Val(AppStartup.SummarySheet.Cells(RowNo, 5).DisplayText.ToString.Trim)
                    newrow("DEDCODE") = AppStartup.SummarySheet.Cells(RowNo, 6).DisplayText
                    newrow("COMPANY_PAN") = AppStartup.SummarySheet.Cells(RowNo, 7).DisplayText

                    newrow("MONTH") = Val(AppStartup.SummarySheet.Cells(RowNo, 8).DisplayText)
                    newrow("YEAR") = AppStartup.SummarySheet.Cells(RowNo, 9).DisplayText.ToString
                    newrow("TKDAY") = Val(AppStartup.SummarySheet.Cells(RowNo, 10).DisplayText.ToString.Trim)
                    newrow("BLOCK") = Val(AppStartup.SummarySheet.Cells(RowNo, 11).DisplayText.ToString.Trim)
                    newrow("WARDNO") = Val(AppStartup.SummarySheet.Cells(RowNo, 12).DisplayText.ToString.Trim)

                    newrow("TRANSACTION_TYPE") = Val(AppStartup.SummarySheet.Cells(RowNo, 13).DisplayText.ToString.Trim)
                    newrow("CHALLAN_NO") = AppStartup.SummarySheet.Cells(RowNo, 14).DisplayText
                    newrow("CHALLAN_DATE") = Val(AppStartup.SummarySheet.Cells(RowNo, 15).DisplayText)
                    newrow("CHALLAN_ITEM") = AppStartup.SummarySheet.Cells(RowNo, 16).DisplayText
                    newrow("CHALLAN_LINE_NO") = AppStartup.SummarySheet.Cells(RowNo, 17).DisplayText

                    ' A blank column 18 stores 0; otherwise its leading number is kept, so "3
                    ' months" becomes 3.
                    If AppStartup.SummarySheet.Cells(RowNo, 18).DisplayText.ToString.Trim = "" Then
                        newrow("PERIOD_MATH") = 0
                    Else
                        newrow("PERIOD_MATH") = Val(AppStartup.SummarySheet.Cells(RowNo, 18).DisplayText.ToString() & "")
                    End If
                    If Val(AppStartup.SummarySheet.Cells(RowNo, 18).DisplayText.ToString() & "") = 9 Then
                        newrow("PERIOD_MATH") = Val(AppStartup.SummarySheet.Cells(RowNo, 18).DisplayText.ToString() & "")
                    End If

                    newrow("DEDUCTEE_CODE") = AppStartup.SummarySheet.Cells(RowNo, 19).DisplayText
                    newrow("REMITTANCE_DATE") = AppStartup.SummarySheet.Cells(RowNo, 20).DisplayText
                    newrow("BANK_CODE") = Val(AppStartup.SummarySheet.Cells(RowNo, 21).DisplayText.ToString.Trim)
                    newrow("IMPTRANSACTION_HEAD_ID") = Val(AppStartup.SummarySheet.Cells(RowNo, 22).DisplayText.ToString.Trim)
                    newrow("NARRATION") = AppStartup.SummarySheet.Cells(RowNo, 23).DisplayText
                    newrow("AMOUNT") = Val(AppStartup.SummarySheet.Cells(RowNo, 24).DisplayText.ToString.Trim)
                    newrow("CHARGES_RATE") = Val(AppStartup.SummarySheet.Cells(RowNo, 25).DisplayText.ToString.Trim)
                    newrow("EMBEDDED_FLAG") = Val(AppStartup.SummarySheet.Cells(RowNo, 29).DisplayText.ToString.Trim)
                    newrow("SBCR_ID") = Val(AppStartup.SummarySheet.Cells(RowNo, 30).DisplayText.ToString.Trim)
                    newrow("TDS_RATE") = Val(AppStartup.SummarySheet.Cells(RowNo, 31).DisplayText.ToString.Trim)

                    ' When PAY_CODE and PERIOD_MATH both came out as 0 and column 17 has text,
                    ' PERIOD_MATH is taken from FindNameByCode using the leading number of
                    ' CHALLAN_LINE_NO.
                    If Val(newrow("PAY_CODE")) = 0 And Val(newrow("PERIOD_MATH")) = 0 And
                        AppStartup.SummarySheet.Cells(RowNo, 17).DisplayText <> "" Then
                        newrow("PERIOD_MATH") = FindNameByCode(Val(newrow("CHALLAN_LINE_NO")))
                    End If
                    ' An exception anywhere in the row ends the whole loop through the Catch, and
                    ' rows already added stay in _sourceTable.
                    _sourceTable.Rows.Add(newrow)
                End If
                _addedRowCount = _addedRowCount + 1
                ' The event is never signalled and the timeout is 0, so this returns at once; on a
                ' single-threaded COM thread it dispatches pending messages, which lets the wait
                ' message repaint during a long loop. Its result is not inspected.
                Dim waitResult As Integer = CoWaitForMultipleHandles(0, 0, waitHandles.Length, waitHandles, signaledIndex)
            Next
            GC.KeepAlive(waitEvent)

            If lastRow > 0 Then
                ' AcceptChanges marks every added row as Unchanged, so later code that reads
                ' RowState will not see them as Added.
                _sourceTable.AcceptChanges()
            End If

            ' Total is raised only from 0 to 1, and only when the first data row (index 2) has
            ' columns 0, 4 and 2 all filled; any other value of Total is left as it is.
            If AppStartup.Total = 0 Then
                If Not Trim(AppStartup.SummarySheet.Cells(2, 0).DisplayText.ToString()) = "" And
                    Not Trim(AppStartup.SummarySheet.Cells(2, 4).DisplayText.ToString()) = "" And
                        Not Trim(AppStartup.SummarySheet.Cells(2, 2).DisplayText.ToString()) = "" Then
                    AppStartup.Total = 1
                End If
            End If
            Dim dv As DataView
            dv = New DataView(_sourceTable)

            AppStartup.WriteLog(StringDecoder.ReadString(60622), StringDecoder.ReadString(52074), StringDecoder.ReadString(60496))

            ' With no data, SheetIndex is advanced and an information box is shown; the method
            ' returns normally rather than throwing.
            If AppStartup.Total < 1 Then
                AppStartup.SheetIndex = AppStartup.SheetIndex + 1
                Dim buttons As MsgBoxStyle = MsgBoxStyle.Information
                MsgBox(StringDecoder.ReadString(60299), buttons, StringDecoder.ReadString(60376))
            End If

        Catch ex As Exception
            ' The wait message is closed here only on failure; the error is logged with the form's
            ' name, and RowNo gives the sheet row index that was being read.
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(60699))
            MsgBox(StringDecoder.ReadString(60738) & RowNo & StringDecoder.ReadString(60743) & ColNo)
            MsgBox(ex.Message.ToString)
        Finally
            ' Releases the event handle whether the loop finished or failed.
            If waitEvent IsNot Nothing Then waitEvent.Dispose()
        End Try


    End Sub


End Class
