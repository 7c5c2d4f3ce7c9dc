' Fills the employee, deductee and challan drop-downs on the form from worksheets held in the
' shared Activation.AppStartup state. Each method picks a worksheet either by comparing
' AppStartup.DownloadUrl with strings from StringDecoder.ReadString or by a column letter, and
' stores that sheet back into AppStartup as ArchiveSheet or SummarySheet. It then walks the data
' rows from the third row down to the last used row, collects cell display text, removes
' duplicates and binds the list to a combo box with a prompt text. FillDeducteeCombo and
' FillChallanCombo both rebind cboChallanNo, so whichever runs last decides its contents.
' Exceptions are logged through WriteLog and not rethrown.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Public Sub FillSalaryCombo(ByVal colname As String)
        Dim lstt As New List(Of String)
        Dim TotRow1 As Double = 0

        Try
            ' A sheet is chosen and TotRow1 is set only when DownloadUrl matches. Otherwise
            ' TotRow1 stays 0, the loops below add nothing, and the combo is bound to an empty
            ' list.
            If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(18055) Then

                ' "P" maps to Sheet3 and "Q" to Sheet4. Any other letter, "W" included, maps to
                ' Sheet5.
                If colname = "P" Then
                    Activation.AppStartup.ArchiveSheet = Activation.AppStartup.SourceWorkbook.Worksheets("Sheet3")
                ElseIf colname = "Q" Then
                    Activation.AppStartup.ArchiveSheet = Activation.AppStartup.SourceWorkbook.Worksheets("Sheet4")
                Else
                    Activation.AppStartup.ArchiveSheet = Activation.AppStartup.SourceWorkbook.Worksheets("Sheet5")
                End If

                Dim currentRange1 As DevExpress.Spreadsheet.Range = Activation.AppStartup.ArchiveSheet.GetDataRange()
                TotRow1 = 0
                ' BottomRowIndex is the zero-based index of the last used row. For example, data
                ' ending on worksheet row 10 gives 9.
                TotRow1 = currentRange1.BottomRowIndex

            End If

            If colname = "P" Or colname = "W" Then
                lstt.Clear()
                ' Runs from index 2 to TotRow1 inclusive, so the first two rows are skipped. With
                ' TotRow1 = 9, indices 2 to 9 give eight rows. Cells takes zero-based row and
                ' column indices, so column 3 is column D.
                For ij As Double = 2 To TotRow1
                    lstt.Add(Activation.AppStartup.ArchiveSheet.Cells(ij, 3).DisplayText)
                Next

                ' Distinct keeps the first occurrence of each name in sheet order. Blank cells add
                ' at most one empty entry.
                lstt = lstt.Distinct.ToList

                cboEmployee.DisplayMember = "EmplName"
                cboEmployee.ValueMember = "EmplName"
                cboEmployee.DataSource = lstt
                ' The prompt is set after binding so it replaces the text of the item that the
                ' binding selected.
                cboEmployee.Text = "--Select Employee--"

            ElseIf colname = "Q" Then
                lstt.Clear()
                For ij As Double = 2 To TotRow1
                    ' For the "Q" sheet, names come from column index 2 (column C) instead of
                    ' column D.
                    lstt.Add(Activation.AppStartup.ArchiveSheet.Cells(ij, 2).DisplayText)
                Next

                lstt = lstt.Distinct.ToList

                cboEmployee.DisplayMember = "EmplName"
                cboEmployee.ValueMember = "EmplName"
                cboEmployee.DataSource = lstt
                cboEmployee.Text = "--Select Employee--"
            End If

        Catch ex As Exception
            ' Logs the exception with the form name and this method's label. The combo keeps
            ' whatever state it had when the failure happened.
            Activation.AppStartup.WriteLog(ex, Name, "Function:FillSalaryCombo")
        End Try
    End Sub

    Public Sub FillDeducteeCombo()
        Dim TotRow As Double

        ' dtDeductee gets one row per non-blank deductee cell. Only its DeducteeCode column is
        ' read when the combo is bound.
        Dim dtDeductee As New DataTable
        Dim dtChallan As New DataTable

        Try


            dtChallan.Columns.Add("Challan_No", GetType(System.Int32))
            dtDeductee.Columns.Add("Challan_No", GetType(System.Int32))
            Dim deducteeColumn As System.Data.DataColumn = dtDeductee.Columns.Add("DeducteeCode", GetType(System.String))


            ' Both combos are unbound before the tables are rebuilt. If an exception follows, they
            ' stay empty and unbound.
            With cboChallanNo
                .DataSource = Nothing
                .DataBindings.Clear()
            End With

            With cboDeductee
                .DataSource = Nothing
                .DataBindings.Clear()
            End With

            ' There are three sheet layouts. The deductee code is read from column index 4 (E) in
            ' every branch. The challan number comes from index 19 (T), 11 (L) or 18 (S),
            ' depending on which branch matches.
            If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29148) Then

                Activation.AppStartup.SummarySheet = Activation.AppStartup.SourceWorkbook.Worksheets(Activation.StringDecoder.ReadString(30733))
                Dim fifthSheet = SpreadsheetControl1.Document.Worksheets(4)

                Dim currentRange As DevExpress.Spreadsheet.Range = Activation.AppStartup.SummarySheet.GetDataRange()
                TotRow = 0
                TotRow = currentRange.BottomRowIndex

                For ij As Double = 2 To TotRow
                    ' The deductee cell and the challan cell are tested separately. A row can add
                    ' a deductee without a challan, and the reverse.
                    If Activation.AppStartup.SummarySheet.Cells(ij, 4).DisplayText.Trim <> "" Then

                        Dim dtDeducteerow As DataRow = dtDeductee.NewRow()
                        ' Holds the zero-based worksheet row index, not a challan number.
                        dtDeducteerow("Challan_No") = ij
                        dtDeducteerow("DeducteeCode") = Activation.AppStartup.SummarySheet.Cells(ij, 4).DisplayText.Trim

                        dtDeductee.Rows.Add(dtDeducteerow)

                    End If

                    If Activation.AppStartup.SummarySheet.Cells(ij, 19).DisplayText.Trim <> "" Then
                        Dim dtChallanrow As DataRow = dtChallan.NewRow()
                        ' Val parses the leading numeric part of the text. "123/A" gives 123, and
                        ' text with no leading digits gives 0. The result is stored in the Int32
                        ' column.
                        dtChallanrow("Challan_No") = Val(Activation.AppStartup.SummarySheet.Cells(ij, 19).DisplayText.Trim)

                        dtChallan.Rows.Add(dtChallanrow)
                    End If

                Next


            ElseIf Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(18055) Then

                Activation.AppStartup.SummarySheet = Activation.AppStartup.SourceWorkbook.Worksheets("ChallanDetails")
                Dim fifthSheet = SpreadsheetControl1.Document.Worksheets(4)

                Dim currentRange As DevExpress.Spreadsheet.Range = Activation.AppStartup.SummarySheet.GetDataRange()
                TotRow = 0
                TotRow = currentRange.BottomRowIndex

                For ij As Double = 2 To TotRow
                    If Activation.AppStartup.SummarySheet.Cells(ij, 4).DisplayText.Trim <> "" Then
                        Dim dtDeducteerow As DataRow = dtDeductee.NewRow()
                        dtDeducteerow("Challan_No") = ij
                        dtDeducteerow("DeducteeCode") = Activation.AppStartup.SummarySheet.Cells(ij, 4).DisplayText.Trim

                        dtDeductee.Rows.Add(dtDeducteerow)
                    End If

                    ' This layout reads challan numbers from column index 11 (L).
                    If Activation.AppStartup.SummarySheet.Cells(ij, 11).DisplayText.Trim <> "" Then

                        Dim dtChallanrow As DataRow = dtChallan.NewRow()
                        dtChallanrow("Challan_No") = Val(Activation.AppStartup.SummarySheet.Cells(ij, 11).DisplayText.Trim)

                        dtChallan.Rows.Add(dtChallanrow)
                    End If

                Next
            Else
                Activation.AppStartup.SummarySheet = Activation.AppStartup.SourceWorkbook.Worksheets("ChallanDetails")
                Dim fifthSheet = SpreadsheetControl1.Document.Worksheets(4)

                Dim currentRange As DevExpress.Spreadsheet.Range = Activation.AppStartup.SummarySheet.GetDataRange()
                TotRow = 0
                TotRow = currentRange.BottomRowIndex

                For ij As Double = 2 To TotRow
                    If Activation.AppStartup.SummarySheet.Cells(ij, 4).DisplayText.Trim <> "" Then
                        Dim dtDeducteerow As DataRow = dtDeductee.NewRow()
                        dtDeducteerow("Challan_No") = ij
                        dtDeducteerow("DeducteeCode") = Activation.AppStartup.SummarySheet.Cells(ij, 4).DisplayText.Trim

                        dtDeductee.Rows.Add(dtDeducteerow)
                    End If

                    ' This layout reads challan numbers from column index 18 (S).
                    If Activation.AppStartup.SummarySheet.Cells(ij, 18).DisplayText.Trim <> "" Then

                        Dim dtChallanrow As DataRow = dtChallan.NewRow()
                        dtChallanrow("Challan_No") = Val(Activation.AppStartup.SummarySheet.Cells(ij, 18).DisplayText.Trim)

                        dtChallan.Rows.Add(dtChallanrow)
                    End If

                Next

            End If
            ' Marks every added row as unchanged. Nothing later in this method depends on row
            ' state.
            dtChallan.AcceptChanges()
            dtDeductee.AcceptChanges()

            ' Projects the deductee codes and removes duplicates, so a code that appears on many
            ' rows shows up once.
            Dim DeducteeLst1 As List(Of String) = (From item In dtDeductee.AsEnumerable() Select item.Field(Of String)("DeducteeCode")).Distinct.ToList
            cboDeductee.DisplayMember = "DeducteeCode"
            cboDeductee.ValueMember = "DeducteeCode"
            cboDeductee.DataSource = DeducteeLst1
            cboDeductee.Text = "--Select Deductee--"

            ' Duplicate challan numbers collapse to one entry in first-seen order. A 0 produced by
            ' Val counts as an ordinary value.
            Dim ChallanLst1 As List(Of Integer) = (From item In dtChallan.AsEnumerable() Select item.Field(Of Integer)("Challan_No")).Distinct.ToList
            cboChallanNo.DisplayMember = "Challan_No"
            cboChallanNo.ValueMember = "Challan_No"
            cboChallanNo.DataSource = ChallanLst1
            cboChallanNo.Text = "--Select ChallanNo.--"


        Catch ex As Exception
            Activation.AppStartup.WriteLog(ex, Name, "Function:FillDeducteeCombo")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds only the challan list. It reads from the workbook loaded in SpreadsheetControl1,
    ''' whereas FillDeducteeCombo reads from AppStartup.SourceWorkbook.
    ''' </summary>
    Public Sub FillChallanCombo()
        Dim TotRow As Double

        Dim dtChallan As New DataTable

        Try
            Dim challanColumn As System.Data.DataColumn = dtChallan.Columns.Add("Challan_No", GetType(System.Int32))

            Dim workbook As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document

            With cboChallanNo
                .DataSource = Nothing
                .DataBindings.Clear()
            End With


            ' Uses the same DownloadUrl tests and challan columns (19, 11, 18) as
            ' FillDeducteeCombo, but opens the sheets through the control's document.
            If Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(29148) Then

                Activation.AppStartup.SummarySheet = workbook.Worksheets(Activation.StringDecoder.ReadString(30733))
                Dim fifthSheet = SpreadsheetControl1.Document.Worksheets(4)

                Dim currentRange As DevExpress.Spreadsheet.Range = Activation.AppStartup.SummarySheet.GetDataRange()
                TotRow = 0
                TotRow = currentRange.BottomRowIndex

                ' Starts at index 2, skipping the first two rows, and ends at the last used row.
                For ij As Double = 2 To TotRow

                    If Activation.AppStartup.SummarySheet.Cells(ij, 19).DisplayText.Trim <> "" Then
                        Dim dtChallanrow As DataRow = dtChallan.NewRow()
                        dtChallanrow("Challan_No") = Val(Activation.AppStartup.SummarySheet.Cells(ij, 19).DisplayText.Trim)

                        dtChallan.Rows.Add(dtChallanrow)
                    End If

                Next

            ElseIf Activation.AppStartup.DownloadUrl = Activation.StringDecoder.ReadString(18055) Then

                Activation.AppStartup.SummarySheet = workbook.Worksheets("ChallanDetails")
                Dim fifthSheet = SpreadsheetControl1.Document.Worksheets(4)

                Dim currentRange As DevExpress.Spreadsheet.Range = Activation.AppStartup.SummarySheet.GetDataRange()
                TotRow = 0
                TotRow = currentRange.BottomRowIndex

                For ij As Double = 2 To TotRow
                    If Activation.AppStartup.SummarySheet.Cells(ij, 11).DisplayText.Trim <> "" Then

                        Dim dtChallanrow As DataRow = dtChallan.NewRow()
                        dtChallanrow("Challan_No") = Val(Activation.AppStartup.SummarySheet.Cells(ij, 11).DisplayText.Trim)

                        dtChallan.Rows.Add(dtChallanrow)
                    End If

                Next
            Else
                Activation.AppStartup.SummarySheet = workbook.Worksheets("ChallanDetails")
                Dim fifthSheet = SpreadsheetControl1.Document.Worksheets(4)

                Dim currentRange As DevExpress.Spreadsheet.Range = Activation.AppStartup.SummarySheet.GetDataRange()
                TotRow = 0
                TotRow = currentRange.BottomRowIndex

                For ij As Double = 2 To TotRow
                    If Activation.AppStartup.SummarySheet.Cells(ij, 18).DisplayText.Trim <> "" Then

                        Dim dtChallanrow As DataRow = dtChallan.NewRow()
                        dtChallanrow("Challan_No") = Val(Activation.AppStartup.SummarySheet.Cells(ij, 18).DisplayText.Trim)

                        dtChallan.Rows.Add(dtChallanrow)
                    End If

                Next
            End If

            ' Only the challan table exists here, so it is the only table whose changes are
            ' accepted.
            dtChallan.AcceptChanges()

            ' Field(Of Int32) reads back the converted Val result. Distinct then leaves one entry
            ' per challan number for the combo.
            Dim ChallanLst1 As List(Of Int32) = (From item In dtChallan.AsEnumerable() Select item.Field(Of Int32)("Challan_No")).Distinct.ToList
            cboChallanNo.DisplayMember = "Challan_No"
            cboChallanNo.ValueMember = "Challan_No"
            cboChallanNo.DataSource = ChallanLst1
            cboChallanNo.Text = "--Select ChallanNo.--"


        Catch ex As Exception
            ' The error is logged and not rethrown. cboChallanNo stays unbound if the failure came
            ' after it was cleared.
            Activation.AppStartup.WriteLog(ex, Name, "Function:FillChallanCombo")
        End Try

    End Sub


End Class
