' Looks up the first data row on one named worksheet whose first cell holds a number equal to
' ArcNo, and copies that row's cells into the next free slot of the shared BatchItems array. Rows
' are scanned from index 3 to the bottom of the sheet's data range, and the scan stops at the
' first row with a blank first cell. At most one item is added per call, after which _recordIndex
' moves on, so repeated calls with different numbers build up the batch in call order. Amount,
' detail and party-name columns depend on DownloadUrl, and Balance is raised to at least
' MinimumAmount.
Imports Activation
Imports Activation.AppStartup
Imports Activation.StringDecoder

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Sub ImportMatchingRow(ByVal ArcNo As Double)
        ' ReportSheet is a shared field and is reassigned to the same named sheet on every call.
        ReportSheet = SpreadsheetControl1.Document.Worksheets(ReadString(29510))
        ' The data range's bottom row sets the upper limit of the scan.
        Dim rg As DevExpress.Spreadsheet.Range = ReportSheet.GetDataRange()
        Try
            With ReportSheet
                Dim r As Double
                ' Cells are addressed by zero-based index, so rows 0 to 2 are never read.
                For r = 3 To rg.BottomRowIndex
                    ' A blank first cell ends the scan even if rows with data follow it.
                    If .Cells(r, 0).DisplayText = "" Then
                        Exit For
                    End If
                    ' The array is resized before the match test, so after a call with no match it
                    ' still holds _recordIndex + 1 entries, and the next call fills that unused
                    ' last slot.
                    ReDim Preserve BatchItems(_recordIndex)

                    ' IsNumeric keeps CDbl from failing on text. The match is numeric, so a cell
                    ' showing "12.0" matches an ArcNo of 12.
                    If IsNumeric(.Cells(r, 0).DisplayText) AndAlso CDbl(.Cells(r, 0).DisplayText) = ArcNo Then
                        '--AD_aay_NO--------------
                        BatchItems(_recordIndex).SerialNo = Val(.Cells(r, 0).DisplayText)

                        '--aay_NAME----------------
                        BatchItems(_recordIndex).PartyName = (.Cells(r, 1).DisplayText)

                        '--PERMANENT_ACC_NO----------------
                        BatchItems(_recordIndex).PanNo = (.Cells(r, 2).DisplayText)

                        '--FATHER_NAME----------------
                        BatchItems(_recordIndex).FatherName = (.Cells(r, 3).DisplayText)

                        '--Addr1----------------
                        BatchItems(_recordIndex).Address1 = (.Cells(r, 4).DisplayText)

                        '--Addr2----------------
                        BatchItems(_recordIndex).Address2 = (.Cells(r, 5).DisplayText)

                        '--Addr3----------------
                        BatchItems(_recordIndex).Address3 = (.Cells(r, 6).DisplayText)

                        BatchItems(_recordIndex).Address4 = (.Cells(r, 7).DisplayText)

                        BatchItems(_recordIndex).Address5 = (.Cells(r, 8).DisplayText)

                        BatchItems(_recordIndex).City = (.Cells(r, 9).DisplayText)

                        BatchItems(_recordIndex).StateName = (.Cells(r, 10).DisplayText)

                        '--PIN_CODE----------------
                        BatchItems(_recordIndex).PinCode = (.Cells(r, 11).DisplayText)

                        BatchItems(_recordIndex).Column12Text = (.Cells(r, 12).DisplayText)

                        '--CATEGORY----------------
                        BatchItems(_recordIndex).Category = (.Cells(r, 13).DisplayText)

                        BatchItems(_recordIndex).Column14Text = (.Cells(r, 14).DisplayText)

                        BatchItems(_recordIndex).Column15Text = (.Cells(r, 15).DisplayText)

                        BatchItems(_recordIndex).Column16Text = (.Cells(r, 16).DisplayText)

                        BatchItems(_recordIndex).Column17Text = (.Cells(r, 17).DisplayText)

                        '--Nationality----------------
                        BatchItems(_recordIndex).Nationality = (.Cells(r, 18).DisplayText)

                        BatchItems(_recordIndex).Column19Text = (.Cells(r, 19).DisplayText)

                        BatchItems(_recordIndex).Column20Text = (.Cells(r, 20).DisplayText)

                        ' Both flag fields get the same fixed string rather than a cell value, and
                        ' columns 21 and 22 are read further down.
                        BatchItems(_recordIndex).FlagText1 = ReadString(1013)

                        BatchItems(_recordIndex).FlagText2 = ReadString(1013)

                        BatchItems(_recordIndex).Column23Text = (.Cells(r, 23).DisplayText)

                        BatchItems(_recordIndex).Column24Text = (.Cells(r, 24).DisplayText)

                        ' When DownloadUrl equals this string, column 25 replaces the PartyName
                        ' taken from column 1, and Amount and Detail1 to Detail3 each move one
                        ' column to the right (26 to 29 instead of 25 to 28).
                        If DownloadUrl = ReadString(29148) Then
                            BatchItems(_recordIndex).PartyName = (.Cells(r, 25).DisplayText)
                            BatchItems(_recordIndex).Amount = Val((.Cells(r, 26).DisplayText))
                            BatchItems(_recordIndex).Detail1 = (.Cells(r, 27).DisplayText)
                            BatchItems(_recordIndex).Detail2 = (.Cells(r, 28).DisplayText)
                            BatchItems(_recordIndex).Detail3 = (.Cells(r, 29).DisplayText)
                        Else
                            BatchItems(_recordIndex).Amount = Val((.Cells(r, 25).DisplayText))
                            BatchItems(_recordIndex).Detail1 = (.Cells(r, 26).DisplayText)
                            BatchItems(_recordIndex).Detail2 = (.Cells(r, 27).DisplayText)
                            BatchItems(_recordIndex).Detail3 = (.Cells(r, 28).DisplayText)
                        End If

                        BatchItems(_recordIndex).FixedText = ReadString(28448)

                        BatchItems(_recordIndex).Column49Value = (.Cells(r, 49).DisplayText)

                        '----------------balance
                        BatchItems(_recordIndex).Balance = Val((.Cells(r, 46).DisplayText))
                        ' Val returns 0 for a blank cell, so a blank or low balance becomes
                        ' MinimumAmount. For example, 40 with a minimum of 100 is stored as 100.
                        If BatchItems(_recordIndex).Balance < MinimumAmount Then
                            BatchItems(_recordIndex).Balance = MinimumAmount
                        End If

                        '--------------way for payment
                        BatchItems(_recordIndex).PaymentMode = (.Cells(r, 47).DisplayText)

                        '--------------date
                        BatchItems(_recordIndex).ChallanDate = (.Cells(r, 21).DisplayText)

                        '--------------challan
                        BatchItems(_recordIndex).ChallanNo = (.Cells(r, 22).DisplayText)

                        ' Leaving right after the first match means later rows with the same
                        ' number are never imported.
                        _recordIndex = _recordIndex + 1
                        Exit Sub
                    End If
                Next
            End With
        Catch ex As Exception
        End Try

    End Sub

End Class
