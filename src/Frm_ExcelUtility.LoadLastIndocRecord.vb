' Finds the last completed record group on a report worksheet and copies the first spreadsheet row
' of that group into the shared AppStartup.BatchItems array. A first pass scans down from the
' fourth row to the first terminator row and takes the group number from the row above it, or from
' two rows above. It stores that number in AppStartup.ErrorCount. A second pass, run only when
' that number is non-zero, finds the first row whose first column carries it and maps that row's
' cells into a batch item.
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' On return, AppStartup.ReportSheet points at the report worksheet, and _recordIndex is 1 if a
    ''' row was copied, otherwise 0.
    ''' </summary>
    Private Sub LoadLastIndocRecord()

        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets.Item(StringDecoder.ReadString(29510))
        Dim workbookRange5 As DevExpress.Spreadsheet.Range = AppStartup.ReportSheet.GetDataRange()
        ' Resetting the index makes any copied row land in BatchItems slot 0.
        _recordIndex = 0
        Dim iRowCount As Double = 3
        ' Cells are zero-based, so the loop runs one row past the last used row. That extra row is
        ' blank, which guarantees the terminator test can fire even when the data fills the range.
        Dim iDOCIND As Double = workbookRange5.BottomRowIndex + 1
        For iRowCount = 3 To iDOCIND Step 1
            ' A row ends the data when its first column is blank or its second column holds the
            ' marker text.
            If Trim(AppStartup.ReportSheet.Cells(iRowCount, 0).DisplayText) = "" Or Trim(AppStartup.ReportSheet.Cells(iRowCount, 1).DisplayText) = StringDecoder.ReadString(51556) Then
                ' Example: if the terminator is row 10 and row 9's column 31 matches, the group
                ' number comes from row 9. Otherwise it comes from row 8.
                If Trim(AppStartup.ReportSheet.Cells((iRowCount - 1), 31).DisplayText) = StringDecoder.ReadString(29800) Then
                    ' If no terminator row is ever reached, ErrorCount keeps whatever value it
                    ' held before this call.
                    AppStartup.ErrorCount = Val(AppStartup.ReportSheet.Cells((iRowCount) - 1, 0).DisplayText)
                    Exit For
                Else
                    AppStartup.ErrorCount = Val(AppStartup.ReportSheet.Cells((iRowCount) - 2, 0).DisplayText)
                    Exit For
                End If
            End If
        Next
        ' Val of a blank or non-numeric cell gives 0, which skips the copy step entirely.
        If AppStartup.ErrorCount <> 0 Then
            Dim iIndocMaxCount As Double = workbookRange5.BottomRowIndex
            Dim iIndocCount As Double = 3
            For iIndocCount = 3 To iIndocMaxCount
                ' A blank second column stops the search before any further resize.
                If AppStartup.ReportSheet.Cells(iIndocCount, 1).DisplayText = "" Then
                    Exit For
                End If
                ' _recordIndex stays 0 until a match is found, so this keeps BatchItems at exactly
                ' one element and preserves its contents.
                ReDim Preserve AppStartup.BatchItems(_recordIndex)
                ' Val normalises the cell text, so "7" and "7.0" both match a group number of 7.
                If Val(AppStartup.ReportSheet.Cells(iIndocCount, 0).DisplayText) = AppStartup.ErrorCount Then
                    With AppStartup.BatchItems(_recordIndex)
                        ' Round-tripping through Val stores the number without the cell's
                        ' formatting.
                        .Indoc_Index_number = CStr(Val(AppStartup.ReportSheet.Cells(iIndocCount, 0).DisplayText))
                        .Document_Type_code = AppStartup.ReportSheet.Cells(iIndocCount, 25).DisplayText
                        .Line = AppStartup.ReportSheet.Cells(iIndocCount, 2).DisplayText
                        .Section = AppStartup.ReportSheet.Cells(iIndocCount, 3).DisplayText
                        .Page = AppStartup.ReportSheet.Cells(iIndocCount, 4).DisplayText
                        .Column = AppStartup.ReportSheet.Cells(iIndocCount, 5).DisplayText
                        .Original_Code = AppStartup.ReportSheet.Cells(iIndocCount, 6).DisplayText
                        .Duty_Credit_Indicator = AppStartup.ReportSheet.Cells(iIndocCount, 7).DisplayText
                        .Payment_Method_Code = AppStartup.ReportSheet.Cells(iIndocCount, 8).DisplayText
                        .PMC_Report_table = AppStartup.ReportSheet.Cells(iIndocCount, 9).DisplayText
                        .SAD_Box_5 = AppStartup.ReportSheet.Cells(iIndocCount, 10).DisplayText
                        .SAD_Box_44 = AppStartup.ReportSheet.Cells(iIndocCount, 11).DisplayText
                        .MVT_Field = AppStartup.ReportSheet.Cells(iIndocCount, 12).DisplayText
                        .Measurement_Unit_Code_Additional_Unit = AppStartup.ReportSheet.Cells(iIndocCount, 13).DisplayText
                        .SAD_Box_31_Unit = AppStartup.ReportSheet.Cells(iIndocCount, 14).DisplayText
                        .Valuation_Indicator = AppStartup.ReportSheet.Cells(iIndocCount, 15).DisplayText
                        .End_Use = AppStartup.ReportSheet.Cells(iIndocCount, 16).DisplayText
                        .End_Use_Item = AppStartup.ReportSheet.Cells(iIndocCount, 17).DisplayText
                        .End_Use_Percentage = AppStartup.ReportSheet.Cells(iIndocCount, 18).DisplayText
                        .Valuation_Upshift = AppStartup.ReportSheet.Cells(iIndocCount, 19).DisplayText
                        .Special_Indicator = AppStartup.ReportSheet.Cells(iIndocCount, 20).DisplayText
                        ' These two fields, and Duty_Credit_Amount below, take fixed text rather
                        ' than cell values.
                        .Reserved = StringDecoder.ReadString(1013)
                        .Value_Information_Index_Number = StringDecoder.ReadString(1013)
                        .SAD_Box_43 = AppStartup.ReportSheet.Cells(iIndocCount, 23).DisplayText
                        .Commodity_Code = AppStartup.ReportSheet.Cells(iIndocCount, 24).DisplayText
                        .Document_Type_code = AppStartup.ReportSheet.Cells(iIndocCount, 25).DisplayText
                        ' Quantity and the two amount fields are parsed with Val, so empty cells
                        ' become 0.
                        .Quantity = Val(AppStartup.ReportSheet.Cells(iIndocCount, 26).DisplayText)
                        .MVT = AppStartup.ReportSheet.Cells(iIndocCount, 27).DisplayText
                        .Net_Mass = AppStartup.ReportSheet.Cells(iIndocCount, 28).DisplayText
                        .Diverse_Coefficient = AppStartup.ReportSheet.Cells(iIndocCount, 29).DisplayText
                        .Duty_Credit_Amount = StringDecoder.ReadString(82885)
                        .SAD_Box_43_Duty_Tax_Measure = Val(AppStartup.ReportSheet.Cells(iIndocCount, 49).DisplayText)

                        .Amount_Paid_Paid_Adjustment = Val(AppStartup.ReportSheet.Cells(iIndocCount, 46).DisplayText)
                        .SAD_Box_47_Duty_Tax_Base_Amt = AppStartup.ReportSheet.Cells(iIndocCount, 47).DisplayText
                        .VAT_Measure = AppStartup.ReportSheet.Cells(iIndocCount, 21).DisplayText
                        .Overleaf_Document = AppStartup.ReportSheet.Cells(iIndocCount, 22).DisplayText
                    End With

                    ' Only the first row of the matching group is copied before the method
                    ' returns.
                    _recordIndex += 1
                    Exit Sub
                End If
            Next

        End If


    End Sub

End Class
