' Reads the "ITD" worksheet of the workbook loaded in SpreadsheetControl1 into the shared
' TaxSections array, with _taxSectionCount holding how many entries are filled. A first pass over
' the rows collects those whose column 28 text is 192I, 192B or 195I. An exchange sort then orders
' them by the numeric value of RevTanno, using ReceiptSections(0) as a swap buffer. A second pass
' over the same rows appends, unsorted, the rows whose column 28 is "Y". Each collected entry
' whose RevMaterialcodeMiscode has no match among BatchItems is then passed to ImportMatchingRow,
' and LoadLastIndocRecord may run at the end.
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports RegistrationCommn
Imports DevExpress.Utils.Taskbar.Core
Imports MySql.Data.MySqlClient
Imports DevExpress.XtraEditors
Imports Activation.AppStartup

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Takes no arguments and returns nothing. It sets SourceWorkbook and SummarySheet and resizes
    ''' TaxSections and ReceiptSections, leaving its results in those fields.
    ''' </summary>
    Private Sub ImportItdSheet()

        ' These steps come before the Try, so any exception they raise is not handled by the
        ' message box at the end of this method.
        SourceWorkbook = SpreadsheetControl1.Document
        SummarySheet = SourceWorkbook.Worksheets("ITD")
        ' The data range's BottomRowIndex is zero-based and bounds both row scans; blank rows
        ' inside the range are handled by the column 0 check in each loop.
        Dim data = SummarySheet.GetDataRange
        ' y is a Double row counter, cast to Integer for each Cells call. After both scans it is
        ' reused as the index over collected entries.
        Dim y As Double
        Dim ColDeductee As Integer = 0
        Dim ValidRow As Boolean
        ' Resetting the count makes both passes fill TaxSections from index 0 and overwrite
        ' entries left by an earlier run.
        _taxSectionCount = 0
        ' Column 28 selects rows in both passes: section codes in the first pass and "Y" in the
        ' second. Its trimmed text is also stored as RevTDSdeducteenonPAN.
        ColDeductee = 28
        ' Any exception in this block is caught and shown in a message, and every later step
        ' is skipped.
        Try
            Dim AllTDS As Worksheet = SummarySheet
            Dim i, y1 As Integer
            Dim AllTDSRow As Double = data.BottomRowIndex
            ' Zero-based rows 0 and 1 are skipped, so data starts at row index 2. If
            ' BottomRowIndex is below 2, neither pass reads any row.
            y = 2
            While (y <= AllTDSRow)
                ' The scan stops at the first row whose column 0 text is empty, even if later rows
                ' in the data range hold data.
                If AllTDS.Cells(CType(y, Integer), 0).DisplayText = "" Then
                    Exit While
                Else
                    ' DoEvents lets the form repaint the wait message while this long scan runs on
                    ' the UI thread.
                    Application.DoEvents()
                    ShowWaitMessage("Validating Revision TDS statement Row No " + CStr(y))
                    ' The array is resized to the current count before the section check, so it
                    ' holds one spare slot past the last collected row unless the last row is
                    ' collected. The sort below stops at the collected count to leave any spare
                    ' slot out, and the second pass starts filling at it.
                    ReDim Preserve TaxSections(_taxSectionCount)
                    ' The cell text is trimmed and upper-cased before the comparison, so " 192b "
                    ' matches. Or does not short-circuit, so all three comparisons are evaluated
                    ' for every row.
                    If AllTDS.Cells(CType(y, Integer), ColDeductee).DisplayText.Trim.ToUpper = UCase("192I") Or AllTDS.Cells(CType(y, Integer), ColDeductee).DisplayText.Trim.ToUpper = UCase("192B") Or AllTDS.Cells(CType(y, Integer), ColDeductee).DisplayText.Trim.ToUpper = UCase("195I") Then
                        With TaxSections(_taxSectionCount)
                            ' Val reads the leading number and stops at the first character that
                            ' is not numeric, so "120AB" gives 120 and a blank cell gives 0. This
                            ' value is the sort key used below.
                            .RevTanno = Val(AllTDS.Cells(CType(y, Integer), 49).DisplayText)
                            .RevDeducteeCode = AllTDS.Cells(CType(y, Integer), 0).DisplayText
                            .RevDeductorBranchPANNo = AllTDS.Cells(CType(y, Integer), 1).DisplayText
                            .RevDeduteeBranchPANNo = AllTDS.Cells(CType(y, Integer), 2).DisplayText
                            .RevOrigDeductorBranchTanNo = AllTDS.Cells(CType(y, Integer), 3).DisplayText
                            ' The current branch TAN comes from column 53, while the original one
                            ' comes from column 3.
                            .RevDeductorBranchTanNo = AllTDS.Cells(CType(y, Integer), 53).DisplayText
                            .RevChallanNo = AllTDS.Cells(CType(y, Integer), 4).DisplayText
                            .RevDate = AllTDS.Cells(CType(y, Integer), 5).DisplayText
                            .Revccode = AllTDS.Cells(CType(y, Integer), 6).DisplayText
                            .RevAmountAsPerBooks_66q = AllTDS.Cells(CType(y, Integer), 7).DisplayText
                            .RevDateofPayment = AllTDS.Cells(CType(y, Integer), 8).DisplayText
                            .RevSectionunderwhichPaymentMade = AllTDS.Cells(CType(y, Integer), 9).DisplayText
                            .RevAmountPaid_67y = AllTDS.Cells(CType(y, Integer), 10).DisplayText
                            .RevTDSdeducted_68z = AllTDS.Cells(CType(y, Integer), 11).DisplayText
                            .RevTDSrateminus_68w = AllTDS.Cells(CType(y, Integer), 12).DisplayText
                            .RevRateDifferential = AllTDS.Cells(CType(y, Integer), 13).DisplayText
                            .RevINVNo = AllTDS.Cells(CType(y, Integer), 14).DisplayText
                            .RevINVDate = AllTDS.Cells(CType(y, Integer), 15).DisplayText
                            .RevTDSdeposittoGovt_68x = AllTDS.Cells(CType(y, Integer), 16).DisplayText
                            .RevAmountofTDSDeposittoGovt = AllTDS.Cells(CType(y, Integer), 17).DisplayText
                            .RevMinTDS = AllTDS.Cells(CType(y, Integer), 18).DisplayText
                            ' Val turns this code into a number. A blank cell gives 0, which the
                            ' fill-in check below and the final import loop both treat as no code.
                            .RevMaterialcodeMiscode = Val(AllTDS.Cells(CType(y, Integer), 19).DisplayText)
                            .RevPaymentCategory = AllTDS.Cells(CType(y, Integer), 20).DisplayText
                            .RevTDSreturnQtr = AllTDS.Cells(CType(y, Integer), 22).DisplayText
                            .RevAmtpaid_66s = AllTDS.Cells(CType(y, Integer), 23).DisplayText
                            .RevTaxdeductedat_66t = AllTDS.Cells(CType(y, Integer), 24).DisplayText
                            .RevTDSrateplus = AllTDS.Cells(CType(y, Integer), 25).DisplayText
                            .RevTDSdeposit_66u = AllTDS.Cells(CType(y, Integer), 26).DisplayText
                            .RevTDSdeducteenonPAN = AllTDS.Cells(CType(y, Integer), 28).DisplayText.Trim
                            ' Appending "" guarantees Val gets a string. An empty cell then yields
                            ' 0.
                            .Revcreditonc = Val(AllTDS.Cells(CType(y, Integer), 38).DisplayText & "")
                            .Revoldtdsmnt = Val(AllTDS.Cells(CType(y, Integer), 39).DisplayText & "")
                            .Revincome = Val(AllTDS.Cells(CType(y, Integer), 40).DisplayText & "")
                            ' Column 21 wins when its trimmed text is not blank, and column 42 is
                            ' the fallback. The chosen text is stored untrimmed.
                            If Trim(AllTDS.Cells(CType(y, Integer), 21).DisplayText) <> "" Then
                                .RevHigherRateApplicabilityCertiNo = AllTDS.Cells(CType(y, Integer), 21).DisplayText
                            Else
                                .RevHigherRateApplicabilityCertiNo = AllTDS.Cells(CType(y, Integer), 42).DisplayText
                            End If
                            ' The match ignores case and surrounding spaces, so " late filing "
                            ' becomes "L". Any other text, including blank, becomes an empty
                            ' string.
                            If UCase(Trim(AllTDS.Cells(CType(y, Integer), 43).DisplayText)) = "NORMAL" Then
                                .RevDemandraised = "N"
                            ElseIf UCase(Trim(AllTDS.Cells(CType(y, Integer), 43).DisplayText)) = "LATE FILING" Then
                                .RevDemandraised = "L"
                            Else
                                .RevDemandraised = ""
                            End If
                            ' Column 44 is mapped by the same rule as column 43, using the same N,
                            ' L or empty codes.
                            If UCase(Trim(AllTDS.Cells(CType(y, Integer), 44).DisplayText)) = "NORMAL" Then
                                .Revbranchdivisioncode = "N"
                            ElseIf UCase(Trim(AllTDS.Cells(CType(y, Integer), 44).DisplayText)) = "LATE FILING" Then
                                .Revbranchdivisioncode = "L"
                            Else
                                .Revbranchdivisioncode = ""
                            End If
                            ' This fill-in runs only in the first pass. For example, a row with a
                            ' blank column 6, a blank column 19 and "5" in column 18 gets its code
                            ' from FindNameByCode(5).
                            If (Val(TaxSections(_taxSectionCount).Revccode) = 0 And Val(TaxSections(_taxSectionCount).RevMaterialcodeMiscode) = 0 And Val(TaxSections(_taxSectionCount).RevMinTDS) > 0) Then
                                .RevMaterialcodeMiscode = FindNameByCode(Val(TaxSections(_taxSectionCount).RevMinTDS))
                            End If
                        End With
                        ' The count advances only for collected rows. A skipped row leaves its
                        ' slot to be reused by the next collected row.
                        _taxSectionCount = _taxSectionCount + 1
                    End If
                    y += 1
                End If
            End While
            ' A single element is enough because ReceiptSections(0) only holds one entry during
            ' each swap below.
            ReDim Preserve ReceiptSections(0)
            ' Exchange sort over the first-pass entries only. For each i, every later y1 with a
            ' smaller key is swapped into place, so after pass i the slot at i holds the smallest
            ' remaining key. For example, keys 30, 10, 20: i=0 swaps with 10, giving 10, 30, 20;
            ' i=1 swaps 30 with 20, giving 10, 20, 30. With zero or one entry, no comparison runs.
            For i = 0 To _taxSectionCount - 1
                For y1 = i + 1 To _taxSectionCount - 1
                    ' Comparing through Val makes the order numeric, so 9 sorts before 10. Entries
                    ' with equal keys are never swapped with each other.
                    If Val(TaxSections(i).RevTanno) > Val(TaxSections(y1).RevTanno) Then
                        ' The swap copies every field in three steps: i to the buffer, y1 to i,
                        ' then the buffer to y1. A field added to the entry type must be added to
                        ' all three blocks and to both read passes, or it will not follow its row.
                        ReceiptSections(0).RevTanno = TaxSections(i).RevTanno
                        ReceiptSections(0).RevDeducteeCode = TaxSections(i).RevDeducteeCode
                        ReceiptSections(0).RevDeductorBranchPANNo = TaxSections(i).RevDeductorBranchPANNo
                        ReceiptSections(0).RevDeduteeBranchPANNo = TaxSections(i).RevDeduteeBranchPANNo
                        ReceiptSections(0).RevOrigDeductorBranchTanNo = TaxSections(i).RevOrigDeductorBranchTanNo
                        ReceiptSections(0).RevDeductorBranchTanNo = TaxSections(i).RevDeductorBranchTanNo
                        ReceiptSections(0).RevChallanNo = TaxSections(i).RevChallanNo
                        ReceiptSections(0).RevDate = TaxSections(i).RevDate
                        ReceiptSections(0).Revccode = TaxSections(i).Revccode
                        ReceiptSections(0).RevAmountAsPerBooks_66q = TaxSections(i).RevAmountAsPerBooks_66q
                        ReceiptSections(0).RevDateofPayment = TaxSections(i).RevDateofPayment
                        ReceiptSections(0).RevSectionunderwhichPaymentMade = TaxSections(i).RevSectionunderwhichPaymentMade
                        ReceiptSections(0).RevAmountPaid_67y = TaxSections(i).RevAmountPaid_67y
                        ReceiptSections(0).RevTDSdeducted_68z = TaxSections(i).RevTDSdeducted_68z
                        ReceiptSections(0).RevTDSrateminus_68w = TaxSections(i).RevTDSrateminus_68w
                        ReceiptSections(0).RevRateDifferential = TaxSections(i).RevRateDifferential
                        ReceiptSections(0).RevINVNo = TaxSections(i).RevINVNo
                        ReceiptSections(0).RevINVDate = TaxSections(i).RevINVDate
                        ReceiptSections(0).RevTDSdeposittoGovt_68x = TaxSections(i).RevTDSdeposittoGovt_68x
                        ReceiptSections(0).RevAmountofTDSDeposittoGovt = TaxSections(i).RevAmountofTDSDeposittoGovt
                        ReceiptSections(0).RevMinTDS = TaxSections(i).RevMinTDS
                        ReceiptSections(0).RevMaterialcodeMiscode = TaxSections(i).RevMaterialcodeMiscode
                        ReceiptSections(0).RevPaymentCategory = TaxSections(i).RevPaymentCategory
                        ReceiptSections(0).RevTDSreturnQtr = TaxSections(i).RevTDSreturnQtr
                        ReceiptSections(0).RevAmtpaid_66s = TaxSections(i).RevAmtpaid_66s
                        ReceiptSections(0).RevTaxdeductedat_66t = TaxSections(i).RevTaxdeductedat_66t
                        ReceiptSections(0).RevTDSrateplus = TaxSections(i).RevTDSrateplus
                        ReceiptSections(0).RevTDSdeposit_66u = TaxSections(i).RevTDSdeposit_66u
                        ReceiptSections(0).RevTDSdeducteenonPAN = TaxSections(i).RevTDSdeducteenonPAN
                        ReceiptSections(0).Revcreditonc = TaxSections(i).Revcreditonc
                        ReceiptSections(0).Revoldtdsmnt = TaxSections(i).Revoldtdsmnt
                        ReceiptSections(0).Revincome = TaxSections(i).Revincome
                        ReceiptSections(0).RevHigherRateApplicabilityCertiNo = TaxSections(i).RevHigherRateApplicabilityCertiNo
                        ReceiptSections(0).RevDemandraised = TaxSections(i).RevDemandraised
                        ReceiptSections(0).Revbranchdivisioncode = TaxSections(i).Revbranchdivisioncode
                        ' Second step of the swap: the y1 entry overwrites slot i, whose values
                        ' are already saved in the buffer.
                        TaxSections(i).RevTanno = TaxSections(y1).RevTanno
                        TaxSections(i).RevDeducteeCode = TaxSections(y1).RevDeducteeCode
                        TaxSections(i).RevDeductorBranchPANNo = TaxSections(y1).RevDeductorBranchPANNo
                        TaxSections(i).RevDeduteeBranchPANNo = TaxSections(y1).RevDeduteeBranchPANNo
                        TaxSections(i).RevOrigDeductorBranchTanNo = TaxSections(y1).RevOrigDeductorBranchTanNo
                        TaxSections(i).RevDeductorBranchTanNo = TaxSections(y1).RevDeductorBranchTanNo
                        TaxSections(i).RevChallanNo = TaxSections(y1).RevChallanNo
                        TaxSections(i).RevDate = TaxSections(y1).RevDate
                        TaxSections(i).Revccode = TaxSections(y1).Revccode
                        TaxSections(i).RevAmountAsPerBooks_66q = TaxSections(y1).RevAmountAsPerBooks_66q
                        TaxSections(i).RevDateofPayment = TaxSections(y1).RevDateofPayment
                        TaxSections(i).RevSectionunderwhichPaymentMade = TaxSections(y1).RevSectionunderwhichPaymentMade
                        TaxSections(i).RevAmountPaid_67y = TaxSections(y1).RevAmountPaid_67y
                        TaxSections(i).RevTDSdeducted_68z = TaxSections(y1).RevTDSdeducted_68z
                        TaxSections(i).RevTDSrateminus_68w = TaxSections(y1).RevTDSrateminus_68w
                        TaxSections(i).RevRateDifferential = TaxSections(y1).RevRateDifferential
                        TaxSections(i).RevINVNo = TaxSections(y1).RevINVNo
                        TaxSections(i).RevINVDate = TaxSections(y1).RevINVDate
                        TaxSections(i).RevTDSdeposittoGovt_68x = TaxSections(y1).RevTDSdeposittoGovt_68x
                        TaxSections(i).RevAmountofTDSDeposittoGovt = TaxSections(y1).RevAmountofTDSDeposittoGovt
                        TaxSections(i).RevMinTDS = TaxSections(y1).RevMinTDS
                        TaxSections(i).RevMaterialcodeMiscode = TaxSections(y1).RevMaterialcodeMiscode
                        TaxSections(i).RevPaymentCategory = TaxSections(y1).RevPaymentCategory
                        TaxSections(i).RevTDSreturnQtr = TaxSections(y1).RevTDSreturnQtr
                        TaxSections(i).RevAmtpaid_66s = TaxSections(y1).RevAmtpaid_66s
                        TaxSections(i).RevTaxdeductedat_66t = TaxSections(y1).RevTaxdeductedat_66t
                        TaxSections(i).RevTDSrateplus = TaxSections(y1).RevTDSrateplus
                        TaxSections(i).RevTDSdeposit_66u = TaxSections(y1).RevTDSdeposit_66u
                        TaxSections(i).RevTDSdeducteenonPAN = TaxSections(y1).RevTDSdeducteenonPAN
                        TaxSections(i).Revcreditonc = TaxSections(y1).Revcreditonc
                        TaxSections(i).Revoldtdsmnt = TaxSections(y1).Revoldtdsmnt
                        TaxSections(i).Revincome = TaxSections(y1).Revincome
                        TaxSections(i).RevHigherRateApplicabilityCertiNo = TaxSections(y1).RevHigherRateApplicabilityCertiNo
                        TaxSections(i).RevDemandraised = TaxSections(y1).RevDemandraised
                        TaxSections(i).Revbranchdivisioncode = TaxSections(y1).Revbranchdivisioncode
                        ' Third step of the swap: the values saved from slot i are written into
                        ' slot y1.
                        TaxSections(y1).RevTanno = ReceiptSections(0).RevTanno
                        TaxSections(y1).RevDeducteeCode = ReceiptSections(0).RevDeducteeCode
                        TaxSections(y1).RevDeductorBranchPANNo = ReceiptSections(0).RevDeductorBranchPANNo
                        TaxSections(y1).RevDeduteeBranchPANNo = ReceiptSections(0).RevDeduteeBranchPANNo
                        TaxSections(y1).RevOrigDeductorBranchTanNo = ReceiptSections(0).RevOrigDeductorBranchTanNo
                        TaxSections(y1).RevDeductorBranchTanNo = ReceiptSections(0).RevDeductorBranchTanNo
                        TaxSections(y1).RevChallanNo = ReceiptSections(0).RevChallanNo
                        TaxSections(y1).RevDate = ReceiptSections(0).RevDate
                        TaxSections(y1).Revccode = ReceiptSections(0).Revccode
                        TaxSections(y1).RevAmountAsPerBooks_66q = ReceiptSections(0).RevAmountAsPerBooks_66q
                        TaxSections(y1).RevDateofPayment = ReceiptSections(0).RevDateofPayment
                        TaxSections(y1).RevSectionunderwhichPaymentMade = ReceiptSections(0).RevSectionunderwhichPaymentMade
                        TaxSections(y1).RevAmountPaid_67y = ReceiptSections(0).RevAmountPaid_67y
                        TaxSections(y1).RevTDSdeducted_68z = ReceiptSections(0).RevTDSdeducted_68z
                        TaxSections(y1).RevTDSrateminus_68w = ReceiptSections(0).RevTDSrateminus_68w
                        TaxSections(y1).RevRateDifferential = ReceiptSections(0).RevRateDifferential
                        TaxSections(y1).RevINVNo = ReceiptSections(0).RevINVNo
                        TaxSections(y1).RevINVDate = ReceiptSections(0).RevINVDate
                        TaxSections(y1).RevTDSdeposittoGovt_68x = ReceiptSections(0).RevTDSdeposittoGovt_68x
                        TaxSections(y1).RevAmountofTDSDeposittoGovt = ReceiptSections(0).RevAmountofTDSDeposittoGovt
                        TaxSections(y1).RevMinTDS = ReceiptSections(0).RevMinTDS
                        TaxSections(y1).RevMaterialcodeMiscode = ReceiptSections(0).RevMaterialcodeMiscode
                        TaxSections(y1).RevPaymentCategory = ReceiptSections(0).RevPaymentCategory
                        TaxSections(y1).RevTDSreturnQtr = ReceiptSections(0).RevTDSreturnQtr
                        TaxSections(y1).RevAmtpaid_66s = ReceiptSections(0).RevAmtpaid_66s
                        TaxSections(y1).RevTaxdeductedat_66t = ReceiptSections(0).RevTaxdeductedat_66t
                        TaxSections(y1).RevTDSrateplus = ReceiptSections(0).RevTDSrateplus
                        TaxSections(y1).RevTDSdeposit_66u = ReceiptSections(0).RevTDSdeposit_66u
                        TaxSections(y1).RevTDSdeducteenonPAN = ReceiptSections(0).RevTDSdeducteenonPAN
                        TaxSections(y1).Revcreditonc = ReceiptSections(0).Revcreditonc
                        TaxSections(y1).Revoldtdsmnt = ReceiptSections(0).Revoldtdsmnt
                        TaxSections(y1).Revincome = ReceiptSections(0).Revincome
                        TaxSections(y1).RevHigherRateApplicabilityCertiNo = ReceiptSections(0).RevHigherRateApplicabilityCertiNo
                        TaxSections(y1).RevDemandraised = ReceiptSections(0).RevDemandraised
                        TaxSections(y1).Revbranchdivisioncode = ReceiptSections(0).Revbranchdivisioncode
                    End If
                Next
            Next
            ' The second scan rereads the same rows from row index 2. It appends after the sorted
            ' entries, so "Y" rows keep sheet order and stay outside the sort. A row cannot be
            ' collected twice, because column 28 cannot hold both a section code and "Y".
            y = 2
            While (y <= AllTDSRow)
                If AllTDS.Cells(CType(y, Integer), 0).DisplayText = "" Then
                    Exit While
                Else
                    ShowWaitMessage("Preparing Revision TDS statement Row No " + CStr(y))
                    ' As in the first pass, the array is resized to the current count before the
                    ' check, so a skipped last row leaves one spare slot past the collected
                    ' entries.
                    ReDim Preserve TaxSections(_taxSectionCount)
                    If AllTDS.Cells(CType(y, Integer), ColDeductee).DisplayText.Trim.ToUpper = UCase("Y") Then
                        With TaxSections(_taxSectionCount)
                            .RevTanno = Val(AllTDS.Cells(CType(y, Integer), 49).DisplayText)
                            .RevDeducteeCode = AllTDS.Cells(CType(y, Integer), 0).DisplayText
                            .RevDeductorBranchPANNo = AllTDS.Cells(CType(y, Integer), 1).DisplayText
                            .RevDeduteeBranchPANNo = AllTDS.Cells(CType(y, Integer), 2).DisplayText
                            .RevOrigDeductorBranchTanNo = AllTDS.Cells(CType(y, Integer), 3).DisplayText
                            .RevDeductorBranchTanNo = AllTDS.Cells(CType(y, Integer), 53).DisplayText
                            .RevChallanNo = AllTDS.Cells(CType(y, Integer), 4).DisplayText
                            .RevDate = AllTDS.Cells(CType(y, Integer), 5).DisplayText
                            .Revccode = AllTDS.Cells(CType(y, Integer), 6).DisplayText
                            .RevAmountAsPerBooks_66q = AllTDS.Cells(CType(y, Integer), 7).DisplayText
                            .RevDateofPayment = AllTDS.Cells(CType(y, Integer), 8).DisplayText
                            .RevSectionunderwhichPaymentMade = AllTDS.Cells(CType(y, Integer), 9).DisplayText
                            .RevAmountPaid_67y = AllTDS.Cells(CType(y, Integer), 10).DisplayText
                            .RevTDSdeducted_68z = AllTDS.Cells(CType(y, Integer), 11).DisplayText
                            .RevTDSrateminus_68w = AllTDS.Cells(CType(y, Integer), 12).DisplayText
                            .RevRateDifferential = AllTDS.Cells(CType(y, Integer), 13).DisplayText
                            .RevINVNo = AllTDS.Cells(CType(y, Integer), 14).DisplayText
                            .RevINVDate = AllTDS.Cells(CType(y, Integer), 15).DisplayText
                            .RevTDSdeposittoGovt_68x = AllTDS.Cells(CType(y, Integer), 16).DisplayText
                            .RevAmountofTDSDeposittoGovt = AllTDS.Cells(CType(y, Integer), 17).DisplayText
                            .RevMinTDS = AllTDS.Cells(CType(y, Integer), 18).DisplayText
                            ' Unlike the first pass, no FindNameByCode fill-in is applied here, so
                            ' a blank column 19 leaves the code at 0 and the import loop skips the
                            ' entry.
                            .RevMaterialcodeMiscode = Val(AllTDS.Cells(CType(y, Integer), 19).DisplayText)
                            .RevPaymentCategory = AllTDS.Cells(CType(y, Integer), 20).DisplayText
                            .RevTDSreturnQtr = AllTDS.Cells(CType(y, Integer), 22).DisplayText
                            .RevAmtpaid_66s = AllTDS.Cells(CType(y, Integer), 23).DisplayText
                            .RevTaxdeductedat_66t = AllTDS.Cells(CType(y, Integer), 24).DisplayText
                            .RevTDSrateplus = AllTDS.Cells(CType(y, Integer), 25).DisplayText
                            .RevTDSdeposit_66u = AllTDS.Cells(CType(y, Integer), 26).DisplayText
                            .RevTDSdeducteenonPAN = AllTDS.Cells(CType(y, Integer), 28).DisplayText.Trim
                            .Revcreditonc = Val(AllTDS.Cells(CType(y, Integer), 38).DisplayText & "")
                            .Revoldtdsmnt = Val(AllTDS.Cells(CType(y, Integer), 39).DisplayText & "")
                            .Revincome = Val(AllTDS.Cells(CType(y, Integer), 40).DisplayText & "")
                            If Trim(AllTDS.Cells(CType(y, Integer), 21).DisplayText) <> "" Then
                                .RevHigherRateApplicabilityCertiNo = AllTDS.Cells(CType(y, Integer), 21).DisplayText
                            Else
                                .RevHigherRateApplicabilityCertiNo = AllTDS.Cells(CType(y, Integer), 42).DisplayText
                            End If
                            If UCase(Trim(AllTDS.Cells(CType(y, Integer), 43).DisplayText)) = "NORMAL" Then
                                .RevDemandraised = "N"
                            ElseIf UCase(Trim(AllTDS.Cells(CType(y, Integer), 43).DisplayText)) = "LATE FILING" Then
                                .RevDemandraised = "L"
                            Else
                                .RevDemandraised = ""
                            End If
                            If UCase(Trim(AllTDS.Cells(CType(y, Integer), 44).DisplayText)) = "NORMAL" Then
                                .Revbranchdivisioncode = "N"
                            ElseIf UCase(Trim(AllTDS.Cells(CType(y, Integer), 44).DisplayText)) = "LATE FILING" Then
                                .Revbranchdivisioncode = "L"
                            Else
                                .Revbranchdivisioncode = ""
                            End If
                        End With
                        _taxSectionCount = _taxSectionCount + 1
                    End If
                    y += 1
                End If
            End While
            ' Only the local reference is cleared. SummarySheet still refers to the same
            ' worksheet.
            AllTDS = Nothing
            ' An empty message clears the wait display once both scans are done.
            ShowWaitMessage("")
            If (_taxSectionCount > 0) Then
                ' Runs over every collected entry, both the sorted section rows and the appended
                ' "Y" rows.
                For y = 0 To _taxSectionCount - 1
                    ' ValidRow is reset for each entry, so a match found for one entry does not
                    ' carry over to the next.
                    ValidRow = False
                    ' When IsSingleRowSet returns True, BatchItems is not searched and every entry
                    ' with a positive code reaches ImportMatchingRow. Otherwise the code counts as
                    ' present if any BatchItems entry has it as RevTanno; an empty BatchItems
                    ' gives UBound of -1 and no iterations.
                    If Not IsSingleRowSet() Then
                        For i = 0 To UBound(BatchItems)
                            If BatchItems(i).RevTanno = TaxSections(y).RevMaterialcodeMiscode Then
                                ValidRow = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not ValidRow Then
                        ' Entries whose code evaluates to 0 or less are left alone. Only positive
                        ' codes are converted with CDbl and imported.
                        If Val(TaxSections(y).RevMaterialcodeMiscode) > 0 Then
                            ImportMatchingRow(CDbl(TaxSections(y).RevMaterialcodeMiscode))
                        End If
                    End If
                Next
            End If
            ' BatchItems is read here, after the import loop has finished. LoadLastIndocRecord is
            ' called at most once, and only if at least one entry was collected, when BatchItems
            ' is empty or holds a single item whose RevRecordNo is 0.
            If ((BatchItems.Length = 0) And (_taxSectionCount > 0)) Then
                LoadLastIndocRecord()
            ElseIf BatchItems.Length = 1 And (BatchItems(0).RevRecordNo = 0) And (_taxSectionCount > 0) Then
                LoadLastIndocRecord()
            End If
        Catch ex As Exception
            ' The wait message is cleared before the error is shown. Entries collected before the
            ' failure stay in TaxSections, and _taxSectionCount keeps its value.
            ShowWaitMessage("")
            ' Only the exception text is shown to the user. All remaining steps, including the
            ' import loop and LoadLastIndocRecord, are skipped.
            MsgBox(ex.Message)
        End Try

    End Sub
End Class
