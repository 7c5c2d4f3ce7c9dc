' Copies rows of a worksheet from the spreadsheet control's document into RecordTable, one DataRow
' per sheet row, with fixed column positions mapped to named fields. ImportWorksheetRows4 first
' prepares the table and checks that the source workbook has at least eight sheets. It then
' records a four-character version text and walks the control sheet from its third row down,
' stopping at a row whose first three cells are blank or at the end of the data range. The
' workbook is held in update mode during the walk, and the Finally block releases it if an error
' interrupts the loop. Success and failure are both logged through AppStartup.WriteLog.
Imports DevExpress.Spreadsheet
Imports System.Text
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Results are left in RecordTable and _addedRowCount; nothing is returned. On error the
    ''' message is shown with MsgBox and the method ends without rethrowing.
    ''' </summary>
    Private Sub ImportWorksheetRows4()

        ' BuildDataTable runs before the sheet-count check, so it runs even when the import
        ' returns early with no rows read.
        BuildDataTable()
        Dim strMsg As New StringBuilder
        ' The counter is reset ahead of the early return, so it reads 0 when the workbook has
        ' fewer than eight sheets.
        _addedRowCount = 0
        Dim inUpdate As Boolean = False
        Try
            RecordIndex = 0
            ' The count check and the version read below use whatever SourceWorkbook and DataSheet
            ' held on entry; SourceWorkbook is switched to the control's document only afterwards.
            ' Returning here inside Try still runs Finally, but inUpdate is False, so EndUpdate is
            ' not called.
            If Not AppStartup.SourceWorkbook.Sheets.Count >= 8 Then
                Return
            End If
            ' Strings.Left takes at most the first four characters; shorter text is kept as it is.
            AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' The control sheet is looked up by a name obtained from StringDecoder.ReadString;
            ' every read in the loop comes from this sheet.
            AppStartup.ControlSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(67152))
            ' BottomRowIndex is the zero-based index of the last row in the sheet's used range,
            ' and the loop includes that row.
            Dim Last_RowIndex As Integer = AppStartup.ControlSheet.GetDataRange.BottomRowIndex
            ' inUpdate is set right after BeginUpdate so Finally knows whether a matching
            ' EndUpdate is still owed.
            AppStartup.SourceWorkbook.BeginUpdate()
            inUpdate = True
            ' Row and column indices are zero-based, so starting at 2 skips the first two sheet
            ' rows; with BottomRowIndex 10, sheet rows 3 through 11 are candidates. If
            ' BottomRowIndex is below 2, the loop body never runs.
            For r As Double = 2 To Last_RowIndex
                ' The walk stops at the first row whose columns A, B and C are all blank after
                ' trimming, and later rows are not read even if they hold data. For example, blank
                ' A–C at index 5 means only indices 2–4 become records.
                If Trim(AppStartup.ControlSheet.Cells(r, 0).DisplayText.ToString) = "" And Trim(AppStartup.ControlSheet.Cells(r, 1).DisplayText.ToString) = "" And Trim(AppStartup.ControlSheet.Cells(r, 2).DisplayText.ToString) = "" Then
                    Exit For
                End If
                ' NewRow only creates a row with RecordTable's schema; it joins the table when
                ' Rows.Add runs below, so an exception while filling fields leaves that row out.
                Dim nr As DataRow = RecordTable.NewRow() 'create a new datarow with the schema of dt
                Dim sType As String = AppStartup.ControlSheet.Cells(r, 4).DisplayText.Trim.ToUpper
                ' Figures are read from the cells' values, not their shown text, so digit
                ' grouping such as "1,250" does not cut them short. Val returns 0 for empty or
                ' non-numeric text, so blank figure cells become 0.
                nr("ID") = Val(AppStartup.ControlSheet.Cells(r, 0).Value.ToString)
                ' These four fields keep the cell text as displayed and untrimmed, so number
                ' formatting and leading or trailing spaces pass through unchanged.
                nr("drcr") = AppStartup.ControlSheet.Cells(r, 1).DisplayText.ToString
                nr("openCrDr") = AppStartup.ControlSheet.Cells(r, 2).DisplayText.ToString
                nr("areaname") = AppStartup.ControlSheet.Cells(r, 3).DisplayText.ToString
                nr("PartyName") = AppStartup.ControlSheet.Cells(r, 4).DisplayText.ToString
                nr("SaleBasic") = Val(AppStartup.ControlSheet.Cells(r, 5).Value.ToString)
                nr("STCG111ANonChepter") = Val(AppStartup.ControlSheet.Cells(r, 6).Value.ToString)
                nr("STCG111ALongChepter") = Val(AppStartup.ControlSheet.Cells(r, 7).Value.ToString)
                nr("LTCG112A") = Val(AppStartup.ControlSheet.Cells(r, 8).Value.ToString)
                nr("ChptVIATotal") = Val(AppStartup.ControlSheet.Cells(r, 9).Value.ToString)
                nr("LTCG112ANonHold") = Val(AppStartup.ControlSheet.Cells(r, 10).Value.ToString)
                nr("VOLTCG112ANotAMT") = Val(AppStartup.ControlSheet.Cells(r, 11).Value.ToString)
                nr("VOLTCG112AIntNotAmt") = Val(AppStartup.ControlSheet.Cells(r, 12).Value.ToString)
                nr("STCG40A") = Val(AppStartup.ControlSheet.Cells(r, 13).Value.ToString)
                nr("LTCG40B") = Val(AppStartup.ControlSheet.Cells(r, 14).Value.ToString)
                nr("AdjSTCGAgLTCL40A") = Val(AppStartup.ControlSheet.Cells(r, 15).Value.ToString)
                nr("AdjLTCGAgSTCL40B") = Val(AppStartup.ControlSheet.Cells(r, 16).Value.ToString)
                nr("OthLTCL40A") = Val(AppStartup.ControlSheet.Cells(r, 17).Value.ToString)
                nr("OthSTCL40B") = Val(AppStartup.ControlSheet.Cells(r, 18).Value.ToString)
                nr("DIV115BBDA") = Val(AppStartup.ControlSheet.Cells(r, 19).Value.ToString)
                nr("DIV115BBDB") = Val(AppStartup.ControlSheet.Cells(r, 20).Value.ToString)
                nr("DIV115BBDC") = Val(AppStartup.ControlSheet.Cells(r, 21).Value.ToString)
                nr("DIV111ABA") = Val(AppStartup.ControlSheet.Cells(r, 22).Value.ToString)
                nr("DIV111ABB") = Val(AppStartup.ControlSheet.Cells(r, 23).Value.ToString)
                nr("DIV115BBDAILN") = Val(AppStartup.ControlSheet.Cells(r, 24).Value.ToString)
                nr("ChptVIADetails") = Val(AppStartup.ControlSheet.Cells(r, 25).Value.ToString)
                nr("Sect80GA") = Val(AppStartup.ControlSheet.Cells(r, 23).Value.ToString)
                nr("Sect80GQualOneA") = Val(AppStartup.ControlSheet.Cells(r, 24).Value.ToString)
                nr("Sect80GA2") = Val(AppStartup.ControlSheet.Cells(r, 25).Value.ToString)
                nr("Sect80GB") = Val(AppStartup.ControlSheet.Cells(r, 26).Value.ToString)
                nr("Sect80GQualOneB") = Val(AppStartup.ControlSheet.Cells(r, 27).Value.ToString)
                nr("Sect80GB2") = Val(AppStartup.ControlSheet.Cells(r, 28).Value.ToString)
                nr("Sect80GGA") = Val(AppStartup.ControlSheet.Cells(r, 29).Value.ToString)
                nr("Sect80QQBQualOneGA") = Val(AppStartup.ControlSheet.Cells(r, 30).Value.ToString)
                nr("Sect80QQBGA2") = Val(AppStartup.ControlSheet.Cells(r, 31).Value.ToString)
                nr("Sect80QQBGB") = Val(AppStartup.ControlSheet.Cells(r, 32).Value.ToString)
                nr("Sect80QQBGACRCL") = Val(AppStartup.ControlSheet.Cells(r, 33).Value.ToString)
                nr("Sect80QQBDP80") = Val(AppStartup.ControlSheet.Cells(r, 34).Value.ToString)
                nr("Sect80QQBELCPBP") = Val(AppStartup.ControlSheet.Cells(r, 35).Value.ToString)
                nr("Sect80QQBGUARA") = Val(AppStartup.ControlSheet.Cells(r, 36).Value.ToString)
                nr("Sect80DD") = Val(AppStartup.ControlSheet.Cells(r, 37).Value.ToString)
                nr("ChptVIADTotalTDCH80PTHP") = Val(AppStartup.ControlSheet.Cells(r, 38).Value.ToString)
                nr("ChptVIADTotalTDCH80PTHP2") = Val(AppStartup.ControlSheet.Cells(r, 39).Value.ToString)
                nr("Sect80TTA") = Val(AppStartup.ControlSheet.Cells(r, 40).Value.ToString)
                nr("Sect80U") = Val(AppStartup.ControlSheet.Cells(r, 41).Value.ToString)
                nr("Sect80U2") = Val(AppStartup.ControlSheet.Cells(r, 42).Value.ToString)
                nr("Sect80CDDB") = Val(AppStartup.ControlSheet.Cells(r, 43).Value.ToString)
                nr("Sect80CDDB2") = Val(AppStartup.ControlSheet.Cells(r, 44).Value.ToString)
                nr("Sect80EE") = Val(AppStartup.ControlSheet.Cells(r, 45).Value.ToString)
                nr("Sect80EEA") = Val(AppStartup.ControlSheet.Cells(r, 46).Value.ToString)
                nr("Sect80DDB") = Val(AppStartup.ControlSheet.Cells(r, 47).Value.ToString)
                nr("Sect80DDBA") = Val(AppStartup.ControlSheet.Cells(r, 48).Value.ToString)
                nr("Sect80E") = Val(AppStartup.ControlSheet.Cells(r, 49).Value.ToString)
                nr("Sect80GG") = Val(AppStartup.ControlSheet.Cells(r, 50).Value.ToString)
                nr("ChptVIADTotal") = Val(AppStartup.ControlSheet.Cells(r, 51).Value.ToString)
                nr("CYLA") = Val(AppStartup.ControlSheet.Cells(r, 52).Value.ToString)
                nr("BFLA") = Val(AppStartup.ControlSheet.Cells(r, 53).Value.ToString)
                nr("CYL") = Val(AppStartup.ControlSheet.Cells(r, 54).Value.ToString)
                nr("BFL") = Val(AppStartup.ControlSheet.Cells(r, 55).Value.ToString)

                nr("DRAttachmessages") = Val(AppStartup.ControlSheet.Cells(r, 56).Value.ToString)

                nr("Sect80DMed") = Val(AppStartup.ControlSheet.Cells(r, 57).Value.ToString)
                nr("Sect80DMedA") = Val(AppStartup.ControlSheet.Cells(r, 58).Value.ToString)
                nr("Sect80G80GGC") = Val(AppStartup.ControlSheet.Cells(r, 59).Value.ToString)
                nr("STCG111ANot") = Val(AppStartup.ControlSheet.Cells(r, 60).Value.ToString)
                nr("TDSDeduction") = Val(AppStartup.ControlSheet.Cells(r, 61).Value.ToString)
                nr("TDSNotDeducted") = Val(AppStartup.ControlSheet.Cells(r, 62).Value.ToString)
                nr("TDSTotalTaxDeducted") = Val(AppStartup.ControlSheet.Cells(r, 63).Value.ToString)
                nr("DeductionofSTCGamt") = Val(AppStartup.ControlSheet.Cells(r, 64).Value.ToString)
                nr("DeductionofLTCGamt") = Val(AppStartup.ControlSheet.Cells(r, 65).Value.ToString)
                nr("RebateonAgriInc") = Val(AppStartup.ControlSheet.Cells(r, 66).Value.ToString)
                nr("MATCreditutilizedinthisyear") = Val(AppStartup.ControlSheet.Cells(r, 67).Value.ToString)

                RecordTable.Rows.Add(nr) 'and add this new datarow to the schemed dt
                _addedRowCount = _addedRowCount + 1
            Next
            ' EndUpdate is called here and inUpdate is cleared next, so the Finally block does not
            ' end the update a second time.
            AppStartup.SourceWorkbook.EndUpdate()
            inUpdate = False
            If _addedRowCount > 0 Then
                ' AcceptChanges marks the new rows as Unchanged, so their RowState no longer shows
                ' them as Added. The call is skipped when the loop added nothing.
                RecordTable.AcceptChanges()
            End If
            ' The success entry is written only when the whole loop completes without an
            ' exception.
            AppStartup.WriteLog(StringDecoder.ReadString(67062), StringDecoder.ReadString(51845), StringDecoder.ReadString(68065))
        Catch ex As Exception
            ' On any failure the wait message is closed, the exception is logged under the form's
            ' Name, and its text is shown. Rows already added stay in RecordTable without
            ' AcceptChanges.
            AppStartup.CloseWaitMessage()
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(68065))
            MsgBox(ex.Message.ToString)
            ' Exit Sub still runs the Finally block, which ends the update if the error came
            ' between BeginUpdate and EndUpdate.
            Exit Sub
        Finally
            If inUpdate Then AppStartup.SourceWorkbook.EndUpdate()
        End Try
    End Sub

End Class
