' Reads qualifying rows from a named summary worksheet of the spreadsheet control's document into
' AppStartup.TaxSections, then hands each new record on to ImportMatchingRow. The first pass
' collects rows whose applicability cell holds one of three values. It orders them by numeric
' RowIndex using an exchange sort with ReceiptSections(0) as scratch. A second pass then appends,
' unsorted, the rows holding a fourth value. The workbook stays inside BeginUpdate while it is
' read, and the form field _taxSectionCount is shared as record count and next free slot. Any
' failure inside the Try shows its message and stops the remaining work.
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Formulas
Imports DevExpress.Utils
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs SpreadsheetControl1 to hold a document that contains the summary sheet. The two
    ''' assignments below run before the Try, so a failure there reaches the caller instead of the
    ''' message box. Failures after that point never do, because the Catch ends the method normally.
    ''' The caller therefore cannot tell a full import from a partial one, except through
    ''' _taxSectionCount and the arrays.
    ''' </summary>
    Private Sub ImportSheetRecords()
        ' SourceWorkbook and SummarySheet are stored on AppStartup, not in locals, so other code
        ' that reads them afterwards sees the workbook of this import.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
        ' Nothing in this method ever sets the event. Each zero-timeout wait on it below therefore
        ' returns without a signal. The event exists only to supply a handle for those calls,
        ' which run once per scanned row and once per outer sort step.
        Dim aReadDone As New ManualResetEvent(False)
        Dim aHandleS(0) As IntPtr
        ' The raw handle stays usable only while aReadDone is alive. Dispose is called at the end,
        ' after the last wait, so the order of the two must be kept.
        aHandleS(0) = DirectCast(aReadDone, System.Threading.WaitHandle).SafeWaitHandle.DangerousGetHandle()
        Dim aFIndex As Integer = 0
        ' The bottom row index is taken once, here. Both passes use the same bound, even if the
        ' sheet changes while the import runs.
        Dim aDRange As DevExpress.Spreadsheet.Range = AppStartup.SummarySheet.GetDataRange()
        ' aRow is a Double, and every sheet or array index goes through CInt. After reading ends,
        ' it is reused as the record index of the import loop.
        Dim aRow As Double
        ' Holds the zero-based column tested for applicability. If DownloadUrl matches none of the
        ' values below, it stays 0, so the test reads the AdminId column in column 0.
        Dim aApplicTDS As Integer = 0
        ' _taxSectionCount serves as the record count and as the next free index in TaxSections.
        ' Resetting it here means each import overwrites the array from index 0.
        _taxSectionCount = 0
        ' Column 21 is tested for one DownloadUrl value and column 27 for either of two others.
        ' Changing these numbers moves the test for both passes and for the RowIndex fallback.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            aApplicTDS = 21
        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
            aApplicTDS = 27
        End If
        ' Any exception in this block goes to the Catch, which shows its message. Records already
        ' written to TaxSections stay as they are.
        Dim aUpdating As Boolean = False
        Try
            ' BeginUpdate holds back workbook refresh while thousands of cells are read. aUpdating
            ' is set straight after, so the Catch calls EndUpdate only when an update is open.
            AppStartup.SourceWorkbook.BeginUpdate()
            aUpdating = True
            Dim aIndex As Double
            Dim aReturnTrue As Boolean
            Dim aFirst, aSecond As Integer
            With AppStartup.SummarySheet
                ' Rows 0 and 1 are never read. Scanning starts at the third sheet row and runs to
                ' the data range's last row.
                For aRow = 2 To aDRange.BottomRowIndex
                    ' The first row whose column 0 shows blank text ends the pass, even if data
                    ' follows further down. Exit For leaves only the For loop, so the With block
                    ' goes on to the sort.
                    If .Cells(CInt(aRow), 0).DisplayText = "" Then Exit For
                    ' The wait message is refreshed for every scanned row, including rows that do
                    ' not qualify.
                    AppStartup.ShowWaitMessage(StringDecoder.ReadString(82558) & aRow)
                    ' This resizes so that index _taxSectionCount exists before it is written. A
                    ' non-matching row leaves that slot unfilled, and the next matching row reuses
                    ' it.
                    ReDim Preserve AppStartup.TaxSections(CInt(_taxSectionCount))
                    ' Trim and ToUpper on the cell, and UCase on each expected value, make the
                    ' test ignore case and surrounding spaces. For example, " yes " would equal
                    ' "YES". A row that fails all three tests only gets the wait call.
                    If .Cells(CInt(aRow), aApplicTDS).DisplayText.Trim.ToUpper = UCase(StringDecoder.ReadString(28448)) Or .Cells(CInt(aRow), aApplicTDS).DisplayText.Trim.ToUpper = UCase(StringDecoder.ReadString(28199)) Or .Cells(CInt(aRow), aApplicTDS).DisplayText.Trim.ToUpper = UCase(StringDecoder.ReadString(25585)) Then
                        ' Val reads leading digits and stops at the first character it cannot use.
                        ' "12abc" gives 12, a blank gives 0, and a display text of "1,234" gives
                        ' 1. CStr then stores the number as text, so RowIndex is always numeric
                        ' text here.
                        AppStartup.TaxSections(CInt(_taxSectionCount)).RowIndex = CStr(Val(.Cells(CInt(aRow), 49).DisplayText))
                        AppStartup.TaxSections(CInt(_taxSectionCount)).AdminId = .Cells(CInt(aRow), 0).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).mDeductorMasterID = .Cells(CInt(aRow), 1).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorTAN = .Cells(CInt(aRow), 2).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).FormNo = .Cells(CInt(aRow), 3).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Section = .Cells(CInt(aRow), 53).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TransporterDeductorName = .Cells(CInt(aRow), 4).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Branchname = .Cells(CInt(aRow), 5).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Book = .Cells(CInt(aRow), 6).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).FileNumber = .Cells(CInt(aRow), 7).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).LedgerName = .Cells(CInt(aRow), 8).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).HSN_Cd = .Cells(CInt(aRow), 9).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).PurchasePartyName = .Cells(CInt(aRow), 10).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Buyer_Cd = .Cells(CInt(aRow), 11).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).PAN = .Cells(CInt(aRow), 12).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ConsigneeState = .Cells(CInt(aRow), 13).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).BillNo = .Cells(CInt(aRow), 14).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).BillDate = .Cells(CInt(aRow), 15).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Amount = .Cells(CInt(aRow), 16).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSRate = .Cells(CInt(aRow), 17).DisplayText
                        ' TDSCal is stored as numeric text in the same way, so a blank or
                        ' non-numeric column 18 becomes "0". That later keeps the record out of
                        ' the import unless the FindNameByCode step below replaces it.
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSCal = CStr(Val(.Cells(CInt(aRow), 18).DisplayText))
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSBal = .Cells(CInt(aRow), 19).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSAmount = .Cells(CInt(aRow), 21).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSBal_ = .Cells(CInt(aRow), 22).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ConcernedAuthorisedPerson = .Cells(CInt(aRow), 29).DisplayText
                        ' When column 49 yields 0, RowIndex is taken from the TDSBal_ text in
                        ' column 22. Unlike the test that admitted the row, this test does not
                        ' trim the cell. It holds only when the cell matches the first or third
                        ' value with no surrounding spaces.
                        If Val(AppStartup.TaxSections(CInt(_taxSectionCount)).RowIndex) = 0 And (.Cells(CInt(aRow), aApplicTDS).DisplayText.ToUpper = UCase(StringDecoder.ReadString(28448)) Or .Cells(CInt(aRow), aApplicTDS).DisplayText.ToUpper = UCase(StringDecoder.ReadString(25585))) Then
                            AppStartup.TaxSections(CInt(_taxSectionCount)).RowIndex = AppStartup.TaxSections(CInt(_taxSectionCount)).TDSBal_
                        End If
                        AppStartup.TaxSections(CInt(_taxSectionCount)).SellerBillingAddress_HSN = .Cells(CInt(aRow), 23).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).GSTNO_HSN = .Cells(CInt(aRow), 24).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).State_HSN = .Cells(CInt(aRow), 25).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).DeducteeType = .Cells(CInt(aRow), 27).DisplayText.Trim
                        ' Appending "" passes Val plain text, so a blank or non-numeric cell gives
                        ' 0 and never an exception.
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ExtraValue1 = Val(.Cells(CInt(aRow), 37).DisplayText & "")
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ExtraValue2 = Val(.Cells(CInt(aRow), 38).DisplayText & "")
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ExtraValue3 = Val(.Cells(CInt(aRow), 39).DisplayText & "")
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Cmnt = .Cells(CInt(aRow), 20).DisplayText
                        ' The columns from 28 upward are read only in this DownloadUrl mode. In
                        ' other modes, those fields of a reused slot keep whatever they held
                        ' before.
                        If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                            ' This overrides the column 29 value assigned above. In this mode the
                            ' person comes from column 46, and column 29 goes to AggSuppProv28
                            ' instead.
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ConcernedAuthorisedPerson = .Cells(CInt(aRow), 46).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorName_HSN = .Cells(CInt(aRow), 42).DisplayText
                            ' Each field of this mode has a backup column. The backup is read only
                            ' when the first column shows empty text. Here column 54 backs column
                            ' 42.
                            If AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorName_HSN = "" Then
                                AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorName_HSN = .Cells(CInt(aRow), 54).DisplayText
                            End If
                            AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorTan_HSN = .Cells(CInt(aRow), 43).DisplayText
                            If AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorTan_HSN = "" Then
                                ' This reads AppStartup.SummarySheet directly. It is the same
                                ' sheet the With block uses, so the result matches .Cells.
                                AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorTan_HSN = AppStartup.SummarySheet.Cells(CInt(aRow), 55).DisplayText
                            End If
                            ' Distributor_Cd comes from the cell's stored Value through ToString,
                            ' not from its formatted DisplayText. A number formatted with
                            ' separators or leading zeros can therefore give different text here.
                            AppStartup.TaxSections(CInt(_taxSectionCount)).Distributor_Cd = .Cells(CInt(aRow), 44).Value.ToString
                            If AppStartup.TaxSections(CInt(_taxSectionCount)).Distributor_Cd = "" Then
                                AppStartup.TaxSections(CInt(_taxSectionCount)).Distributor_Cd = .Cells(CInt(aRow), 56).Value.ToString
                            End If
                            ' For SectionID the order is reversed. Column 57 is read first, and
                            ' column 45 is the backup.
                            AppStartup.TaxSections(CInt(_taxSectionCount)).SectionID = .Cells(CInt(aRow), 57).DisplayText
                            If AppStartup.TaxSections(CInt(_taxSectionCount)).SectionID = "" Then
                                AppStartup.TaxSections(CInt(_taxSectionCount)).SectionID = .Cells(CInt(aRow), 45).DisplayText
                            End If
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ActionName = .Cells(CInt(aRow), 28).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).AggSuppProv28 = .Cells(CInt(aRow), 29).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).TDSDate = .Cells(CInt(aRow), 30).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).Qty = .Cells(CInt(aRow), 31).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).Unit = .Cells(CInt(aRow), 32).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ExAmt = .Cells(CInt(aRow), 33).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).GrossAmtWt = .Cells(CInt(aRow), 34).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).Freight = .Cells(CInt(aRow), 35).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).AddlTcsCollection = .Cells(CInt(aRow), 36).Value.ToString
                        End If
                        ' The step applies only when Branchname and TDSCal both give 0 under Val
                        ' and TDSRate is not empty. For example, with Branchname "North", TDSCal
                        ' "0" and TDSRate "10", TDSCal is replaced by FindNameByCode(10). This
                        ' step exists only in the first pass.
                        If Val(AppStartup.TaxSections(CInt(_taxSectionCount)).Branchname) = 0 And Val(AppStartup.TaxSections(CInt(_taxSectionCount)).TDSCal) = 0 And AppStartup.TaxSections(CInt(_taxSectionCount)).TDSRate <> "" Then
                            AppStartup.TaxSections(CInt(_taxSectionCount)).TDSCal = FindNameByCode(Val(AppStartup.TaxSections(CInt(_taxSectionCount)).TDSRate))
                        End If
                        ' A blank column 70 stores -1. Any other text goes through CDbl.
                        ' Non-numeric text raises an exception, which ends the whole import
                        ' through the Catch.
                        If Trim(.Cells(CInt(aRow), 70).DisplayText) = "" Then
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ReferenceNo = -1
                        Else
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ReferenceNo = CDbl(.Cells(CInt(aRow), 70).DisplayText)
                        End If
                        ' The count advances only for a qualifying row. The next qualifying row
                        ' therefore writes the next index, and the ReDim above grows the array by
                        ' one.
                        _taxSectionCount = _taxSectionCount + 1
                    End If
                    ' This wait runs once for every scanned row, qualifying or not, between
                    ' reading that row and the next.
                    CoWaitForMultipleHandles(0, 0, aHandleS.Length, aHandleS, aFIndex)
                Next

                ' ReDim Preserve cuts ReceiptSections to one element, dropping any others. Element
                ' 0 is then overwritten by every swap, so any earlier content of ReceiptSections
                ' does not survive a sort.
                ReDim Preserve AppStartup.ReceiptSections(0)
                ' This exchange sort compares each record with every later one and swaps when the
                ' earlier one is larger. For RowIndex values 7, 3, 5: when aFirst is 0 it swaps 7
                ' and 3, giving 3, 7, 5. When aFirst is 1 it swaps 7 and 5, giving 3, 5, 7. With
                ' fewer than two records the loop does not run.
                For aFirst = 0 To CInt(_taxSectionCount) - 2
                    For aSecond = aFirst + 1 To CInt(_taxSectionCount) - 1
                        ' The comparison is numeric through Val. "10" sorts after "9", and text
                        ' with no leading digits counts as 0. Equal values are never swapped.
                        If Val(AppStartup.TaxSections(aFirst).RowIndex) > Val(AppStartup.TaxSections(aSecond).RowIndex) Then
                            ' The swap copies field by field through ReceiptSections(0). A field
                            ' that is added to the record type must be added to all three copy
                            ' blocks, or it will stay with its array slot instead of moving with
                            ' the record.
                            AppStartup.ReceiptSections(0).RowIndex = AppStartup.TaxSections(aFirst).RowIndex
                            AppStartup.ReceiptSections(0).AdminId = AppStartup.TaxSections(aFirst).AdminId
                            AppStartup.ReceiptSections(0).mDeductorMasterID = AppStartup.TaxSections(aFirst).mDeductorMasterID
                            AppStartup.ReceiptSections(0).DeductorTAN = AppStartup.TaxSections(aFirst).DeductorTAN
                            AppStartup.ReceiptSections(0).FormNo = AppStartup.TaxSections(aFirst).FormNo
                            AppStartup.ReceiptSections(0).Section = AppStartup.TaxSections(aFirst).Section
                            AppStartup.ReceiptSections(0).TransporterDeductorName = AppStartup.TaxSections(aFirst).TransporterDeductorName
                            AppStartup.ReceiptSections(0).Branchname = AppStartup.TaxSections(aFirst).Branchname
                            AppStartup.ReceiptSections(0).Book = AppStartup.TaxSections(aFirst).Book
                            AppStartup.ReceiptSections(0).FileNumber = AppStartup.TaxSections(aFirst).FileNumber
                            AppStartup.ReceiptSections(0).LedgerName = AppStartup.TaxSections(aFirst).LedgerName
                            AppStartup.ReceiptSections(0).HSN_Cd = AppStartup.TaxSections(aFirst).HSN_Cd
                            AppStartup.ReceiptSections(0).PurchasePartyName = AppStartup.TaxSections(aFirst).PurchasePartyName
                            AppStartup.ReceiptSections(0).Buyer_Cd = AppStartup.TaxSections(aFirst).Buyer_Cd
                            AppStartup.ReceiptSections(0).PAN = AppStartup.TaxSections(aFirst).PAN
                            AppStartup.ReceiptSections(0).ConsigneeState = AppStartup.TaxSections(aFirst).ConsigneeState
                            AppStartup.ReceiptSections(0).BillNo = AppStartup.TaxSections(aFirst).BillNo
                            AppStartup.ReceiptSections(0).BillDate = AppStartup.TaxSections(aFirst).BillDate
                            AppStartup.ReceiptSections(0).Amount = AppStartup.TaxSections(aFirst).Amount
                            AppStartup.ReceiptSections(0).TDSRate = AppStartup.TaxSections(aFirst).TDSRate
                            AppStartup.ReceiptSections(0).TDSCal = AppStartup.TaxSections(aFirst).TDSCal
                            AppStartup.ReceiptSections(0).TDSBal = AppStartup.TaxSections(aFirst).TDSBal
                            AppStartup.ReceiptSections(0).TDSAmount = AppStartup.TaxSections(aFirst).TDSAmount
                            AppStartup.ReceiptSections(0).TDSBal_ = AppStartup.TaxSections(aFirst).TDSBal_
                            AppStartup.ReceiptSections(0).SellerBillingAddress_HSN = AppStartup.TaxSections(aFirst).SellerBillingAddress_HSN
                            AppStartup.ReceiptSections(0).GSTNO_HSN = AppStartup.TaxSections(aFirst).GSTNO_HSN
                            AppStartup.ReceiptSections(0).State_HSN = AppStartup.TaxSections(aFirst).State_HSN
                            AppStartup.ReceiptSections(0).DeducteeType = AppStartup.TaxSections(aFirst).DeducteeType
                            AppStartup.ReceiptSections(0).ExtraValue1 = AppStartup.TaxSections(aFirst).ExtraValue1
                            AppStartup.ReceiptSections(0).ExtraValue2 = AppStartup.TaxSections(aFirst).ExtraValue2
                            AppStartup.ReceiptSections(0).ExtraValue3 = AppStartup.TaxSections(aFirst).ExtraValue3
                            AppStartup.ReceiptSections(0).Cmnt = AppStartup.TaxSections(aFirst).Cmnt
                            AppStartup.ReceiptSections(0).ConcernedAuthorisedPerson = AppStartup.TaxSections(aFirst).ConcernedAuthorisedPerson
                            ' ReferenceNo is held in a local instead of the scratch element, and
                            ' it is restored to aSecond at the end of the swap.
                            Dim aReferenceNo As Double = AppStartup.TaxSections(aFirst).ReferenceNo
                            ' The mode-only fields move only in the mode that reads them. In other
                            ' modes they stay with the slot.
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                AppStartup.ReceiptSections(0).DeductorName_HSN = AppStartup.TaxSections(aFirst).DeductorName_HSN
                                AppStartup.ReceiptSections(0).DeductorTan_HSN = AppStartup.TaxSections(aFirst).DeductorTan_HSN
                                AppStartup.ReceiptSections(0).Distributor_Cd = AppStartup.TaxSections(aFirst).Distributor_Cd
                                AppStartup.ReceiptSections(0).SectionID = AppStartup.TaxSections(aFirst).SectionID
                                AppStartup.ReceiptSections(0).ActionName = AppStartup.TaxSections(aFirst).ActionName
                                AppStartup.ReceiptSections(0).AggSuppProv28 = AppStartup.TaxSections(aFirst).AggSuppProv28
                                AppStartup.ReceiptSections(0).TDSDate = AppStartup.TaxSections(aFirst).TDSDate
                                AppStartup.ReceiptSections(0).Qty = AppStartup.TaxSections(aFirst).Qty
                                AppStartup.ReceiptSections(0).Unit = AppStartup.TaxSections(aFirst).Unit
                                AppStartup.ReceiptSections(0).ExAmt = AppStartup.TaxSections(aFirst).ExAmt
                                AppStartup.ReceiptSections(0).GrossAmtWt = AppStartup.TaxSections(aFirst).GrossAmtWt
                                AppStartup.ReceiptSections(0).Freight = AppStartup.TaxSections(aFirst).Freight
                                AppStartup.ReceiptSections(0).AddlTcsCollection = AppStartup.TaxSections(aFirst).AddlTcsCollection
                            End If
                            ' The second record now overwrites the first slot. The first record's
                            ' values survive only in ReceiptSections(0) and aReferenceNo.
                            AppStartup.TaxSections(aFirst).RowIndex = AppStartup.TaxSections(aSecond).RowIndex
                            AppStartup.TaxSections(aFirst).AdminId = AppStartup.TaxSections(aSecond).AdminId
                            AppStartup.TaxSections(aFirst).mDeductorMasterID = AppStartup.TaxSections(aSecond).mDeductorMasterID
                            AppStartup.TaxSections(aFirst).DeductorTAN = AppStartup.TaxSections(aSecond).DeductorTAN
                            AppStartup.TaxSections(aFirst).FormNo = AppStartup.TaxSections(aSecond).FormNo
                            AppStartup.TaxSections(aFirst).Section = AppStartup.TaxSections(aSecond).Section
                            AppStartup.TaxSections(aFirst).TransporterDeductorName = AppStartup.TaxSections(aSecond).TransporterDeductorName
                            AppStartup.TaxSections(aFirst).Branchname = AppStartup.TaxSections(aSecond).Branchname
                            AppStartup.TaxSections(aFirst).Book = AppStartup.TaxSections(aSecond).Book
                            AppStartup.TaxSections(aFirst).FileNumber = AppStartup.TaxSections(aSecond).FileNumber
                            AppStartup.TaxSections(aFirst).LedgerName = AppStartup.TaxSections(aSecond).LedgerName
                            AppStartup.TaxSections(aFirst).HSN_Cd = AppStartup.TaxSections(aSecond).HSN_Cd
                            AppStartup.TaxSections(aFirst).PurchasePartyName = AppStartup.TaxSections(aSecond).PurchasePartyName
                            AppStartup.TaxSections(aFirst).Buyer_Cd = AppStartup.TaxSections(aSecond).Buyer_Cd
                            AppStartup.TaxSections(aFirst).PAN = AppStartup.TaxSections(aSecond).PAN
                            AppStartup.TaxSections(aFirst).ConsigneeState = AppStartup.TaxSections(aSecond).ConsigneeState
                            AppStartup.TaxSections(aFirst).BillNo = AppStartup.TaxSections(aSecond).BillNo
                            AppStartup.TaxSections(aFirst).BillDate = AppStartup.TaxSections(aSecond).BillDate
                            AppStartup.TaxSections(aFirst).Amount = AppStartup.TaxSections(aSecond).Amount
                            AppStartup.TaxSections(aFirst).TDSRate = AppStartup.TaxSections(aSecond).TDSRate
                            AppStartup.TaxSections(aFirst).TDSCal = AppStartup.TaxSections(aSecond).TDSCal
                            AppStartup.TaxSections(aFirst).TDSBal = AppStartup.TaxSections(aSecond).TDSBal
                            AppStartup.TaxSections(aFirst).TDSAmount = AppStartup.TaxSections(aSecond).TDSAmount
                            AppStartup.TaxSections(aFirst).TDSBal_ = AppStartup.TaxSections(aSecond).TDSBal_
                            AppStartup.TaxSections(aFirst).SellerBillingAddress_HSN = AppStartup.TaxSections(aSecond).SellerBillingAddress_HSN
                            AppStartup.TaxSections(aFirst).GSTNO_HSN = AppStartup.TaxSections(aSecond).GSTNO_HSN
                            AppStartup.TaxSections(aFirst).State_HSN = AppStartup.TaxSections(aSecond).State_HSN
                            AppStartup.TaxSections(aFirst).DeducteeType = AppStartup.TaxSections(aSecond).DeducteeType
                            AppStartup.TaxSections(aFirst).ExtraValue1 = AppStartup.TaxSections(aSecond).ExtraValue1
                            AppStartup.TaxSections(aFirst).ExtraValue2 = AppStartup.TaxSections(aSecond).ExtraValue2
                            AppStartup.TaxSections(aFirst).ExtraValue3 = AppStartup.TaxSections(aSecond).ExtraValue3
                            AppStartup.TaxSections(aFirst).Cmnt = AppStartup.TaxSections(aSecond).Cmnt
                            AppStartup.TaxSections(aFirst).ConcernedAuthorisedPerson = AppStartup.TaxSections(aSecond).ConcernedAuthorisedPerson
                            ' ReferenceNo is copied straight across here, since the scratch
                            ' element does not carry it.
                            AppStartup.TaxSections(aFirst).ReferenceNo = AppStartup.TaxSections(aSecond).ReferenceNo
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                AppStartup.TaxSections(aFirst).DeductorName_HSN = AppStartup.TaxSections(aSecond).DeductorName_HSN
                                AppStartup.TaxSections(aFirst).DeductorTan_HSN = AppStartup.TaxSections(aSecond).DeductorTan_HSN
                                AppStartup.TaxSections(aFirst).Distributor_Cd = AppStartup.TaxSections(aSecond).Distributor_Cd
                                AppStartup.TaxSections(aFirst).SectionID = AppStartup.TaxSections(aSecond).SectionID
                                AppStartup.TaxSections(aFirst).ActionName = AppStartup.TaxSections(aSecond).ActionName
                                AppStartup.TaxSections(aFirst).AggSuppProv28 = AppStartup.TaxSections(aSecond).AggSuppProv28
                                AppStartup.TaxSections(aFirst).TDSDate = AppStartup.TaxSections(aSecond).TDSDate
                                AppStartup.TaxSections(aFirst).Qty = AppStartup.TaxSections(aSecond).Qty
                                AppStartup.TaxSections(aFirst).Unit = AppStartup.TaxSections(aSecond).Unit
                                AppStartup.TaxSections(aFirst).ExAmt = AppStartup.TaxSections(aSecond).ExAmt
                                AppStartup.TaxSections(aFirst).GrossAmtWt = AppStartup.TaxSections(aSecond).GrossAmtWt
                                AppStartup.TaxSections(aFirst).Freight = AppStartup.TaxSections(aSecond).Freight
                                AppStartup.TaxSections(aFirst).AddlTcsCollection = AppStartup.TaxSections(aSecond).AddlTcsCollection
                            End If
                            ' The saved first record is written back into the second slot, which
                            ' completes the swap.
                            AppStartup.TaxSections(aSecond).RowIndex = AppStartup.ReceiptSections(0).RowIndex
                            AppStartup.TaxSections(aSecond).AdminId = AppStartup.ReceiptSections(0).AdminId
                            AppStartup.TaxSections(aSecond).mDeductorMasterID = AppStartup.ReceiptSections(0).mDeductorMasterID
                            AppStartup.TaxSections(aSecond).DeductorTAN = AppStartup.ReceiptSections(0).DeductorTAN
                            AppStartup.TaxSections(aSecond).FormNo = AppStartup.ReceiptSections(0).FormNo
                            AppStartup.TaxSections(aSecond).Section = AppStartup.ReceiptSections(0).Section
                            AppStartup.TaxSections(aSecond).TransporterDeductorName = AppStartup.ReceiptSections(0).TransporterDeductorName
                            AppStartup.TaxSections(aSecond).Branchname = AppStartup.ReceiptSections(0).Branchname
                            AppStartup.TaxSections(aSecond).Book = AppStartup.ReceiptSections(0).Book
                            AppStartup.TaxSections(aSecond).FileNumber = AppStartup.ReceiptSections(0).FileNumber
                            AppStartup.TaxSections(aSecond).LedgerName = AppStartup.ReceiptSections(0).LedgerName
                            AppStartup.TaxSections(aSecond).HSN_Cd = AppStartup.ReceiptSections(0).HSN_Cd
                            AppStartup.TaxSections(aSecond).PurchasePartyName = AppStartup.ReceiptSections(0).PurchasePartyName
                            AppStartup.TaxSections(aSecond).Buyer_Cd = AppStartup.ReceiptSections(0).Buyer_Cd
                            AppStartup.TaxSections(aSecond).PAN = AppStartup.ReceiptSections(0).PAN
                            AppStartup.TaxSections(aSecond).ConsigneeState = AppStartup.ReceiptSections(0).ConsigneeState
                            AppStartup.TaxSections(aSecond).BillNo = AppStartup.ReceiptSections(0).BillNo
                            AppStartup.TaxSections(aSecond).BillDate = AppStartup.ReceiptSections(0).BillDate
                            AppStartup.TaxSections(aSecond).Amount = AppStartup.ReceiptSections(0).Amount
                            AppStartup.TaxSections(aSecond).TDSRate = AppStartup.ReceiptSections(0).TDSRate
                            AppStartup.TaxSections(aSecond).TDSCal = AppStartup.ReceiptSections(0).TDSCal
                            AppStartup.TaxSections(aSecond).TDSBal = AppStartup.ReceiptSections(0).TDSBal
                            AppStartup.TaxSections(aSecond).TDSAmount = AppStartup.ReceiptSections(0).TDSAmount
                            AppStartup.TaxSections(aSecond).TDSBal_ = AppStartup.ReceiptSections(0).TDSBal_
                            AppStartup.TaxSections(aSecond).SellerBillingAddress_HSN = AppStartup.ReceiptSections(0).SellerBillingAddress_HSN
                            AppStartup.TaxSections(aSecond).GSTNO_HSN = AppStartup.ReceiptSections(0).GSTNO_HSN
                            AppStartup.TaxSections(aSecond).State_HSN = AppStartup.ReceiptSections(0).State_HSN
                            AppStartup.TaxSections(aSecond).DeducteeType = AppStartup.ReceiptSections(0).DeducteeType
                            AppStartup.TaxSections(aSecond).ExtraValue1 = AppStartup.ReceiptSections(0).ExtraValue1
                            AppStartup.TaxSections(aSecond).ExtraValue2 = AppStartup.ReceiptSections(0).ExtraValue2
                            AppStartup.TaxSections(aSecond).ExtraValue3 = AppStartup.ReceiptSections(0).ExtraValue3
                            AppStartup.TaxSections(aSecond).Cmnt = AppStartup.ReceiptSections(0).Cmnt
                            AppStartup.TaxSections(aSecond).ConcernedAuthorisedPerson = AppStartup.ReceiptSections(0).ConcernedAuthorisedPerson
                            ' This uses the local saved before the slots were overwritten, because
                            ' ReceiptSections(0) has no ReferenceNo copy.
                            AppStartup.TaxSections(aSecond).ReferenceNo = aReferenceNo
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                AppStartup.TaxSections(aSecond).DeductorName_HSN = AppStartup.ReceiptSections(0).DeductorName_HSN
                                AppStartup.TaxSections(aSecond).DeductorTan_HSN = AppStartup.ReceiptSections(0).DeductorTan_HSN
                                AppStartup.TaxSections(aSecond).Distributor_Cd = AppStartup.ReceiptSections(0).Distributor_Cd
                                AppStartup.TaxSections(aSecond).SectionID = AppStartup.ReceiptSections(0).SectionID
                                AppStartup.TaxSections(aSecond).ActionName = AppStartup.ReceiptSections(0).ActionName
                                AppStartup.TaxSections(aSecond).AggSuppProv28 = AppStartup.ReceiptSections(0).AggSuppProv28
                                AppStartup.TaxSections(aSecond).TDSDate = AppStartup.ReceiptSections(0).TDSDate
                                AppStartup.TaxSections(aSecond).Qty = AppStartup.ReceiptSections(0).Qty
                                AppStartup.TaxSections(aSecond).Unit = AppStartup.ReceiptSections(0).Unit
                                AppStartup.TaxSections(aSecond).ExAmt = AppStartup.ReceiptSections(0).ExAmt
                                AppStartup.TaxSections(aSecond).GrossAmtWt = AppStartup.ReceiptSections(0).GrossAmtWt
                                AppStartup.TaxSections(aSecond).Freight = AppStartup.ReceiptSections(0).Freight
                                AppStartup.TaxSections(aSecond).AddlTcsCollection = AppStartup.ReceiptSections(0).AddlTcsCollection
                            End If
                        End If
                    Next
                    ' This wait runs once per outer step of the sort, not once per comparison.
                    CoWaitForMultipleHandles(0, 0, aHandleS.Length, aHandleS, aFIndex)
                Next

                ' The second pass rescans the same rows. It appends after the sorted records,
                ' starting at the current _taxSectionCount, and these records are not sorted.
                For aRow = 2 To aDRange.BottomRowIndex
                    ' Stopping uses the same rule as the first pass, so both passes cover the same
                    ' block of rows.
                    If .Cells(CInt(aRow), 0).DisplayText = "" Then Exit For
                    ' The ReDim reuses the slot at _taxSectionCount. After the first pass, that
                    ' slot is either unused or may hold values left from an earlier import.
                    ReDim Preserve AppStartup.TaxSections(CInt(_taxSectionCount))
                    ' Only the fourth value qualifies here, compared in the same trimmed,
                    ' case-insensitive way. A row whose cell matches one of the first three values
                    ' is never read by this pass.
                    If .Cells(CInt(aRow), aApplicTDS).DisplayText.Trim.ToUpper = UCase(StringDecoder.ReadString(28087)) Then
                        ' In this pass the wait message appears only for qualifying rows.
                        AppStartup.ShowWaitMessage(StringDecoder.ReadString(82621) & aRow)
                        ' The field mapping matches the first pass, with the same Val conversion
                        ' of RowIndex and TDSCal.
                        AppStartup.TaxSections(CInt(_taxSectionCount)).RowIndex = CStr(Val(.Cells(CInt(aRow), 49).DisplayText))
                        AppStartup.TaxSections(CInt(_taxSectionCount)).AdminId = .Cells(CInt(aRow), 0).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).mDeductorMasterID = .Cells(CInt(aRow), 1).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorTAN = .Cells(CInt(aRow), 2).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).FormNo = .Cells(CInt(aRow), 3).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Section = .Cells(CInt(aRow), 53).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TransporterDeductorName = .Cells(CInt(aRow), 4).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Branchname = .Cells(CInt(aRow), 5).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Book = .Cells(CInt(aRow), 6).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).FileNumber = .Cells(CInt(aRow), 7).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).LedgerName = .Cells(CInt(aRow), 8).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).HSN_Cd = .Cells(CInt(aRow), 9).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).PurchasePartyName = .Cells(CInt(aRow), 10).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Buyer_Cd = .Cells(CInt(aRow), 11).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).PAN = .Cells(CInt(aRow), 12).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ConsigneeState = .Cells(CInt(aRow), 13).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).BillNo = .Cells(CInt(aRow), 14).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).BillDate = .Cells(CInt(aRow), 15).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Amount = .Cells(CInt(aRow), 16).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSRate = .Cells(CInt(aRow), 17).DisplayText
                        ' There is no FindNameByCode fallback in this pass, so TDSCal comes only
                        ' from column 18.
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSCal = CStr(Val(.Cells(CInt(aRow), 18).DisplayText))
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSBal = .Cells(CInt(aRow), 19).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSAmount = .Cells(CInt(aRow), 21).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).TDSBal_ = .Cells(CInt(aRow), 22).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ConcernedAuthorisedPerson = .Cells(CInt(aRow), 29).DisplayText
                        ' The rule matches the first pass. It replaces RowIndex only when the
                        ' untrimmed cell also equals the first or third value.
                        If Val(AppStartup.TaxSections(CInt(_taxSectionCount)).RowIndex) = 0 And (.Cells(CInt(aRow), aApplicTDS).DisplayText.ToUpper = UCase(StringDecoder.ReadString(28448)) Or .Cells(CInt(aRow), aApplicTDS).DisplayText.ToUpper = UCase(StringDecoder.ReadString(25585))) Then
                            AppStartup.TaxSections(CInt(_taxSectionCount)).RowIndex = AppStartup.TaxSections(CInt(_taxSectionCount)).TDSBal_
                        End If
                        AppStartup.TaxSections(CInt(_taxSectionCount)).SellerBillingAddress_HSN = .Cells(CInt(aRow), 23).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).GSTNO_HSN = .Cells(CInt(aRow), 24).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).State_HSN = .Cells(CInt(aRow), 25).DisplayText
                        AppStartup.TaxSections(CInt(_taxSectionCount)).DeducteeType = .Cells(CInt(aRow), 27).DisplayText.Trim
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ExtraValue1 = Val(.Cells(CInt(aRow), 37).DisplayText & "")
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ExtraValue2 = Val(.Cells(CInt(aRow), 38).DisplayText & "")
                        AppStartup.TaxSections(CInt(_taxSectionCount)).ExtraValue3 = Val(.Cells(CInt(aRow), 39).DisplayText & "")
                        AppStartup.TaxSections(CInt(_taxSectionCount)).Cmnt = .Cells(CInt(aRow), 20).DisplayText
                        ' The mode-only columns and their backups are read here as in the first
                        ' pass. The exception is the person override, which reads column 37 in
                        ' this pass.
                        If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ConcernedAuthorisedPerson = .Cells(CInt(aRow), 37).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorName_HSN = .Cells(CInt(aRow), 42).DisplayText
                            If AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorName_HSN = "" Then
                                AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorName_HSN = .Cells(CInt(aRow), 54).DisplayText
                            End If
                            AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorTan_HSN = .Cells(CInt(aRow), 43).DisplayText
                            If AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorTan_HSN = "" Then
                                AppStartup.TaxSections(CInt(_taxSectionCount)).DeductorTan_HSN = .Cells(CInt(aRow), 55).DisplayText
                            End If
                            AppStartup.TaxSections(CInt(_taxSectionCount)).Distributor_Cd = .Cells(CInt(aRow), 44).Value.ToString
                            If AppStartup.TaxSections(CInt(_taxSectionCount)).Distributor_Cd = "" Then
                                AppStartup.TaxSections(CInt(_taxSectionCount)).Distributor_Cd = .Cells(CInt(aRow), 56).Value.ToString
                            End If
                            AppStartup.TaxSections(CInt(_taxSectionCount)).SectionID = .Cells(CInt(aRow), 57).DisplayText
                            If AppStartup.TaxSections(CInt(_taxSectionCount)).SectionID = "" Then
                                AppStartup.TaxSections(CInt(_taxSectionCount)).SectionID = .Cells(CInt(aRow), 45).DisplayText
                            End If
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ActionName = .Cells(CInt(aRow), 28).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).AggSuppProv28 = .Cells(CInt(aRow), 29).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).TDSDate = .Cells(CInt(aRow), 30).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).Qty = .Cells(CInt(aRow), 31).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).Unit = .Cells(CInt(aRow), 32).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ExAmt = .Cells(CInt(aRow), 33).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).GrossAmtWt = .Cells(CInt(aRow), 34).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).Freight = .Cells(CInt(aRow), 35).DisplayText
                            AppStartup.TaxSections(CInt(_taxSectionCount)).AddlTcsCollection = .Cells(CInt(aRow), 36).Value.ToString
                        End If
                        ' A blank column 70 stores -1. Other text goes through CDbl, so
                        ' non-numeric text ends the import through the Catch.
                        If Trim(.Cells(CInt(aRow), 70).DisplayText) = "" Then
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ReferenceNo = -1
                        Else
                            AppStartup.TaxSections(CInt(_taxSectionCount)).ReferenceNo = CDbl(.Cells(CInt(aRow), 70).DisplayText)
                        End If
                        ' The count now covers both passes. The import loop below walks records 0
                        ' to _taxSectionCount - 1.
                        _taxSectionCount = _taxSectionCount + 1
                    End If
                    CoWaitForMultipleHandles(0, 0, aHandleS.Length, aHandleS, aFIndex)
                Next
            End With
            ' EndUpdate comes before any import call, so ImportMatchingRow runs against a
            ' refreshed workbook. Clearing aUpdating stops the Catch from calling EndUpdate a
            ' second time.
            AppStartup.SourceWorkbook.EndUpdate()
            aUpdating = False
            ' With zero records read, no import is attempted and LoadLastDeducteeRecord is not called.
            If _taxSectionCount > 0 Then
                ' Records are visited in stored order: the sorted first-pass records, then the
                ' second-pass records in sheet order.
                For aRow = 0 To _taxSectionCount - 1
                    aReturnTrue = False
                    ' When IsSingleRowSet returns True, the BatchItems check is skipped. Every
                    ' record with a positive TDSCal is then imported.
                    If Not IsSingleRowSet() Then
                        ' BatchItems is searched again for every record. A zero-length array gives
                        ' UBound -1, so nothing matches and the record goes on to the import test.
                        For aIndex = 0 To UBound(AppStartup.BatchItems)
                            ' The match compares text exactly. "12" matches "12", but not "12.0"
                            ' or " 12".
                            If AppStartup.BatchItems(CInt(aIndex)).RowIndex = AppStartup.TaxSections(CInt(aRow)).TDSCal Then
                                aReturnTrue = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not aReturnTrue Then
                        ' Records whose TDSCal is "0", or whose text gives 0 or less under Val,
                        ' are skipped. CDbl below is reached only after Val has found a positive
                        ' number.
                        If Val(AppStartup.TaxSections(CInt(aRow)).TDSCal) > 0 Then
                            ' Each qualifying record calls ImportMatchingRow once with its numeric
                            ' TDSCal. Two records with the same TDSCal each call it, unless the
                            ' BatchItems check above finds a match.
                            ImportMatchingRow(CDbl(AppStartup.TaxSections(CInt(aRow)).TDSCal))
                        End If
                    End If
                Next
            End If
            ' Both branches make the same call. In effect, LoadLastDeducteeRecord runs when at
            ' least one record was read and BatchItems holds at most one entry after the import
            ' loop.
            If AppStartup.BatchItems.Length = 0 And _taxSectionCount > 0 Then
                LoadLastDeducteeRecord()
            ElseIf AppStartup.BatchItems.Length = 1 And _taxSectionCount > 0 Then
                LoadLastDeducteeRecord()
            End If
        Catch ex As Exception
            ' This keeps BeginUpdate and EndUpdate paired when the failure happens while rows are
            ' being read. Records already written to TaxSections stay in place.
            If aUpdating Then AppStartup.SourceWorkbook.EndUpdate()
            ' Only the message is shown, and the method then returns normally. _taxSectionCount
            ' keeps the count reached before the failure.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
        ' This runs after both the normal path and the Catch, and only once all waits on the
        ' event's handle have finished.
        aReadDone.Dispose()
    End Sub

End Class
