' Reads the rows of "Sheet1" in the spreadsheet control's document into the shared TaxSections
' array. Rows whose include flag is Yes, Y or 1 come first, sorted by the numeric value of column
' 49, and rows flagged No follow in sheet order. Two passes over the same rows fill the array,
' with an in-place sort between them that uses ReceiptSections(0) as swap space. _taxSectionCount
' counts the filled entries and is the bound readers must use, because the array may hold one
' spare slot. Each entry's positive assessmentYear_Opt that is not already a Month in BatchItems
' is then passed to StoreMatchingRow, and any exception is logged, leaving whatever was filled so
' far.
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Reads the DownloadUrl, ItemType and BatchItems fields, and reports its results only through
    ''' TaxSections, _taxSectionCount, ReceiptSections and the calls to StoreMatchingRow and
    ''' LoadLastRecord.
    ''' </summary>
    Private Sub ImportWorksheetRows3()
        ' These lookups sit outside the Try, so a failure in them reaches the caller instead of
        ' WriteLog.
        SourceWorkbook = SpreadsheetControl1.Document

        SummarySheet = SourceWorkbook.Worksheets("Sheet1")
        ' The data range's BottomRowIndex is zero-based and bounds both reading passes below.
        Dim active_range As Range = SummarySheet.GetDataRange()
        ' row is a Double but serves as a cell row index and later as an array index, which relies
        ' on implicit conversion to Integer.
        Dim row As Double
        Dim flagColumn As Integer = 0
        ' Resetting the count makes each call rebuild TaxSections from index 0. Entries from an
        ' earlier call are either overwritten or cut off by the ReDim Preserve in the loop.
        _taxSectionCount = 0
        ' flagColumn is the zero-based column holding the include flag. It stays 0 for any other form
        ' name, which reads the flag from the first column.
        If DownloadUrl = "FORM 16A" Then
            flagColumn = 21
        ElseIf DownloadUrl = "FORM 27D" Then
            flagColumn = 27
        End If
        Try
            Dim idx As Double
            Dim found As Boolean
            ' Starting at zero-based index 2 means the first two sheet rows are never read. The
            ' first blank cell in column 0 ends the pass, even if more data lies below it.
            For row = 2 To active_range.BottomRowIndex

                If SummarySheet.Cells(row, 0).DisplayText = "" Then
                    Exit For
                Else
                    ' The array grows before the flag test, so a rejected row leaves a slot that
                    ' the next accepted row reuses. At the end the array holds _taxSectionCount
                    ' slots when the last row read was accepted, and one more when it was not.
                    ' ReDim Preserve to a smaller bound also truncates longer contents left by a
                    ' previous call.
                    ReDim Preserve TaxSections(_taxSectionCount)

                    ' The flag is trimmed and upper-cased before comparison. For example, " y "
                    ' becomes "Y" and is accepted, while "No", "True" or a blank cell is not.
                    If SummarySheet.Cells(row, flagColumn).DisplayText.Trim().ToUpper() = UCase("Yes") Or SummarySheet.Cells(row, flagColumn).DisplayText.Trim().ToUpper() = UCase("Y") Or SummarySheet.Cells(row, flagColumn).DisplayText.Trim().ToUpper() = UCase("1") Then

                        ' Month, taken from column 49, is the key the sort below orders by.
                        TaxSections(_taxSectionCount).Month = SummarySheet.Cells(row, 49).DisplayText
                        ' Every entry gets the same ItemType, which is why the swap below can
                        ' leave Id untouched.
                        TaxSections(_taxSectionCount).Id = ItemType
                        TaxSections(_taxSectionCount).TypeofFileMovement = ""
                        TaxSections(_taxSectionCount).panNo = SummarySheet.Cells(row, 3).DisplayText
                        TaxSections(_taxSectionCount).vouType = SummarySheet.Cells(row, 2).DisplayText
                        TaxSections(_taxSectionCount).remark = SummarySheet.Cells(row, 53).DisplayText
                        TaxSections(_taxSectionCount).deducteeName = SummarySheet.Cells(row, 4).DisplayText
                        TaxSections(_taxSectionCount).BookYear = SummarySheet.Cells(row, 6).DisplayText
                        TaxSections(_taxSectionCount).BookMonth = SummarySheet.Cells(row, 5).DisplayText
                        TaxSections(_taxSectionCount).TotalCreditToSupp = ""
                        TaxSections(_taxSectionCount).Tds_Surcharge = ""
                        TaxSections(_taxSectionCount).Total_Tax = ""
                        TaxSections(_taxSectionCount).pay_Cr_Acc = SummarySheet.Cells(row, 7).DisplayText
                        TaxSections(_taxSectionCount).tds_onAmt = SummarySheet.Cells(row, 8).DisplayText
                        TaxSections(_taxSectionCount).sec_startDate = SummarySheet.Cells(row, 9).DisplayText
                        TaxSections(_taxSectionCount).sec_endDate = SummarySheet.Cells(row, 10).DisplayText
                        TaxSections(_taxSectionCount).DeducteePan = SummarySheet.Cells(row, 13).DisplayText
                        TaxSections(_taxSectionCount).DeducteeCategory = SummarySheet.Cells(row, 12).DisplayText
                        TaxSections(_taxSectionCount).SurType_TaxRate = ""
                        TaxSections(_taxSectionCount).Tax_BalCapGain_Int = ""
                        ' Val keeps only the leading number. For example, "2024-25" gives 2024,
                        ' and a blank or non-numeric cell gives 0, which later keeps the entry
                        ' from StoreMatchingRow.
                        TaxSections(_taxSectionCount).assessmentYear_Opt = Val(SummarySheet.Cells(row, 11).DisplayText)
                        TaxSections(_taxSectionCount).panValid_invalid = SummarySheet.Cells(row, 14).DisplayText
                        TaxSections(_taxSectionCount).approvedScheme = SummarySheet.Cells(row, 15).DisplayText
                        TaxSections(_taxSectionCount).lowerTaxCert_Sec = SummarySheet.Cells(row, 16).DisplayText
                        TaxSections(_taxSectionCount).lowerTaxCert_Rate = SummarySheet.Cells(row, 17).DisplayText
                        TaxSections(_taxSectionCount).lowerTaxCert_validFrom = SummarySheet.Cells(row, 18).DisplayText
                        TaxSections(_taxSectionCount).lowerTaxCert_validTill = SummarySheet.Cells(row, 19).DisplayText
                        TaxSections(_taxSectionCount).res_nonRes_Oth = SummarySheet.Cells(row, 20).DisplayText
                        ' Only this text field is trimmed, so surrounding spaces in the sheet do
                        ' not reach the code value.
                        TaxSections(_taxSectionCount).NRTDS_GrossingUpStatus_Code = SummarySheet.Cells(row, 21).DisplayText.Trim()
                        ' Appending "" turns a Nothing text into an empty string before Val, so a
                        ' missing value becomes 0.
                        TaxSections(_taxSectionCount).totalGrossedPayments_FCY = Val(SummarySheet.Cells(row, 23).DisplayText & "")
                        TaxSections(_taxSectionCount).totalPayOrCredToSupp_FCY = Val(SummarySheet.Cells(row, 24).DisplayText & "")
                        TaxSections(_taxSectionCount).totTdsCredited_FCY = Val(SummarySheet.Cells(row, 25).DisplayText & "")
                        TaxSections(_taxSectionCount).Nature_of_Payment_Description = SummarySheet.Cells(row, 27).DisplayText

                        If Val(TaxSections(_taxSectionCount).BookYear) = 0.0 And Val(TaxSections(_taxSectionCount).assessmentYear_Opt) = 0.0 And TaxSections(_taxSectionCount).Tax_BalCapGain_Int <> "" Then
                            TaxSections(_taxSectionCount).assessmentYear_Opt = FindNameByCode(Val(TaxSections(_taxSectionCount).Tax_BalCapGain_Int))
                        End If

                        ' The counter advances only for accepted rows, so it always points at the
                        ' next free slot.
                        _taxSectionCount += 1
                    End If
                End If
            Next

            ' Resizing to a single element drops anything ReceiptSections held beyond index 0.
            ' That element serves only as temporary storage for the swaps.
            ReDim Preserve ReceiptSections(0)
            ' This is an exchange sort over the accepted entries only. For each j, every later k
            ' whose Month value is smaller is swapped into slot j, so slot j ends up holding the
            ' smallest remaining value. Comparing with Val orders "3" before "12", and non-numeric
            ' months count as 0 and move to the front. Equal values are not swapped because the
            ' test is strictly greater.
            For j = 0 To _taxSectionCount - 1
                For k = j + 1 To _taxSectionCount - 1
                    If Val(TaxSections(j).Month) > Val(TaxSections(k).Month) Then

                        ' The entry at j is copied into the temporary element field by field,
                        ' since the three-step swap needs the original values after j is
                        ' overwritten.
                        ReceiptSections(0).Month = TaxSections(j).Month
                        ReceiptSections(0).Id = TaxSections(j).Id
                        ReceiptSections(0).TypeofFileMovement = TaxSections(j).TypeofFileMovement
                        ReceiptSections(0).panNo = TaxSections(j).panNo
                        ReceiptSections(0).vouType = TaxSections(j).vouType
                        ReceiptSections(0).remark = TaxSections(j).remark
                        ReceiptSections(0).deducteeName = TaxSections(j).deducteeName
                        ReceiptSections(0).BookYear = TaxSections(j).BookYear
                        ReceiptSections(0).BookMonth = TaxSections(j).BookMonth
                        ReceiptSections(0).TotalCreditToSupp = TaxSections(j).TotalCreditToSupp
                        ReceiptSections(0).Tds_Surcharge = TaxSections(j).Tds_Surcharge
                        ReceiptSections(0).Total_Tax = TaxSections(j).Total_Tax
                        ReceiptSections(0).pay_Cr_Acc = TaxSections(j).pay_Cr_Acc
                        ReceiptSections(0).tds_onAmt = TaxSections(j).tds_onAmt
                        ReceiptSections(0).sec_startDate = TaxSections(j).sec_startDate
                        ReceiptSections(0).sec_endDate = TaxSections(j).sec_endDate
                        ReceiptSections(0).DeducteePan = TaxSections(j).DeducteePan
                        ReceiptSections(0).DeducteeCategory = TaxSections(j).DeducteeCategory
                        ReceiptSections(0).SurType_TaxRate = TaxSections(j).SurType_TaxRate
                        ReceiptSections(0).Tax_BalCapGain_Int = TaxSections(j).Tax_BalCapGain_Int
                        ReceiptSections(0).assessmentYear_Opt = TaxSections(j).assessmentYear_Opt
                        ReceiptSections(0).panValid_invalid = TaxSections(j).panValid_invalid
                        ReceiptSections(0).approvedScheme = TaxSections(j).approvedScheme
                        ReceiptSections(0).lowerTaxCert_Sec = TaxSections(j).lowerTaxCert_Sec
                        ReceiptSections(0).lowerTaxCert_Rate = TaxSections(j).lowerTaxCert_Rate
                        ReceiptSections(0).lowerTaxCert_validFrom = TaxSections(j).lowerTaxCert_validFrom
                        ReceiptSections(0).lowerTaxCert_validTill = TaxSections(j).lowerTaxCert_validTill
                        ReceiptSections(0).res_nonRes_Oth = TaxSections(j).res_nonRes_Oth
                        ReceiptSections(0).NRTDS_GrossingUpStatus_Code = TaxSections(j).NRTDS_GrossingUpStatus_Code
                        ReceiptSections(0).totalGrossedPayments_FCY = TaxSections(j).totalGrossedPayments_FCY
                        ReceiptSections(0).totalPayOrCredToSupp_FCY = TaxSections(j).totalPayOrCredToSupp_FCY
                        ReceiptSections(0).totTdsCredited_FCY = TaxSections(j).totTdsCredited_FCY
                        ReceiptSections(0).Nature_of_Payment_Description = TaxSections(j).Nature_of_Payment_Description

                        ' Id is copied in neither direction. Every entry here holds the same
                        ' ItemType, so the result is the same as a full swap. Any field added to
                        ' the entry must be added to all three copy blocks.
                        TaxSections(j).Month = TaxSections(k).Month
                        TaxSections(j).TypeofFileMovement = TaxSections(k).TypeofFileMovement
                        TaxSections(j).panNo = TaxSections(k).panNo
                        TaxSections(j).vouType = TaxSections(k).vouType
                        TaxSections(j).remark = TaxSections(k).remark
                        TaxSections(j).deducteeName = TaxSections(k).deducteeName
                        TaxSections(j).BookYear = TaxSections(k).BookYear
                        TaxSections(j).BookMonth = TaxSections(k).BookMonth
                        TaxSections(j).TotalCreditToSupp = TaxSections(k).TotalCreditToSupp
                        TaxSections(j).Tds_Surcharge = TaxSections(k).Tds_Surcharge
                        TaxSections(j).Total_Tax = TaxSections(k).Total_Tax
                        TaxSections(j).pay_Cr_Acc = TaxSections(k).pay_Cr_Acc
                        TaxSections(j).tds_onAmt = TaxSections(k).tds_onAmt
                        TaxSections(j).sec_startDate = TaxSections(k).sec_startDate
                        TaxSections(j).sec_endDate = TaxSections(k).sec_endDate
                        TaxSections(j).DeducteePan = TaxSections(k).DeducteePan
                        TaxSections(j).DeducteeCategory = TaxSections(k).DeducteeCategory
                        TaxSections(j).SurType_TaxRate = TaxSections(k).SurType_TaxRate
                        TaxSections(j).Tax_BalCapGain_Int = TaxSections(k).Tax_BalCapGain_Int
                        TaxSections(j).assessmentYear_Opt = TaxSections(k).assessmentYear_Opt
                        TaxSections(j).panValid_invalid = TaxSections(k).panValid_invalid
                        TaxSections(j).approvedScheme = TaxSections(k).approvedScheme
                        TaxSections(j).lowerTaxCert_Sec = TaxSections(k).lowerTaxCert_Sec
                        TaxSections(j).lowerTaxCert_Rate = TaxSections(k).lowerTaxCert_Rate
                        TaxSections(j).lowerTaxCert_validFrom = TaxSections(k).lowerTaxCert_validFrom
                        TaxSections(j).lowerTaxCert_validTill = TaxSections(k).lowerTaxCert_validTill
                        TaxSections(j).res_nonRes_Oth = TaxSections(k).res_nonRes_Oth
                        TaxSections(j).NRTDS_GrossingUpStatus_Code = TaxSections(k).NRTDS_GrossingUpStatus_Code
                        TaxSections(j).totalGrossedPayments_FCY = TaxSections(k).totalGrossedPayments_FCY
                        TaxSections(j).totalPayOrCredToSupp_FCY = TaxSections(k).totalPayOrCredToSupp_FCY
                        TaxSections(j).totTdsCredited_FCY = TaxSections(k).totTdsCredited_FCY
                        TaxSections(j).Nature_of_Payment_Description = TaxSections(k).Nature_of_Payment_Description

                        ' Writing the saved values into k completes the swap.
                        TaxSections(k).Month = ReceiptSections(0).Month
                        TaxSections(k).TypeofFileMovement = ReceiptSections(0).TypeofFileMovement
                        TaxSections(k).panNo = ReceiptSections(0).panNo
                        TaxSections(k).vouType = ReceiptSections(0).vouType
                        TaxSections(k).remark = ReceiptSections(0).remark
                        TaxSections(k).deducteeName = ReceiptSections(0).deducteeName
                        TaxSections(k).BookYear = ReceiptSections(0).BookYear
                        TaxSections(k).BookMonth = ReceiptSections(0).BookMonth
                        TaxSections(k).TotalCreditToSupp = ReceiptSections(0).TotalCreditToSupp
                        TaxSections(k).Tds_Surcharge = ReceiptSections(0).Tds_Surcharge
                        TaxSections(k).Total_Tax = ReceiptSections(0).Total_Tax
                        TaxSections(k).pay_Cr_Acc = ReceiptSections(0).pay_Cr_Acc
                        TaxSections(k).tds_onAmt = ReceiptSections(0).tds_onAmt
                        TaxSections(k).sec_startDate = ReceiptSections(0).sec_startDate
                        TaxSections(k).sec_endDate = ReceiptSections(0).sec_endDate
                        TaxSections(k).DeducteePan = ReceiptSections(0).DeducteePan
                        TaxSections(k).DeducteeCategory = ReceiptSections(0).DeducteeCategory
                        TaxSections(k).SurType_TaxRate = ReceiptSections(0).SurType_TaxRate
                        TaxSections(k).Tax_BalCapGain_Int = ReceiptSections(0).Tax_BalCapGain_Int
                        TaxSections(k).assessmentYear_Opt = ReceiptSections(0).assessmentYear_Opt
                        TaxSections(k).panValid_invalid = ReceiptSections(0).panValid_invalid
                        TaxSections(k).approvedScheme = ReceiptSections(0).approvedScheme
                        TaxSections(k).lowerTaxCert_Sec = ReceiptSections(0).lowerTaxCert_Sec
                        TaxSections(k).lowerTaxCert_Rate = ReceiptSections(0).lowerTaxCert_Rate
                        TaxSections(k).lowerTaxCert_validFrom = ReceiptSections(0).lowerTaxCert_validFrom
                        TaxSections(k).lowerTaxCert_validTill = ReceiptSections(0).lowerTaxCert_validTill
                        TaxSections(k).res_nonRes_Oth = ReceiptSections(0).res_nonRes_Oth
                        TaxSections(k).NRTDS_GrossingUpStatus_Code = ReceiptSections(0).NRTDS_GrossingUpStatus_Code
                        TaxSections(k).totalGrossedPayments_FCY = ReceiptSections(0).totalGrossedPayments_FCY
                        TaxSections(k).totalPayOrCredToSupp_FCY = ReceiptSections(0).totalPayOrCredToSupp_FCY
                        TaxSections(k).totTdsCredited_FCY = ReceiptSections(0).totTdsCredited_FCY
                        TaxSections(k).Nature_of_Payment_Description = ReceiptSections(0).Nature_of_Payment_Description

                    End If

                Next
            Next

            ' The second pass re-reads the same rows and appends the No rows after the sorted
            ' block, unsorted and in sheet order. A row whose flag is neither Yes/Y/1 nor No ends
            ' up in neither group.
            For row = 2 To active_range.BottomRowIndex

                If SummarySheet.Cells(row, 0).DisplayText = "" Then
                    Exit For
                Else
                    ' As in the first pass, growing before the flag test leaves the array length
                    ' at _taxSectionCount or one more.
                    ReDim Preserve TaxSections(_taxSectionCount)

                    ' Only the exact word No passes here after trimming and upper-casing. "N" or
                    ' "0" does not, so those rows are left out.
                    If SummarySheet.Cells(row, flagColumn).DisplayText.Trim().ToUpper() = UCase("No") Then

                        ' This field mapping repeats the first pass column for column, so a change
                        ' to a column must be made in both places.
                        TaxSections(_taxSectionCount).Month = SummarySheet.Cells(row, 49).DisplayText
                        TaxSections(_taxSectionCount).Id = ItemType
                        TaxSections(_taxSectionCount).TypeofFileMovement = ""
                        TaxSections(_taxSectionCount).panNo = SummarySheet.Cells(row, 3).DisplayText
                        TaxSections(_taxSectionCount).vouType = SummarySheet.Cells(row, 2).DisplayText
                        TaxSections(_taxSectionCount).remark = SummarySheet.Cells(row, 53).DisplayText
                        TaxSections(_taxSectionCount).deducteeName = SummarySheet.Cells(row, 4).DisplayText
                        TaxSections(_taxSectionCount).BookYear = SummarySheet.Cells(row, 6).DisplayText
                        TaxSections(_taxSectionCount).BookMonth = SummarySheet.Cells(row, 5).DisplayText
                        TaxSections(_taxSectionCount).TotalCreditToSupp = ""
                        TaxSections(_taxSectionCount).Tds_Surcharge = ""
                        TaxSections(_taxSectionCount).Total_Tax = ""
                        TaxSections(_taxSectionCount).pay_Cr_Acc = SummarySheet.Cells(row, 7).DisplayText
                        TaxSections(_taxSectionCount).tds_onAmt = SummarySheet.Cells(row, 8).DisplayText
                        TaxSections(_taxSectionCount).sec_startDate = SummarySheet.Cells(row, 9).DisplayText
                        TaxSections(_taxSectionCount).sec_endDate = SummarySheet.Cells(row, 10).DisplayText
                        TaxSections(_taxSectionCount).DeducteePan = SummarySheet.Cells(row, 13).DisplayText
                        TaxSections(_taxSectionCount).DeducteeCategory = SummarySheet.Cells(row, 12).DisplayText
                        TaxSections(_taxSectionCount).SurType_TaxRate = ""
                        TaxSections(_taxSectionCount).Tax_BalCapGain_Int = ""
                        TaxSections(_taxSectionCount).assessmentYear_Opt = Val(SummarySheet.Cells(row, 11).DisplayText)
                        TaxSections(_taxSectionCount).panValid_invalid = SummarySheet.Cells(row, 14).DisplayText
                        TaxSections(_taxSectionCount).approvedScheme = SummarySheet.Cells(row, 15).DisplayText
                        TaxSections(_taxSectionCount).lowerTaxCert_Sec = SummarySheet.Cells(row, 16).DisplayText
                        TaxSections(_taxSectionCount).lowerTaxCert_Rate = SummarySheet.Cells(row, 17).DisplayText
                        TaxSections(_taxSectionCount).lowerTaxCert_validFrom = SummarySheet.Cells(row, 18).DisplayText
                        TaxSections(_taxSectionCount).lowerTaxCert_validTill = SummarySheet.Cells(row, 19).DisplayText
                        TaxSections(_taxSectionCount).res_nonRes_Oth = SummarySheet.Cells(row, 20).DisplayText
                        TaxSections(_taxSectionCount).NRTDS_GrossingUpStatus_Code = SummarySheet.Cells(row, 21).DisplayText.Trim()
                        TaxSections(_taxSectionCount).totalGrossedPayments_FCY = Val(SummarySheet.Cells(row, 23).DisplayText & "")
                        TaxSections(_taxSectionCount).totalPayOrCredToSupp_FCY = Val(SummarySheet.Cells(row, 24).DisplayText & "")
                        TaxSections(_taxSectionCount).totTdsCredited_FCY = Val(SummarySheet.Cells(row, 25).DisplayText & "")
                        TaxSections(_taxSectionCount).Nature_of_Payment_Description = SummarySheet.Cells(row, 27).DisplayText
                        ' The count continues from the first group, so the No entries start right
                        ' after the sorted block.
                        _taxSectionCount += 1
                    End If
                End If
            Next

            ' With no entries there is nothing to match, and the BatchItems lookup is skipped.
            If _taxSectionCount > 0 Then
                For row = 0 To _taxSectionCount - 1
                    ' found is reset for every entry. Otherwise one match would suppress storing
                    ' for all later entries.
                    found = False
                    ' When IsSingleRowSet() returns true the search is skipped and found stays
                    ' False, so every positive value is stored, even one already present in
                    ' BatchItems.
                    If Not IsSingleRowSet() Then
                        ' For a zero-length BatchItems, UBound returns -1 and the search does not
                        ' run, so every positive value counts as not found.
                        For idx = 0 To UBound(BatchItems)
                            ' The entry's assessmentYear_Opt is compared with each batch item's
                            ' Month. For example, 2024 already present means the entry is not
                            ' stored again.
                            If BatchItems(idx).Month = TaxSections(row).assessmentYear_Opt Then
                                found = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not found Then
                        ' Entries whose column 11 value was blank or non-numeric hold 0 and are
                        ' never stored.
                        If Val(TaxSections(row).assessmentYear_Opt) > 0 Then
                            ' The value is passed as a Double, the same numeric form Val produced
                            ' when it was read.
                            StoreMatchingRow(CDbl(TaxSections(row).assessmentYear_Opt))
                        End If
                    End If
                Next
            End If

            ' This check runs after the storing loop. LoadLastRecord is called only when
            ' BatchItems is still empty although at least one entry was read.
            If BatchItems.Length = 0 And _taxSectionCount > 0 Then
                LoadLastRecord()
            ElseIf BatchItems.Length = 1 And _taxSectionCount > 0 Then
            End If

        Catch ex As Exception
            ' Any exception ends the import here and is logged with the form name and a fixed
            ' code. TaxSections and _taxSectionCount keep whatever had been filled or sorted by
            ' then.
            WriteLog(ex, Me.Name, "82521")
        End Try

    End Sub

End Class
