' Reads the rows of a named worksheet in the form's spreadsheet control into the form's source
' DataTable, adding one DataRow for each sheet row whose column 27 is filled. BuildSourceTable
' runs first to prepare _sourceTable, and then a loop fills each row from fixed zero-based column
' indexes, with every column name, sheet name and message text taken through ChangeString on
' objAppLang entries. While reading, it also sets shared mode flags on AppStartup, keeps the
' counters MinimumAmount and _addedRowCount, and keeps a wait message current. The workbook is
' held inside a BeginUpdate/EndUpdate pair that is closed on both the normal path and the error
' path.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Text
Imports Activation


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads sheet rows into _sourceTable, stopping at the first row whose columns 0, 2 and 4 are
    ''' all blank. Any exception ends the load: the catch block closes the update bracket, disposes
    ''' the event, closes the wait message, logs the error and shows its text.
    ''' </summary>
    Private Sub LoadSpreadsheetRows2()
        Call BuildSourceTable()
        Dim sbLogs As New StringBuilder
        Dim iCnt As Integer = 0
        ' Records whether BeginUpdate has run, so the catch block calls EndUpdate only when a
        ' matching BeginUpdate is still open.
        Dim updateStarted As Boolean = False
        ' Declared outside the Try so the catch block can dispose the event if it was created
        ' before the failure.
        Dim manualResetEvent As System.Threading.ManualResetEvent = Nothing
        Try
            _addedRowCount = 0
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' The sheet name is the localized sheet text with " 1" appended. The workbook and
            ' sheet are stored on AppStartup, so other code reading those fields sees this
            ' document after the load.
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(ChangeString(objAppLang.Thid_ExcelSheet & " 1"))

            Dim rRange As Range = AppStartup.SummarySheet.GetDataRange()
            Dim intRowCntr As Int32 = 0

            ' Sets the loop bound to the last used row index plus 100. For example, a bottom row
            ' index of 40 gives a bound of 140. The loop really ends at the blank-row test inside
            ' it.
            intRowCntr = AppStartup.SummarySheet.GetDataRange.BottomRowIndex + 100
            AppStartup.ShowWaitMessage(ChangeString(objAppLang.readingFile1))

            ' Suspends document updates while the cells are read. Both exit paths must call
            ' EndUpdate to balance this.
            AppStartup.SourceWorkbook.BeginUpdate()
            updateStarted = True
            Dim _tryCnt As Integer = 0

            manualResetEvent = New System.Threading.ManualResetEvent(False)
            ' DangerousGetHandle returns the raw handle without keeping the event alive. That
            ' handle stays valid only until the Dispose call after the loop.
            Dim waitHandels() As System.IntPtr = New System.IntPtr() {manualResetEvent.SafeWaitHandle.DangerousGetHandle()}
            Dim waitedHandle1 As Integer = 0

            ' MinimumAmount is reset here and then counts, across this load, the rows whose
            ' purchase code matches sec94IB.
            MinimumAmount = 0
            AppStartup.WriteLog(ChangeString(objAppLang.retrievingData1), ChangeString(objAppLang.accessingExcel1), ChangeString(objAppLang.GetCorrectData_Revised2))
            ' Rows are zero-based, so the loop starts at index 2, which is the third sheet row.
            For iCnt = 2 To intRowCntr
                ' All three of columns 0, 4 and 2 must be blank to stop the loop. A row with only
                ' some of them blank is still read.
                If Microsoft.VisualBasic.Trim(AppStartup.SummarySheet.Cells(iCnt, 0).DisplayText.ToString()) = "" And Microsoft.VisualBasic.Trim(AppStartup.SummarySheet.Cells(iCnt, 4).DisplayText.ToString()) = "" And Microsoft.VisualBasic.Trim(AppStartup.SummarySheet.Cells(iCnt, 2).DisplayText.ToString()) = "" Then Exit For
                Select Case 0
                    Case 0
                        ' The count shown excludes the current row, because _addedRowCount is
                        ' raised only after the row is handled.
                        AppStartup.ShowWaitMessage(ChangeString(objAppLang.totalData1) & intRowCntr.ToString() & ChangeString(objAppLang.recProcesed1) & _addedRowCount)
                            ' A blank column 27 skips the whole DataRow build, but _addedRowCount
                            ' below still counts that row.
                            Dim purCode As String = (AppStartup.SummarySheet.Cells(iCnt, 27).DisplayText.ToString().Trim.ToUpper())
                            If Microsoft.VisualBasic.Trim(purCode) <> "" Then
                                ' Each mode flag is only ever switched on here, never off. Once
                                ' one row matches, the flag stays set for the rest of the load.
                                If AppStartup.IsAutoMode = False Then
                                    If UCase(Trim(purCode)) = UCase(ChangeString(objAppLang.sec20IW)) Then
                                        AppStartup.IsAutoMode = True
                                    End If
                                End If
                                If AppStartup.IsVerbose = False Then
                                    If UCase(Trim(purCode)) = UCase(ChangeString(objAppLang.sec94IB)) Then
                                        AppStartup.IsVerbose = True
                                    End If
                                End If
                                If AppStartup.IsDebugMode = False Then
                                    ' The sec1944 code turns on verbose mode together with debug
                                    ' mode.
                                    If UCase(Trim(purCode)) = UCase(ChangeString(objAppLang.sec1944)) Then
                                        AppStartup.IsDebugMode = True
                                        AppStartup.IsVerbose = True
                                    End If
                                End If
                                Dim DR As DataRow = _sourceTable.NewRow()
                                _tryCnt = 0
                                ' CInt rounds the Val result. For example, column 49 text "2.6"
                                ' gives 3, and "abc" or an empty cell gives 0, which falls back to
                                ' the column 22 number.
                                _tryCnt = CInt(Val((AppStartup.SummarySheet.Cells(iCnt, 49).DisplayText)))
                                If (_tryCnt > 0) Then
                                    DR.Item(ChangeString(objAppLang.datColSrNo181)) = _tryCnt
                                Else
                                    DR.Item(ChangeString(objAppLang.datColSrNo181)) = Val((AppStartup.SummarySheet.Cells(iCnt, 22).DisplayText))
                                End If
                                DR.Item(ChangeString(objAppLang.dtGoldOmaments_1)) = AppStartup.SummarySheet.Cells(iCnt, 0).DisplayText
                                DR.Item(ChangeString(objAppLang.dtSrNo_1)) = Val((AppStartup.SummarySheet.Cells(iCnt, 22).DisplayText))
                                ' Val reads only the leading number in the text. For example,
                                ' "1,234" gives 1, "12abc" gives 12 and an empty cell gives 0.
                                DR.Item(ChangeString(objAppLang.dtInvoiceNo)) = Val((AppStartup.SummarySheet.Cells(iCnt, 1).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtInvoiceName)) = AppStartup.SummarySheet.Cells(iCnt, 2).DisplayText.ToUpper()
                                DR.Item(ChangeString(objAppLang.dtInvoiceDate)) = AppStartup.SummarySheet.Cells(iCnt, 3).DisplayText
                                DR.Item(ChangeString(objAppLang.dtBillNo)) = AppStartup.SummarySheet.Cells(iCnt, 23).DisplayText
                                DR.Item(ChangeString(objAppLang.dtBillAmt)) = Val((AppStartup.SummarySheet.Cells(iCnt, 24).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtIdAmount)) = Val((AppStartup.SummarySheet.Cells(iCnt, 25).DisplayText))
                                ' The stored purchase code is uppercased and has the sec94 text
                                ' removed. The rate and counter tests below therefore compare
                                ' against the shortened code, unlike the mode checks above, which
                                ' use the full text.
                                DR.Item(ChangeString(objAppLang.dtPur_Code)) = AppStartup.SummarySheet.Cells(iCnt, 27).DisplayText.ToUpper().Replace(ChangeString(objAppLang.sec94), "")
                                DR.Item(ChangeString(objAppLang.dtPurAmt)) = Val((AppStartup.SummarySheet.Cells(iCnt, 37).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtIdPur_Amt)) = Val((AppStartup.SummarySheet.Cells(iCnt, 38).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtIdTds_Amt)) = Val((AppStartup.SummarySheet.Cells(iCnt, 39).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtLedgerName)) = AppStartup.SummarySheet.Cells(iCnt, 53).DisplayText
                                DR.Item(ChangeString(objAppLang.dtPro_Buyer)) = AppStartup.SummarySheet.Cells(iCnt, 28).DisplayText
                                DR.Item(ChangeString(objAppLang.dtPartyPan)) = AppStartup.SummarySheet.Cells(iCnt, 29).DisplayText
                                DR.Item(ChangeString(objAppLang.dtPartyBlock)) = AppStartup.SummarySheet.Cells(iCnt, 30).DisplayText
                                DR.Item(ChangeString(objAppLang.dtParty_Refundable_Pan)) = AppStartup.SummarySheet.Cells(iCnt, 31).DisplayText
                                DR.Item(ChangeString(objAppLang.dtMobileNo)) = AppStartup.SummarySheet.Cells(iCnt, 32).DisplayText
                                DR.Item(ChangeString(objAppLang.dtEmailAddress)) = Val((AppStartup.SummarySheet.Cells(iCnt, 33).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtSectionAppliedName)) = AppStartup.SummarySheet.Cells(iCnt, 34).DisplayText
                                ' These columns use the cell's stored value converted to text
                                ' rather than its displayed, formatted text.
                                DR.Item(ChangeString(objAppLang.dtMobileDebitParty)) = AppStartup.SummarySheet.Cells(iCnt, 35).Value.ToString()
                                DR.Item(ChangeString(objAppLang.dtIdentityDetails)) = AppStartup.SummarySheet.Cells(iCnt, 36).Value.ToString()
                                DR.Item(ChangeString(objAppLang.dtPro_Buyer_LeaseName)) = AppStartup.SummarySheet.Cells(iCnt, 45).Value.ToString()
                                ' Picks the rate from the shortened purchase code: a sec1944 match
                                ' gives 2, a sec94IB match gives 1, and any other code gives 3.
                                If DR.Item(ChangeString(objAppLang.dtPur_Code)).ToString.Trim.ToUpper = ChangeString(objAppLang.sec1944) Then
                                    DR.Item(ChangeString(objAppLang.dtTds_Rt)) = 2
                                ElseIf DR.Item(ChangeString(objAppLang.dtPur_Code)).ToString.Trim.ToUpper = ChangeString(objAppLang.sec94IB) Then
                                    DR.Item(ChangeString(objAppLang.dtTds_Rt)) = 1
                                Else
                                    DR.Item(ChangeString(objAppLang.dtTds_Rt)) = 3
                                End If
                                ' A blank column 70 stores the localized NA1 text, so the
                                ' certificate column never holds an empty string from this path.
                                If Trim(AppStartup.SummarySheet.Cells(iCnt, 70).DisplayText) = "" Then
                                    DR.Item(ChangeString(objAppLang.dtTds_Rt_Certificate)) = ChangeString(objAppLang.NA1)
                                Else
                                    DR.Item(ChangeString(objAppLang.dtTds_Rt_Certificate)) = AppStartup.SummarySheet.Cells(iCnt, 70).DisplayText
                                End If
                                If AppStartup.SummarySheet.Cells(iCnt, 27).DisplayText.ToUpper().Replace(ChangeString(objAppLang.sec94), "") = ChangeString(objAppLang.sec94IB) Then
                                    MinimumAmount = MinimumAmount + 1
                                End If
                                DR.Item(ChangeString(objAppLang.dtState_Name)) = AppStartup.SummarySheet.Cells(iCnt, 4).DisplayText
                                DR.Item(ChangeString(objAppLang.dtAlfa_Num)) = Val((AppStartup.SummarySheet.Cells(iCnt, 5).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtTeen_Code)) = AppStartup.SummarySheet.Cells(iCnt, 6).DisplayText
                                DR.Item(ChangeString(objAppLang.dtBranchDDo_Code)) = AppStartup.SummarySheet.Cells(iCnt, 7).DisplayText.Trim()
                                DR.Item(ChangeString(objAppLang.dtChallanNo_)) = Val((AppStartup.SummarySheet.Cells(iCnt, 8).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtChallanDate_)) = AppStartup.SummarySheet.Cells(iCnt, 9).DisplayText.ToString()
                                DR.Item(ChangeString(objAppLang.datColTdsMonth_)) = Val((AppStartup.SummarySheet.Cells(iCnt, 10).DisplayText))
                                DR.Item(ChangeString(objAppLang.datColTdsYear_)) = Val((AppStartup.SummarySheet.Cells(iCnt, 11).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtId_Tot_Tds_)) = Val((AppStartup.SummarySheet.Cells(iCnt, 12).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtIsPurchase_Return)) = Val((AppStartup.SummarySheet.Cells(iCnt, 13).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtCorr_Invoice_No)) = AppStartup.SummarySheet.Cells(iCnt, 14).DisplayText
                                DR.Item(ChangeString(objAppLang.dtCorr_Invoice_Date)) = Val((AppStartup.SummarySheet.Cells(iCnt, 15).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtCorr_Purchase_Code)) = AppStartup.SummarySheet.Cells(iCnt, 16).DisplayText
                                DR.Item(ChangeString(objAppLang.dtCorr_Sales_Amount)) = AppStartup.SummarySheet.Cells(iCnt, 17).DisplayText
                                DR.Item(ChangeString(objAppLang.dtCorr_TDS_Amount)) = Val((AppStartup.SummarySheet.Cells(iCnt, 18).DisplayText))
                                ' Only when column 5 and column 18 both read as 0 and column 17
                                ' has text is the column 18 value replaced. The replacement is
                                ' FindNameByCode's result for the numeric value of the column 17
                                ' text.
                                If Val(DR.Item(ChangeString(objAppLang.dtAlfa_Num))) = 0 And Val(DR.Item(ChangeString(objAppLang.dtCorr_TDS_Amount))) = 0 And AppStartup.SummarySheet.Cells(iCnt, 17).DisplayText <> "" Then
                                    DR.Item(ChangeString(objAppLang.dtCorr_TDS_Amount)) = FindNameByCode(Val(DR.Item(ChangeString(objAppLang.dtCorr_Sales_Amount))))
                                End If
                                DR.Item(ChangeString(objAppLang.dtCorr_Pan_Number)) = AppStartup.SummarySheet.Cells(iCnt, 19).DisplayText
                                DR.Item(ChangeString(objAppLang.dtCorr_Ind_Len)) = AppStartup.SummarySheet.Cells(iCnt, 20).DisplayText
                                DR.Item(ChangeString(objAppLang.dtCorr_Party_Code)) = Val((AppStartup.SummarySheet.Cells(iCnt, 21).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtSrNo_1)) = Val((AppStartup.SummarySheet.Cells(iCnt, 22).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtBillNo)) = AppStartup.SummarySheet.Cells(iCnt, 23).DisplayText
                                DR.Item(ChangeString(objAppLang.dtBillAmt)) = Val((AppStartup.SummarySheet.Cells(iCnt, 24).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtIdAmount)) = Val((AppStartup.SummarySheet.Cells(iCnt, 25).DisplayText))
                                DR.Item(ChangeString(objAppLang.dtCorr_Invoice_No_Posting)) = AppStartup.SummarySheet.Cells(iCnt, 42).DisplayText
                            ' Each of the four fields from here on takes its primary column (42,
                            ' 43, 44 or 45) and falls back to a later column (54, 55, 56 or 57)
                            ' when the primary value reads as empty.
                            If LicenseValidator.ToSafeString(DR.Item(ChangeString(objAppLang.dtCorr_Invoice_No_Posting))) = "" Then
                                DR.Item(ChangeString(objAppLang.dtCorr_Invoice_No_Posting)) = AppStartup.SummarySheet.Cells(iCnt, 54).DisplayText
                            End If
                            DR.Item(ChangeString(objAppLang.dtCorr_Party_GST)) = AppStartup.SummarySheet.Cells(iCnt, 43).DisplayText
                            If LicenseValidator.ToSafeString(DR.Item(ChangeString(objAppLang.dtCorr_Party_GST))) = "" Then
                                DR.Item(ChangeString(objAppLang.dtCorr_Party_GST)) = AppStartup.SummarySheet.Cells(iCnt, 55).DisplayText
                            End If
                            DR.Item(ChangeString(objAppLang.dtCorr_Party_GST_Remove)) = AppStartup.SummarySheet.Cells(iCnt, 44).DisplayText.ToString()
                            If LicenseValidator.ToSafeString(DR.Item(ChangeString(objAppLang.dtCorr_Party_GST_Remove))) = "" Then
                                DR.Item(ChangeString(objAppLang.dtCorr_Party_GST_Remove)) = AppStartup.SummarySheet.Cells(iCnt, 56).DisplayText.ToString()
                            End If
                            ' This overwrites the value set from column 45 earlier, so the row
                            ' keeps this DisplayText value, or the column 57 fallback.
                            DR.Item(ChangeString(objAppLang.dtPro_Buyer_LeaseName)) = AppStartup.SummarySheet.Cells(iCnt, 45).DisplayText
                            If LicenseValidator.ToSafeString(DR.Item(ChangeString(objAppLang.dtPro_Buyer_LeaseName))) = "" Then
                                DR.Item(ChangeString(objAppLang.dtPro_Buyer_LeaseName)) = AppStartup.SummarySheet.Cells(iCnt, 57).DisplayText
                            End If
                            DR.Item(ChangeString(objAppLang.dtBank_Reference_No)) = Val((AppStartup.SummarySheet.Cells(iCnt, 46).DisplayText))
                            DR.Item(ChangeString(objAppLang.dtBank_Credit_Dt)) = Val((AppStartup.SummarySheet.Cells(iCnt, 47).DisplayText))
                            DR.Item(ChangeString(objAppLang.dtId_Remarks)) = Val((AppStartup.SummarySheet.Cells(iCnt, 48).DisplayText))
                            ' Column 51 matching ADV1 or ADVANCE is stored as ADVANCE. Any other
                            ' value, blank included, becomes TCS_regular. The cell text is
                            ' uppercased before the comparison, and the localized texts are not.
                            If (AppStartup.SummarySheet.Cells(iCnt, 51).DisplayText.Trim().ToUpper = ChangeString(objAppLang.ADV1) Or AppStartup.SummarySheet.Cells(iCnt, 51).DisplayText.Trim().ToUpper() = ChangeString(objAppLang.ADVANCE)) Then
                                DR.Item(ChangeString(objAppLang.dt_TCS_ReturnType)) = ChangeString(objAppLang.ADVANCE)
                            Else
                                DR.Item(ChangeString(objAppLang.dt_TCS_ReturnType)) = ChangeString(objAppLang.TCS_regular)
                            End If

                            _sourceTable.Rows.Add(DR)
                            End If
                        _addedRowCount += 1
                        ' The event is never set in this method and the timeout argument is 0, so
                        ' the call returns at once instead of holding up the loop between rows.
                        CoWaitForMultipleHandles(0, 0, waitHandels.Length, waitHandels, waitedHandle1)

                End Select
            Next
            ' Disposed once the loop no longer needs the raw handle. A later failure disposes it
            ' again in the catch block.
            manualResetEvent.Dispose()
            If intRowCntr > 0 Then
                ' AcceptChanges marks the added rows as unchanged, so later change tracking on
                ' _sourceTable starts from the loaded data.
                _sourceTable.AcceptChanges()
            End If
            AppStartup.WriteLog(ChangeString(objAppLang.dataReterived1), ChangeString(objAppLang.accessingExcel1), ChangeString(objAppLang.GetCorrectData_Revised1))
            ' When AppStartup.Total is below 1, the sheet index moves to the next sheet and the
            ' ready-to-upload message is shown.
            If AppStartup.Total < 1 Then
                AppStartup.SheetIndex = AppStartup.SheetIndex + 1
                MsgBox(ChangeString(objAppLang.Msg_ReadyToUpload), MsgBoxStyle.Information, ChangeString(objAppLang.Thid_AppTitle))
            End If
            AppStartup.SourceWorkbook.EndUpdate()
            ' Clearing the flag after EndUpdate means the catch block will not call EndUpdate a
            ' second time.
            updateStarted = False
        Catch ex As Exception
            If updateStarted Then
                AppStartup.SourceWorkbook.EndUpdate()
            End If
            If manualResetEvent IsNot Nothing Then
                manualResetEvent.Dispose()
            End If
            ' Only the error path closes the wait message in this method.
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, Me.Name, ChangeString(objAppLang.GetCorrectData_Revised1))
            MsgBox(ex.Message.ToString())
        End Try
    End Sub
End Class
