' Works on arrays reached through AppStartup in two passes. The first pass appends matching
' TaxSections rows to AuditSections one element at a time and calls AddMissingRow for each copied
' row. The second pass reorders AuditItems, using BatchRows(0) as a scratch record during each
' exchange. The passes share no data, so the sort runs whether or not any row matched, and both
' are skipped when IsSourceEmpty returns True. Apart from the arrays, the method changes RowsAdded
' and AppStartup.IsAutoMode, and it shrinks BatchRows to one element.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' This copies the TaxSections rows whose NoBillBillNo matches a fixed value into
    ''' AuditSections. It then sorts AuditItems in place by voucher number. Any exception is
    ''' passed on to the caller, which may find both arrays partly updated.
    ''' </summary>
    Private Sub ReorderRowsByValue()
        ' recNo is the next free index in AuditSections and also the new upper bound passed to
        ' ReDim, so VB converts the Double to an integer index each time it is used.
        Dim r, recNo As Double
        ' When IsSourceEmpty returns True, nothing below runs: AuditSections, AuditItems,
        ' BatchRows, RowsAdded and IsAutoMode all keep their previous values.
        If IsSourceEmpty() = False Then
            Try
                Dim k, j, cnt As Integer
                ' r runs from 0 through one below the upper bound of TaxSections, so the element
                ' at UBound is not visited by this loop.
                For r = 0 To UBound(AppStartup.TaxSections) - 1
                    ' Both sides are upper-cased, so the match ignores case. The comparison string
                    ' is fetched again on every iteration. ToUpper is called on the field itself,
                    ' so a Nothing value raises an exception that reaches the caller through the
                    ' Catch.
                    If AppStartup.TaxSections(r).NoBillBillNo.ToUpper() = UCase(StringDecoder.ReadString(25585)) Then
                        ' The array grows by one element per match and Preserve keeps the rows
                        ' already copied. Because recNo starts at 0, the first match shrinks
                        ' AuditSections to a single element and drops anything it held beyond
                        ' index 0. Example: matches at r = 2 and r = 5 leave AuditSections with
                        ' two elements and recNo at 2. With no matches, AuditSections is left as
                        ' it was.
                        ReDim Preserve AppStartup.AuditSections(recNo)
                        ' RowsAdded goes up once per copied row and is never reset here, so it
                        ' keeps counting across repeated calls.
                        RowsAdded += 1
                        ' Fields are copied one by one into the new element. Any field of the
                        ' AuditSections record that is not named in this block keeps the default
                        ' value it received from ReDim.
                        AppStartup.AuditSections(recNo).TdsVoucherNo = AppStartup.TaxSections(r).TdsVoucherNo
                        AppStartup.AuditSections(recNo).ChallanNo = AppStartup.TaxSections(r).ChallanNo
                        AppStartup.AuditSections(recNo).Amount = AppStartup.TaxSections(r).Amount
                        AppStartup.AuditSections(recNo).Tds = AppStartup.TaxSections(r).Tds
                        AppStartup.AuditSections(recNo).SB = AppStartup.TaxSections(r).SB
                        AppStartup.AuditSections(recNo).HE = AppStartup.TaxSections(r).HE
                        AppStartup.AuditSections(recNo).EC = AppStartup.TaxSections(r).EC
                        AppStartup.AuditSections(recNo).OHead = AppStartup.TaxSections(r).OHead
                        AppStartup.AuditSections(recNo).SurchargePer = AppStartup.TaxSections(r).SurchargePer
                        AppStartup.AuditSections(recNo).Surcharge = AppStartup.TaxSections(r).Surcharge
                        AppStartup.AuditSections(recNo).TId = AppStartup.TaxSections(r).TId
                        AppStartup.AuditSections(recNo).CId = AppStartup.TaxSections(r).CId
                        AppStartup.AuditSections(recNo).HeId = AppStartup.TaxSections(r).HeId
                        AppStartup.AuditSections(recNo).OHeadId = AppStartup.TaxSections(r).OHeadId
                        AppStartup.AuditSections(recNo).SId = AppStartup.TaxSections(r).SId
                        AppStartup.AuditSections(recNo).TaxId = AppStartup.TaxSections(r).TaxId
                        AppStartup.AuditSections(recNo).Tax = AppStartup.TaxSections(r).Tax
                        AppStartup.AuditSections(recNo).TaxAfterSurcharge = AppStartup.TaxSections(r).TaxAfterSurcharge
                        AppStartup.AuditSections(recNo).Tax1 = AppStartup.TaxSections(r).Tax1
                        AppStartup.AuditSections(recNo).Rebate = AppStartup.TaxSections(r).Rebate
                        AppStartup.AuditSections(recNo).SrNo = AppStartup.TaxSections(r).SrNo
                        AppStartup.AuditSections(recNo).LastChallanNo = AppStartup.TaxSections(r).LastChallanNo
                        AppStartup.AuditSections(recNo).TotTDS = AppStartup.TaxSections(r).TotTDS
                        AppStartup.AuditSections(recNo).FinalTax = AppStartup.TaxSections(r).FinalTax
                        AppStartup.AuditSections(recNo).DeducteeCode = AppStartup.TaxSections(r).DeducteeCode
                        AppStartup.AuditSections(recNo).OPFlag = AppStartup.TaxSections(r).OPFlag
                        AppStartup.AuditSections(recNo).Flag = AppStartup.TaxSections(r).Flag
                        AppStartup.AuditSections(recNo).NoBillBillNo = AppStartup.TaxSections(r).NoBillBillNo
                        ' Set on every match, before AddMissingRow runs for that row, and never
                        ' cleared here. It therefore stays True after the call whenever at least
                        ' one row was copied.
                        AppStartup.IsAutoMode = True
                        AppStartup.AuditSections(recNo).Remark = AppStartup.TaxSections(r).Remark
                        ' This call comes after the whole row has been copied, and before recNo is
                        ' increased, so AuditSections(recNo) is the fully filled element at the
                        ' time of the call. If CDbl cannot convert SrNo, the exception leaves
                        ' AuditSections already grown for this row.
                        AddMissingRow(CDbl(AppStartup.AuditSections(recNo).SrNo))
                        ' The increment moves recNo to the next slot, so the following match
                        ' writes into a new element instead of overwriting this one.
                        recNo += 1
                    End If
                Next

                cnt = 0
                ' BatchRows(0) serves only as temporary storage for one AuditItems record during
                ' an exchange. Preserve keeps element 0, but any later elements of BatchRows are
                ' discarded.
                ReDim Preserve AppStartup.BatchRows(0)

                ' The outer loop covers every index of AuditItems, including the last one. UBound
                ' raises an exception if AuditItems is Nothing.
                For k = 0 To UBound(AppStartup.AuditItems)

                    ' At the last index there is no later element. cnt = k then makes the inner
                    ' loop run once and compare the element with itself. The >= test is True in
                    ' that case, so the record is exchanged with itself and its values do not
                    ' change.
                    If k = UBound(AppStartup.AuditItems) Then
                        cnt = k
                    Else
                        cnt = k + 1
                    End If

                    ' This is an exchange sort: after pass k, position k holds the smallest
                    ' voucher value among positions k to the end. Example with vouchers 30, 10,
                    ' 20. At k = 0, the 30 and 10 are exchanged, giving 10, 30, 20. At k = 1, the
                    ' 30 and 20 are exchanged, giving 10, 20, 30. At k = 2 the element is compared
                    ' with itself.
                    For j = cnt To UBound(AppStartup.AuditItems)

                        ' Val reads only the leading numeric part of the text, so "12A" compares
                        ' as 12 and "A12" compares as 0. Because the test is numeric, "9" comes
                        ' before "10". Equal values are also exchanged, so records with the same
                        ' voucher number may end up in a different relative order.
                        If Val(AppStartup.AuditItems(k).TdsVoucherNo) >= Val(AppStartup.AuditItems(j).TdsVoucherNo) Then
                            ' The k record is saved first, because the next block overwrites it.
                            ' Only the fields named in all three blocks move. Any other field
                            ' stays at its original index.
                            AppStartup.BatchRows(0).TdsVoucherNo = AppStartup.AuditItems(k).TdsVoucherNo
                            AppStartup.BatchRows(0).ChallanNo = AppStartup.AuditItems(k).ChallanNo
                            AppStartup.BatchRows(0).ExtractInfo = AppStartup.AuditItems(k).ExtractInfo
                            AppStartup.BatchRows(0).OHeadId = AppStartup.AuditItems(k).OHeadId
                            AppStartup.BatchRows(0).SId = AppStartup.AuditItems(k).SId
                            AppStartup.BatchRows(0).DeducteeType = AppStartup.AuditItems(k).DeducteeType
                            AppStartup.BatchRows(0).EducationCess = AppStartup.AuditItems(k).EducationCess
                            AppStartup.BatchRows(0).HigherEduCess = AppStartup.AuditItems(k).HigherEduCess
                            AppStartup.BatchRows(0).Minmt = AppStartup.AuditItems(k).Minmt
                            AppStartup.BatchRows(0).NoBillNo = AppStartup.AuditItems(k).NoBillNo
                            AppStartup.BatchRows(0).NatureType = AppStartup.AuditItems(k).NatureType
                            AppStartup.BatchRows(0).Status = AppStartup.AuditItems(k).Status
                            AppStartup.BatchRows(0).DormantEnable = AppStartup.AuditItems(k).DormantEnable
                            AppStartup.BatchRows(0).DormantFlag = AppStartup.AuditItems(k).DormantFlag
                            AppStartup.BatchRows(0).DtChallan = AppStartup.AuditItems(k).DtChallan
                            AppStartup.BatchRows(0).FormNo = AppStartup.AuditItems(k).FormNo
                            AppStartup.BatchRows(0).Rectificationflag = AppStartup.AuditItems(k).Rectificationflag
                            AppStartup.BatchRows(0).Financialyear = AppStartup.AuditItems(k).Financialyear
                            AppStartup.BatchRows(0).OldHeadId = AppStartup.AuditItems(k).OldHeadId
                            AppStartup.BatchRows(0).Fvupchangetype = AppStartup.AuditItems(k).Fvupchangetype
                            AppStartup.BatchRows(0).Rectimode = AppStartup.AuditItems(k).Rectimode
                            AppStartup.BatchRows(0).DeducteeName = AppStartup.AuditItems(k).DeducteeName
                            AppStartup.BatchRows(0).PanNo = AppStartup.AuditItems(k).PanNo
                            AppStartup.BatchRows(0).SectionCode = AppStartup.AuditItems(k).SectionCode
                            AppStartup.BatchRows(0).TdsRate = AppStartup.AuditItems(k).TdsRate
                            AppStartup.BatchRows(0).PaymentDate = AppStartup.AuditItems(k).PaymentDate
                            AppStartup.BatchRows(0).DeductionDate = AppStartup.AuditItems(k).DeductionDate
                            AppStartup.BatchRows(0).Flag = AppStartup.AuditItems(k).Flag
                            AppStartup.BatchRows(0).BsrCode = AppStartup.AuditItems(k).BsrCode
                            AppStartup.BatchRows(0).Interest = AppStartup.AuditItems(k).Interest
                            AppStartup.BatchRows(0).LateFee = AppStartup.AuditItems(k).LateFee
                            AppStartup.BatchRows(0).NoBillBillNo = AppStartup.AuditItems(k).NoBillBillNo
                            AppStartup.BatchRows(0).Narration = AppStartup.AuditItems(k).Narration

                            ' The j record is copied into position k, field by field, in the same
                            ' field order as the save above.
                            AppStartup.AuditItems(k).TdsVoucherNo = AppStartup.AuditItems(j).TdsVoucherNo
                            AppStartup.AuditItems(k).ChallanNo = AppStartup.AuditItems(j).ChallanNo
                            AppStartup.AuditItems(k).ExtractInfo = AppStartup.AuditItems(j).ExtractInfo
                            AppStartup.AuditItems(k).OHeadId = AppStartup.AuditItems(j).OHeadId
                            AppStartup.AuditItems(k).SId = AppStartup.AuditItems(j).SId
                            AppStartup.AuditItems(k).DeducteeType = AppStartup.AuditItems(j).DeducteeType
                            AppStartup.AuditItems(k).EducationCess = AppStartup.AuditItems(j).EducationCess
                            AppStartup.AuditItems(k).HigherEduCess = AppStartup.AuditItems(j).HigherEduCess
                            AppStartup.AuditItems(k).Minmt = AppStartup.AuditItems(j).Minmt
                            AppStartup.AuditItems(k).NoBillNo = AppStartup.AuditItems(j).NoBillNo
                            AppStartup.AuditItems(k).NatureType = AppStartup.AuditItems(j).NatureType
                            AppStartup.AuditItems(k).Status = AppStartup.AuditItems(j).Status
                            AppStartup.AuditItems(k).DormantEnable = AppStartup.AuditItems(j).DormantEnable
                            AppStartup.AuditItems(k).DormantFlag = AppStartup.AuditItems(j).DormantFlag
                            AppStartup.AuditItems(k).DtChallan = AppStartup.AuditItems(j).DtChallan
                            AppStartup.AuditItems(k).FormNo = AppStartup.AuditItems(j).FormNo
                            AppStartup.AuditItems(k).Rectificationflag = AppStartup.AuditItems(j).Rectificationflag
                            AppStartup.AuditItems(k).Financialyear = AppStartup.AuditItems(j).Financialyear
                            AppStartup.AuditItems(k).OldHeadId = AppStartup.AuditItems(j).OldHeadId
                            AppStartup.AuditItems(k).Fvupchangetype = AppStartup.AuditItems(j).Fvupchangetype
                            AppStartup.AuditItems(k).Rectimode = AppStartup.AuditItems(j).Rectimode
                            AppStartup.AuditItems(k).DeducteeName = AppStartup.AuditItems(j).DeducteeName
                            AppStartup.AuditItems(k).PanNo = AppStartup.AuditItems(j).PanNo
                            AppStartup.AuditItems(k).SectionCode = AppStartup.AuditItems(j).SectionCode
                            AppStartup.AuditItems(k).TdsRate = AppStartup.AuditItems(j).TdsRate
                            AppStartup.AuditItems(k).PaymentDate = AppStartup.AuditItems(j).PaymentDate
                            AppStartup.AuditItems(k).DeductionDate = AppStartup.AuditItems(j).DeductionDate
                            AppStartup.AuditItems(k).Flag = AppStartup.AuditItems(j).Flag
                            AppStartup.AuditItems(k).BsrCode = AppStartup.AuditItems(j).BsrCode
                            AppStartup.AuditItems(k).Interest = AppStartup.AuditItems(j).Interest
                            AppStartup.AuditItems(k).LateFee = AppStartup.AuditItems(j).LateFee
                            AppStartup.AuditItems(k).NoBillBillNo = AppStartup.AuditItems(j).NoBillBillNo
                            AppStartup.AuditItems(k).Narration = AppStartup.AuditItems(j).Narration

                            ' The saved k values go into position j, which completes the exchange.
                            ' Reversing the steps, or skipping the save, would lose the original k
                            ' record.
                            AppStartup.AuditItems(j).TdsVoucherNo = AppStartup.BatchRows(0).TdsVoucherNo
                            AppStartup.AuditItems(j).ChallanNo = AppStartup.BatchRows(0).ChallanNo
                            AppStartup.AuditItems(j).ExtractInfo = AppStartup.BatchRows(0).ExtractInfo
                            AppStartup.AuditItems(j).OHeadId = AppStartup.BatchRows(0).OHeadId
                            AppStartup.AuditItems(j).SId = AppStartup.BatchRows(0).SId
                            AppStartup.AuditItems(j).DeducteeType = AppStartup.BatchRows(0).DeducteeType
                            AppStartup.AuditItems(j).EducationCess = AppStartup.BatchRows(0).EducationCess
                            AppStartup.AuditItems(j).HigherEduCess = AppStartup.BatchRows(0).HigherEduCess
                            AppStartup.AuditItems(j).Minmt = AppStartup.BatchRows(0).Minmt
                            AppStartup.AuditItems(j).NoBillNo = AppStartup.BatchRows(0).NoBillNo
                            AppStartup.AuditItems(j).NatureType = AppStartup.BatchRows(0).NatureType
                            AppStartup.AuditItems(j).Status = AppStartup.BatchRows(0).Status
                            AppStartup.AuditItems(j).DormantEnable = AppStartup.BatchRows(0).DormantEnable
                            AppStartup.AuditItems(j).DormantFlag = AppStartup.BatchRows(0).DormantFlag
                            AppStartup.AuditItems(j).DtChallan = AppStartup.BatchRows(0).DtChallan
                            AppStartup.AuditItems(j).FormNo = AppStartup.BatchRows(0).FormNo
                            AppStartup.AuditItems(j).Rectificationflag = AppStartup.BatchRows(0).Rectificationflag
                            AppStartup.AuditItems(j).Financialyear = AppStartup.BatchRows(0).Financialyear
                            AppStartup.AuditItems(j).OldHeadId = AppStartup.BatchRows(0).OldHeadId
                            AppStartup.AuditItems(j).Fvupchangetype = AppStartup.BatchRows(0).Fvupchangetype
                            AppStartup.AuditItems(j).Rectimode = AppStartup.BatchRows(0).Rectimode
                            AppStartup.AuditItems(j).DeducteeName = AppStartup.BatchRows(0).DeducteeName
                            AppStartup.AuditItems(j).PanNo = AppStartup.BatchRows(0).PanNo
                            AppStartup.AuditItems(j).SectionCode = AppStartup.BatchRows(0).SectionCode
                            AppStartup.AuditItems(j).TdsRate = AppStartup.BatchRows(0).TdsRate
                            AppStartup.AuditItems(j).PaymentDate = AppStartup.BatchRows(0).PaymentDate
                            AppStartup.AuditItems(j).DeductionDate = AppStartup.BatchRows(0).DeductionDate
                            AppStartup.AuditItems(j).Flag = AppStartup.BatchRows(0).Flag
                            AppStartup.AuditItems(j).BsrCode = AppStartup.BatchRows(0).BsrCode
                            AppStartup.AuditItems(j).Interest = AppStartup.BatchRows(0).Interest
                            AppStartup.AuditItems(j).LateFee = AppStartup.BatchRows(0).LateFee
                            AppStartup.AuditItems(j).NoBillBillNo = AppStartup.BatchRows(0).NoBillBillNo
                            AppStartup.AuditItems(j).Narration = AppStartup.BatchRows(0).Narration

                        End If
                    Next
                Next

            Catch ex As Exception
                ' A bare Throw keeps the original stack trace of the exception.
                Throw
            End Try
        End If

    End Sub

End Class
