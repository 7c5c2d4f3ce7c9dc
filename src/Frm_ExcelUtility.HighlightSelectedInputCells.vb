' Handles a menu click that works on the rows covered by the first selected range of the
' spreadsheet control, applying the changes to AppStartup.SummarySheet. AppStartup.DownloadUrl is
' compared with decoded strings to pick one of three layouts; each layout has its own set of cell
' addresses and its own zero-based marker column (21, 27 or 28). For each row in the layout, some
' ranges are unlocked and filled yellow, some get the decoded value at key 1013 and are
' right-aligned, and one cell gets the decoded value at key 28448. Each branch runs between
' SourceWorkbook.BeginUpdate and EndUpdate. If the sheet is protected, it is unprotected with the
' decoded string at key 31643. The same string is passed to Protect afterwards, so the sheet ends
' up protected whether or not it was protected before.
Imports DevExpress.Spreadsheet
Imports DevExpress.Export
Imports DevExpress.XtraSpreadsheet

Imports WatiN
Imports WatiN.Core
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Addresses are built as text: a decoded prefix, the 1-based row number, a decoded separator,
    ''' and the row number again, so each address depends only on the row. If DownloadUrl matches
    ''' none of the compared strings, the handler changes nothing on the sheet.
    ''' </summary>
    Private Sub HighlightSelectedInputCells(sender As Object, e As EventArgs) Handles MarkDeducteeAmtasZeroMenuItem1.Click
        Dim CurRowCount As String
        Dim AmountPaidCheckAmount, AmountPaidcheckValue As String
        ' Only the second and third branches assign this address.
        Dim TaxdepositedDate As String
        Dim aCheckAmountSection, aCheckValueSection As String
        Dim IncomeChargable, ITDeducted, EduCess As String
        ' These hold 1-based row numbers that bound the loops in every branch; both ends are
        ' included.
        Dim StartRange, EndRange As Integer
        Dim SrIndex As Integer

        ' RowIndex is zero-based, while the text addresses need a 1-based row, so one is added; an
        ' active cell with RowIndex 4 gives "5".
        CurRowCount = CStr(SpreadsheetControl1.ActiveCell.RowIndex + 1)
        ' These two addresses come from the active cell's row, but every loop rebuilds them from
        ' SrIndex before they are used, so the loops never use the row computed here.
        AmountPaidCheckAmount = StringDecoder.ReadString(34644) & CurRowCount & StringDecoder.ReadString(49244) & CurRowCount
        AmountPaidcheckValue = StringDecoder.ReadString(29797) & CurRowCount & StringDecoder.ReadString(36335) & CurRowCount

        ' The address strings start empty; each branch fills in only the ones its layout needs.
        aCheckAmountSection = ""
        aCheckValueSection = ""
        IncomeChargable = ""
        ITDeducted = ""
        EduCess = ""

        ' Both bounds stay 0 if GetSelectedRanges returns no ranges.
        StartRange = 0
        EndRange = 0

        ' Only the first range of a multi-area selection is used, because the loop exits after one
        ' pass; any other selected areas are ignored.
        Dim Selectedranges As System.Collections.Generic.IList(Of DevExpress.Spreadsheet.Range) = SpreadsheetControl1.GetSelectedRanges()

        For Each range As DevExpress.Spreadsheet.Range In Selectedranges
            ' TopRowIndex and BottomRowIndex are zero-based, so one is added to each. A selection
            ' from index 9 to 11 gives StartRange 10 and EndRange 12, so the loop runs for rows
            ' 10, 11 and 12.
            EndRange = range.BottomRowIndex + 1
            StartRange = range.TopRowIndex + 1
            Exit For
        Next

        ' First layout: the marker goes in zero-based column 21 (column V), and four addresses are
        ' used per row.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then

            ' BeginUpdate batches the edits until EndUpdate below. Both the protected and
            ' unprotected paths fall through to that EndUpdate call.
            AppStartup.SourceWorkbook.BeginUpdate()
            If (AppStartup.SummarySheet.IsProtected = True) Then
                Dim yStatus As Boolean
                ' The result of Unprotect is stored in yStatus, but the code does not branch on
                ' it; the loop runs either way.
                yStatus = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))

                ' For runs from StartRange to EndRange inclusive, so a one-row selection still
                ' runs once.
                For SrIndex = StartRange To EndRange

                    ' All four addresses are rebuilt for the current SrIndex. Both check addresses
                    ' end with the same row number as the amount addresses, so every change in one
                    ' pass stays on a single row.
                    aCheckAmountSection = StringDecoder.ReadString(34823) & SrIndex & StringDecoder.ReadString(49244) & SrIndex
                    aCheckValueSection = StringDecoder.ReadString(29797) & SrIndex & StringDecoder.ReadString(49344) & SrIndex
                    AmountPaidCheckAmount = StringDecoder.ReadString(34644) & SrIndex & StringDecoder.ReadString(49244) & SrIndex
                    AmountPaidcheckValue = StringDecoder.ReadString(29797) & SrIndex & StringDecoder.ReadString(36335) & SrIndex

                    ' Cells takes zero-based indices, so SrIndex - 1 converts the 1-based row
                    ' back. Row 10 writes to Cells(9, 21), which is cell V10.
                    AppStartup.SummarySheet.Cells(SrIndex - 1, 21).SetValue(StringDecoder.ReadString(28448))

                    ' Clearing Locked makes these cells editable after Protect is called below;
                    ' the yellow fill marks them.
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).FillColor = Color.Yellow

                    ' Both check ranges receive the same decoded value and are then right-aligned
                    ' in the lines below.
                    AppStartup.SummarySheet.Range(aCheckAmountSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(aCheckValueSection).SetValue(StringDecoder.ReadString(1013))

                    AppStartup.SummarySheet.Range(aCheckAmountSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(aCheckValueSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right

                Next
                ' The cast turns 3 into a WorksheetProtectionPermissions flags value that sets the
                ' enum's two lowest bits. The string used here is the same one passed to Unprotect
                ' above.
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), CType(3, DevExpress.Spreadsheet.WorksheetProtectionPermissions))
            Else

                ' This path runs when the sheet starts unprotected. It makes the same per-row
                ' changes as the loop above and then still calls Protect, so the unlocked cells
                ' become the only editable ones.
                For SrIndex = StartRange To EndRange
                    aCheckAmountSection = StringDecoder.ReadString(34823) & SrIndex & StringDecoder.ReadString(49244) & SrIndex
                    aCheckValueSection = StringDecoder.ReadString(29797) & SrIndex & StringDecoder.ReadString(49344) & SrIndex
                    AmountPaidCheckAmount = StringDecoder.ReadString(34644) & SrIndex & StringDecoder.ReadString(49244) & SrIndex
                    AmountPaidcheckValue = StringDecoder.ReadString(29797) & SrIndex & StringDecoder.ReadString(36335) & SrIndex

                    ' Row SrIndex - 1 with zero-based column 21, matching the protected path.
                    AppStartup.SummarySheet.Cells(SrIndex - 1, 21).SetValue(StringDecoder.ReadString(28448))

                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).FillColor = Color.Yellow

                    ' The same value and alignment are applied as in the protected path, so both
                    ' paths leave the sheet in the same state.
                    AppStartup.SummarySheet.Range(aCheckAmountSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(aCheckValueSection).SetValue(StringDecoder.ReadString(1013))

                    AppStartup.SummarySheet.Range(aCheckAmountSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(aCheckValueSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right

                Next
                ' Protect is applied even though the sheet was not protected on entry.
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), CType(3, DevExpress.Spreadsheet.WorksheetProtectionPermissions))
            End If
            ' This closes the BeginUpdate batch opened for this branch.
            AppStartup.SourceWorkbook.EndUpdate()

        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then

            ' Second layout: either of two decoded strings selects it. It uses eight addresses per
            ' row and puts the marker in zero-based column 27 (column AB).
            AppStartup.SourceWorkbook.BeginUpdate()
            If AppStartup.SummarySheet.IsProtected = True Then
                ' Unlike the other two branches, this path does not keep the return value of
                ' Unprotect.
                AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))

                For SrIndex = StartRange To EndRange

                    ' EduCess and ITDeducted are built from the same decoded parts, so they name
                    ' the same cells; a change to one of these lines must be matched in the other.
                    EduCess = StringDecoder.ReadString(35727) & SrIndex & StringDecoder.ReadString(49349) & SrIndex
                    aCheckAmountSection = StringDecoder.ReadString(49354) & SrIndex & StringDecoder.ReadString(49357) & SrIndex
                    aCheckValueSection = StringDecoder.ReadString(35315) & SrIndex & StringDecoder.ReadString(49362) & SrIndex
                    IncomeChargable = StringDecoder.ReadString(29837) & SrIndex & StringDecoder.ReadString(36335) & SrIndex
                    ITDeducted = StringDecoder.ReadString(35727) & SrIndex & StringDecoder.ReadString(49349) & SrIndex
                    ' In this layout, the amount address uses the decoded separator at key 36335
                    ' instead of 49244, so it points at different cells from the first layout.
                    AmountPaidCheckAmount = StringDecoder.ReadString(34644) & SrIndex & StringDecoder.ReadString(36335) & SrIndex
                    AmountPaidcheckValue = StringDecoder.ReadString(49213) & SrIndex & StringDecoder.ReadString(49367) & SrIndex
                    ' TaxdepositedDate is a third range in this layout that is unlocked and filled
                    ' yellow.
                    TaxdepositedDate = StringDecoder.ReadString(34674) & SrIndex & StringDecoder.ReadString(36612) & SrIndex

                    ' For row 10 this writes to Cells(9, 27), which is cell AB10.
                    AppStartup.SummarySheet.Cells(SrIndex - 1, 27).SetValue(StringDecoder.ReadString(28448))

                    ' Three ranges per row are unlocked and filled yellow so they can still be
                    ' edited after Protect below.
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(TaxdepositedDate).Protection.Locked = False
                    AppStartup.SummarySheet.Range(TaxdepositedDate).FillColor = Color.Yellow

                    ' Five address variables receive the value at key 1013. Since EduCess and
                    ' ITDeducted are the same cells, only four distinct ranges change.
                    AppStartup.SummarySheet.Range(EduCess).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(aCheckAmountSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(aCheckValueSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(IncomeChargable).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(ITDeducted).SetValue(StringDecoder.ReadString(1013))

                    ' Right alignment is applied to the same five ranges that just received the
                    ' value.
                    AppStartup.SummarySheet.Range(aCheckAmountSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(aCheckValueSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(IncomeChargable).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(ITDeducted).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(EduCess).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right

                Next
                ' Protection is applied again with the same string and permission flags as the
                ' first layout.
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), CType(3, DevExpress.Spreadsheet.WorksheetProtectionPermissions))
            Else


                ' The unprotected path makes the same set of changes as the protected path above.
                ' Values are written before the ranges are unlocked here, but the same ranges are
                ' touched either way.
                For SrIndex = StartRange To EndRange

                    EduCess = StringDecoder.ReadString(35727) & SrIndex & StringDecoder.ReadString(49349) & SrIndex
                    aCheckAmountSection = StringDecoder.ReadString(49354) & SrIndex & StringDecoder.ReadString(49357) & SrIndex
                    aCheckValueSection = StringDecoder.ReadString(35315) & SrIndex & StringDecoder.ReadString(49362) & SrIndex
                    IncomeChargable = StringDecoder.ReadString(29837) & SrIndex & StringDecoder.ReadString(36335) & SrIndex
                    ITDeducted = StringDecoder.ReadString(35727) & SrIndex & StringDecoder.ReadString(49349) & SrIndex
                    AmountPaidCheckAmount = StringDecoder.ReadString(34644) & SrIndex & StringDecoder.ReadString(36335) & SrIndex
                    AmountPaidcheckValue = StringDecoder.ReadString(49213) & SrIndex & StringDecoder.ReadString(49367) & SrIndex
                    TaxdepositedDate = StringDecoder.ReadString(34674) & SrIndex & StringDecoder.ReadString(36612) & SrIndex

                    ' Zero-based column 27 again, one row above SrIndex in zero-based terms.
                    AppStartup.SummarySheet.Cells(SrIndex - 1, 27).SetValue(StringDecoder.ReadString(28448))

                    AppStartup.SummarySheet.Range(EduCess).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(aCheckAmountSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(aCheckValueSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(IncomeChargable).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(ITDeducted).SetValue(StringDecoder.ReadString(1013))

                    ' These are the same three ranges unlocked and filled yellow in the protected
                    ' path.
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(TaxdepositedDate).Protection.Locked = False
                    AppStartup.SummarySheet.Range(TaxdepositedDate).FillColor = Color.Yellow

                    ' This alignment matches the protected path, covering all five address
                    ' variables.
                    AppStartup.SummarySheet.Range(aCheckAmountSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(aCheckValueSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(IncomeChargable).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(ITDeducted).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(EduCess).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right

                Next
                ' The sheet is protected here even though it started unprotected.
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), CType(3, DevExpress.Spreadsheet.WorksheetProtectionPermissions))

            End If
            ' This ends the batch opened at the start of this branch.
            AppStartup.SourceWorkbook.EndUpdate()

        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then

            ' Third layout: six addresses per row, with the marker in zero-based column 28 (column
            ' AC). Three ranges are unlocked, and three get the value at key 1013.
            AppStartup.SourceWorkbook.BeginUpdate()
            If AppStartup.SummarySheet.IsProtected = True Then
                Dim yStatus As Boolean
                ' As in the first layout, the Unprotect result is stored in yStatus but not
                ' checked.
                yStatus = AppStartup.SummarySheet.Unprotect(StringDecoder.ReadString(31643))
                For SrIndex = StartRange To EndRange
                    ' The amount address and IncomeChargable share the decoded separator at key
                    ' 49387, while the prefix of each comes from a different key.
                    aCheckAmountSection = StringDecoder.ReadString(49374) & SrIndex & StringDecoder.ReadString(49377) & SrIndex
                    aCheckValueSection = StringDecoder.ReadString(35727) & SrIndex & StringDecoder.ReadString(49382) & SrIndex
                    IncomeChargable = StringDecoder.ReadString(35637) & SrIndex & StringDecoder.ReadString(49387) & SrIndex
                    AmountPaidCheckAmount = StringDecoder.ReadString(34644) & SrIndex & StringDecoder.ReadString(49387) & SrIndex
                    ' TaxdepositedDate uses a different decoded prefix from the second layout, so
                    ' it points at a different column range.
                    TaxdepositedDate = StringDecoder.ReadString(29815) & SrIndex & StringDecoder.ReadString(36612) & SrIndex
                    AmountPaidcheckValue = StringDecoder.ReadString(49392) & SrIndex & StringDecoder.ReadString(49397) & SrIndex

                    ' For row 10 this writes to Cells(9, 28), which is cell AC10.
                    AppStartup.SummarySheet.Cells(SrIndex - 1, 28).SetValue(StringDecoder.ReadString(28448))

                    ' The amount, date and value ranges are unlocked and filled yellow so they
                    ' stay editable once Protect runs.
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(TaxdepositedDate).Protection.Locked = False
                    AppStartup.SummarySheet.Range(TaxdepositedDate).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).FillColor = Color.Yellow

                    ' Only three ranges get the value at key 1013 in this layout, and the same
                    ' three are right-aligned below.
                    AppStartup.SummarySheet.Range(aCheckAmountSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(aCheckValueSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(IncomeChargable).SetValue(StringDecoder.ReadString(1013))

                    AppStartup.SummarySheet.Range(aCheckAmountSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(aCheckValueSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(IncomeChargable).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right

                Next
                ' The same protection string and flags are applied as in the other layouts.
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), CType(3, DevExpress.Spreadsheet.WorksheetProtectionPermissions))

            Else
                ' The unprotected path makes the same changes in the same order as the protected
                ' path of this layout.
                For SrIndex = StartRange To EndRange
                    aCheckAmountSection = StringDecoder.ReadString(49374) & SrIndex & StringDecoder.ReadString(49377) & SrIndex
                    aCheckValueSection = StringDecoder.ReadString(35727) & SrIndex & StringDecoder.ReadString(49382) & SrIndex
                    IncomeChargable = StringDecoder.ReadString(35637) & SrIndex & StringDecoder.ReadString(49387) & SrIndex
                    AmountPaidCheckAmount = StringDecoder.ReadString(34644) & SrIndex & StringDecoder.ReadString(49387) & SrIndex
                    TaxdepositedDate = StringDecoder.ReadString(29815) & SrIndex & StringDecoder.ReadString(36612) & SrIndex
                    AmountPaidcheckValue = StringDecoder.ReadString(49392) & SrIndex & StringDecoder.ReadString(49397) & SrIndex

                    ' Zero-based column 28, the same as in the protected path.
                    AppStartup.SummarySheet.Cells(SrIndex - 1, 28).SetValue(StringDecoder.ReadString(28448))

                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidCheckAmount).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(TaxdepositedDate).Protection.Locked = False
                    AppStartup.SummarySheet.Range(TaxdepositedDate).FillColor = Color.Yellow

                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).Protection.Locked = False
                    AppStartup.SummarySheet.Range(AmountPaidcheckValue).FillColor = Color.Yellow

                    ' This matches the value and alignment steps of the protected path.
                    AppStartup.SummarySheet.Range(aCheckAmountSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(aCheckValueSection).SetValue(StringDecoder.ReadString(1013))
                    AppStartup.SummarySheet.Range(IncomeChargable).SetValue(StringDecoder.ReadString(1013))

                    AppStartup.SummarySheet.Range(aCheckAmountSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(aCheckValueSection).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(IncomeChargable).Alignment.Horizontal = DevExpress.Spreadsheet.SpreadsheetHorizontalAlignment.Right

                Next
                ' The sheet ends up protected even when it was not protected on entry.
                AppStartup.SummarySheet.Protect(StringDecoder.ReadString(31643), CType(3, DevExpress.Spreadsheet.WorksheetProtectionPermissions))


            End If
            ' This closes the update batch for the third layout; the handler then returns.
            AppStartup.SourceWorkbook.EndUpdate()
        End If
    End Sub

End Class
