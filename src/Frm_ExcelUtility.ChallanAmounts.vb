' Helper routines that total or check amounts read from spreadsheet rows, keyed by a section code
' in column 18 or a challan serial in column 18. The summing functions walk rows from a fixed
' start row and stop at the first row whose column 1 is blank, adding a chosen column when column
' 18 matches the key. The checks compare a cell against other amount columns and, for
' HighlightOverflowCell, paint the offending cell red and add an error list entry.
' ComputeTotalAmount reads the shared excelSheet1 field without assigning it, so it relies on an
' earlier assignment such as the one SumMatchingAmounts makes.
Imports System.Data.SqlClient
Imports DevExpress.Office
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports EL
Imports ExcelTestVB.Frm_ExcelUtility.frm_RevisionUserControl.UserControlDefaultLookAndFeel1
Imports DevExpress.XtraEditors
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when column 8 minus (column 21 plus column Colindex1) is below zero, e.g. 1000
    ''' - (400 + 700) = -100 gives True. Val reads only the leading number of the display text, so
    ''' "1,000" reads as 1 and non-numeric text reads as 0.
    ''' </summary>
    Private Function IsBalanceNegative(ByVal RowIndex1 As Double, ByVal Colindex1 As Double) As Boolean
        Dim amntdB, amntCR As Double
        amntdB = Val(ReportSheet.Cells(RowIndex1, 32).DisplayText.ToString)
        amntCR = Val(ReportSheet.Cells(RowIndex1, 8).DisplayText.ToString)

        Dim result As Double
        If amntCR >= Val(ReportSheet.Cells(RowIndex1, 21).DisplayText.ToString) + Val(ReportSheet.Cells(RowIndex1, Colindex1).DisplayText.ToString) Then

            result = Val(ReportSheet.Cells(RowIndex1, 8).DisplayText.ToString) - (Val(ReportSheet.Cells(RowIndex1, 21).DisplayText.ToString) + Val(ReportSheet.Cells(RowIndex1, Colindex1).DisplayText.ToString))
        Else
            result = Val(ReportSheet.Cells(RowIndex1, 8).DisplayText.ToString) - (Val(ReportSheet.Cells(RowIndex1, 21).DisplayText.ToString) + Val(ReportSheet.Cells(RowIndex1, Colindex1).DisplayText.ToString))
        End If

        Dim isNegative As Boolean
        If result < 0 Then
            isNegative = True
        Else
            isNegative = False
        End If
        IsBalanceNegative = isNegative

    End Function

    Private Function SumMatchingAmounts(ByVal sectioncode As Integer, ByVal excelSheet As Object, Optional ByVal staxCount As Double = 0) As Double
        ' Fetches the sheet named by sheetMain late-bound through CallByName and stores it in
        ' excelSheet1 for later use by ComputeTotalAmount.
        excelSheet1 = CallByName(excelSheet, StringDecoder.ReadString(35862), CallType.Get, sheetMain)
        Dim TempTDS20 As Double

        ' Scans from row 3 up to ExcelRowLmt35. A trimmed column 18 of "194" matches a sectioncode
        ' of 194.
        For totalPanRowSearchCount = 3 To ExcelRowLmt35

            Dim totalPanRowSearchCountStatusColCellValue = excelSheet1.Cells(totalPanRowSearchCount, 1)
            Select Case (UCase(Trim(totalPanRowSearchCountStatusColCellValue)))
                Case ""
                    Exit For

            End Select


            Dim totalPanRowSearchCountStatusColCellValue1 = excelSheet1.Cells(totalPanRowSearchCount, 18)
            Select Case (UCase(Trim(totalPanRowSearchCountStatusColCellValue1)))
                Case CStr(sectioncode)
                    TempTDS20 = TempTDS20 + Val(excelSheet1.Cells(totalPanRowSearchCount, staxCount))

            End Select

        Next

        SumMatchingAmounts = TempTDS20

    End Function

    ''' <summary>
    ''' PanColIndex stays 0 when DownloadUrl matches none of the cases.
    ''' </summary>
    Private Function ComputeTotalAmount(ByVal sectioncode As Integer, ByVal excelSheet As Object, Optional ByVal ColIndex As Double = 0) As Double
        Dim PanColIndex As Integer
        Select Case DownloadUrl
            Case ClmValue35
                PanColIndex = 21
            Case StringDecoder.ReadString(29164)
                PanColIndex = 27
            Case StringDecoder.ReadString(29157)
                PanColIndex = 27
            Case StringDecoder.ReadString(29148)
                PanColIndex = 28
        End Select

        Dim TempTDS20 As Double

        SourceWorkbook = SpreadsheetControl1.Document
        SummarySheet = SourceWorkbook.Worksheets(sheetMain)
        ' The loop bound comes from ReportSheet's data range but the cells are read from
        ' excelSheet1.
        For totalPanRowSearchCount As Double = 2 To ReportSheet.GetDataRange.BottomRowIndex
            Dim totalPanRowSearchCountStatusColCellValue = excelSheet1.Cells(totalPanRowSearchCount, 1)
            Select Case (UCase(Trim(totalPanRowSearchCountStatusColCellValue)))
                Case ""
                    Exit For

            End Select

            Dim totalPanRowSearchCountStatusColCellValue1 = excelSheet1.Cells(totalPanRowSearchCount, 18)
            ' Rows whose PanColIndex cell reads "XXXXXXXXXX" (case-insensitive) are left out of
            ' the total.
            If UCase(Trim(totalPanRowSearchCountStatusColCellValue1)) = CStr(sectioncode) And UCase(Trim(excelSheet1.Cells(totalPanRowSearchCount, PanColIndex).Value)) <> "XXXXXXXXXX" Then
                TempTDS20 = TempTDS20 + Val(excelSheet1.Cells(totalPanRowSearchCount, ColIndex))
            End If

        Next
        ' Format rounds to two decimals and the string converts back to Double, so 1234.567
        ' returns 1234.57.
        ComputeTotalAmount = Format(TempTDS20, "#####################0.00")

    End Function


    ''' <summary>
    ''' Stops at the first row from 2 to ReportSheet's last data row where column 21 is XPA or XPR,
    ''' ignoring case, and column 18 equals filterText numerically.
    ''' </summary>
    Private Function ContainsChallanSerial(ByVal filterText As Integer) As Boolean
        SourceWorkbook = SpreadsheetControl1.Document
        SummarySheet = SourceWorkbook.Worksheets(sheetMain)
        Dim lastRow As Integer = ReportSheet.GetDataRange.BottomRowIndex
        Dim isFound As Boolean
        Dim column21Text = ""
        Dim i = 2
        For i = 2 To lastRow
            column21Text = SummarySheet.Cells(i, 21).DisplayText.ToString
            If UCase(Trim(column21Text)) = "XPA" Or UCase(Trim(column21Text)) = "XPR" Then
                If Val(SummarySheet.Cells(i, 18).Value.ToString) = Val(filterText) Then
                    isFound = True
                    Exit For
                End If
            End If

        Next
        ContainsChallanSerial = isFound
    End Function

    ''' <summary>
    ''' Uses column 7 as the limit when DownloadUrl equals ClmValue35, otherwise column 8. The row
    ''' is passed to the error list as RowInd + 1. Any exception is swallowed, so the caller's loop
    ''' continues.
    ''' </summary>
    Private Sub HighlightOverflowCell(ByVal RowInd As Double, ByVal stxcount As Double)
        Try

            If DownloadUrl = ClmValue35 Then
                If Val(ReportSheet.Cells(RowInd, stxcount).Value.ToString) > Val(ReportSheet.Cells(RowInd, 7).Value.ToString) Then
                    ReportSheet.Cells(RowInd, stxcount).FillColor = Color.Red
                    AddErrorListItem(c_Sheet21337, RowInd + 1, ReportSheet.Cells(RowInd, stxcount).Value.ToString, c_txtIntCredThanDeducted, ReportSheet.Cells(RowInd, stxcount).GetReferenceA1.ToString, c_colIndexcellColor)
                End If
            Else
                If Val(ReportSheet.Cells(RowInd, stxcount).Value.ToString) > Val(ReportSheet.Cells(RowInd, 8).Value.ToString) Then
                    ReportSheet.Cells(RowInd, stxcount).FillColor = Color.Red
                    AddErrorListItem(c_Sheet21337, RowInd + 1, ReportSheet.Cells(RowInd, stxcount).Value.ToString, c_txtIntCredThanDeducted, ReportSheet.Cells(RowInd, stxcount).GetReferenceA1.ToString, c_colIndexcellColor)

                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Counts rows from 3 to two rows above the data range's bottom whose column 18 equals
    ''' ChallanSerialNo, e.g. three matching rows return 3. The count starts from the function's
    ''' default of 0. The scan ends early at a blank column 1 or at the c_ExcelReCreditFound text.
    ''' On Error Resume Next makes a failing statement fall through to the next one.
    ''' </summary>
    Public Function getDeducteeRecord(ByVal ChallanSerialNo As Double) As Double

        On Error Resume Next

        Dim workbook As IWorkbook = SpreadsheetControl1.Document
        SummarySheet = workbook.Worksheets(sheetMain)
        Dim mainSheet As Worksheet = SummarySheet

        Dim cellRange As Range = mainSheet.GetDataRange()

        Dim column1Text = ""
        Dim BottomIndex As Integer = cellRange.BottomRowIndex - 2

        For r As Double = 3 To BottomIndex

            column1Text = UCase(Trim(SummarySheet.Cells(r, 1).Value.ToString))
            If UCase(Trim(column1Text)) = "" Or UCase(Trim(column1Text)) = UCase(c_ExcelReCreditFound) Then
                Exit For
            End If

            If Val(UCase(Trim(SummarySheet.Cells(r, 18).Value.ToString))) = Val(ChallanSerialNo) Then
                getDeducteeRecord = getDeducteeRecord + 1
            End If

        Next

    End Function

    ''' <summary>
    ''' Adds ActualHeadReconAmt from only the first ChallanEntries element whose ActualHeadReconV
    ''' equals c_colIndexcellColor. With an input of 5000 and a matching amount of 250, the result
    ''' is 5250. Without a match, the input is returned unchanged.
    ''' </summary>
    Private Function GetChallanAmount(ByVal DeductorAmountRecC_1 As Double) As Double
        Dim result = DeductorAmountRecC_1
        Dim j = 0

        For j = 0 To UBound(ChallanEntries)
            If ChallanEntries(j).ActualHeadReconV = c_colIndexcellColor Then
                result = DeductorAmountRecC_1 + ChallanEntries(j).ActualHeadReconAmt
                Exit For
            Else
                result = DeductorAmountRecC_1
            End If
        Next
        GetChallanAmount = result

    End Function

End Class
