' Copies the form's collected error records into a report worksheet of the spreadsheet control's
' document, one row per record starting at row index 3. Each record's text fields go in as text
' and its amount fields as numbers. A download-mode check chooses between two column layouts for
' the trailing columns. A rule value on each record picks a status label and fill color, and one
' rule also paints the record's first 23 columns red. After the rows, the record count is written
' to a fixed cell.
Option Strict Off
Option Explicit On
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Utils
Imports DevExpress.Data
Imports DevExpress.Utils
Imports TDSReviseExcel.DataSetTableAdapters
Imports System.Security.Cryptography.X509Certificates
Imports DevExpress.XtraSpreadsheet
Partial Public Class Frm_ExcelUtility
    Inherits Form

#Region " Traces4 "
    ''' <summary>
    ''' Reads _errorRecords up to _recordIndex and writes into the worksheet held in
    ''' AppHelper.ExcelWorkbook, so both fields must already be filled when this runs.
    ''' </summary>
    Private Sub WriteRecordsToWorksheet()
        Dim intj As Double
        Dim i As Double
        Dim icellcolumn As Integer

        ' Row indexes are zero-based, so the first record lands on the fourth sheet row and the
        ' rows above it are left as they are.
        intj = 3

        ' Stores the control's document in shared state, so other code reading SourceWorkbook
        ' works on the same workbook this method fills.
        AppHelper.ExcelWorkbook.SourceWorkbook = SpreadsheetControl1.Document
        AppHelper.ExcelWorkbook.ReportSheet = AppHelper.ExcelWorkbook.SourceWorkbook.Worksheets(AppHelper.StringResources.ReadString(29510))

        With AppHelper.ExcelWorkbook.ReportSheet
            ' With _recordIndex at 0 the loop writes no rows, but the count cell after the loop is
            ' still set, to 0.
            For i = 0 To _recordIndex - 1
                .Cells(intj, 0).SetValue(_errorRecords(i).strRefDate1)

                ' This same test is repeated below to choose the layout of columns 25 to 33, so
                ' both places switch together.
                If AppHelper.ExcelWorkbook.DownloadUrl = AppHelper.StringResources.ReadString(29148) Then
                    .Cells(intj, 1).SetValue(AppHelper.StringResources.ReadString(30862))
                Else
                    .Cells(intj, 1).SetValue(_errorRecords(i).strVoucherNo)
                End If


                ' A blank party name is treated like the first resource match and puts the expense
                ' in column 13; a name matching neither value leaves columns 13 and 14 untouched.
                If UCase(_errorRecords(i).strPartyName) = AppHelper.StringResources.ReadString(955) Or UCase(_errorRecords(i).strPartyName) = "" Then
                    .Cells(intj, 13).SetValue(_errorRecords(i).strExpense)
                ElseIf UCase(_errorRecords(i).strPartyName) = AppHelper.StringResources.ReadString(958) Then
                    .Cells(intj, 13).SetValue("")

                    ' Column 14 falls back to the expense when the state is blank or only spaces.
                    If Trim(_errorRecords(i).strState) = "" Then
                        .Cells(intj, 14).SetValue(_errorRecords(i).strExpense)
                    Else
                        .Cells(intj, 14).SetValue(_errorRecords(i).strState)
                    End If
                End If
                .Cells(intj, 11).SetValue(_errorRecords(i).strCrTds)
                .Cells(intj, 9).SetValue(_errorRecords(i).strCrAccountNo)
                .Cells(intj, 10).SetValue(_errorRecords(i).strCrAccountName)
                ' Val keeps only the leading numeric text, so "1200.50" becomes 1200.5, "12abc"
                ' becomes 12, and blank or non-numeric text becomes 0.
                .Cells(intj, 5).SetValue(Val(_errorRecords(i).strDrAmount))
                .Cells(intj, 18).SetValue(Val(_errorRecords(i).strCrAmount))

                ' The credit amount is written as a number to both column 18 and column 8.
                .Cells(intj, 8).SetValue(Val(_errorRecords(i).strCrAmount))

                .Cells(intj, 2).SetValue(Val(_errorRecords(i).strBillamount))
                .Cells(intj, 3).SetValue(Val(_errorRecords(i).strOtherAmt1))
                .Cells(intj, 4).SetValue(Val(_errorRecords(i).strOtherAmt2))
                .Cells(intj, 6).SetValue(Val(_errorRecords(i).strGrNumber))

                ' A non-blank value is stored as a number, and a blank one is replaced by a fixed
                ' resource text, so the column can hold numbers and text.
                If Trim(_errorRecords(i).strExpOtherParty) <> "" Then
                    .Cells(intj, 7).SetValue(Val(_errorRecords(i).strExpOtherParty))
                Else
                    .Cells(intj, 7).SetValue(AppHelper.StringResources.ReadString(21330))
                End If

                .Cells(intj, 12).SetValue(_errorRecords(i).strPartyName)
                .Cells(intj, 15).SetValue(_errorRecords(i).strGSTIN)
                ' When the bill number is blank the cell is not written, so any earlier content
                ' stays.
                If Trim(_errorRecords(i).strBillNo) <> "" Then .Cells(intj, 16).SetValue(_errorRecords(i).strBillNo)
                .Cells(intj, 21).SetValue(Val(_errorRecords(i).strMaterialMris))
                .Cells(intj, 22).SetValue(Val(_errorRecords(i).strLbrMris))

                If AppHelper.ExcelWorkbook.DownloadUrl = AppHelper.StringResources.ReadString(29148) Then
                    .Cells(intj, 25).SetValue(_errorRecords(i).strVoucherNo)
                    ' IIf evaluates both arguments and then picks one; a credit amount of "0" or
                    ' "-5" gives the gross amount, while "250" gives "250" as text, since this
                    ' value is not passed through Val.
                    .Cells(intj, 26).SetValue(IIf(Val(_errorRecords(i).strCrAmount) <= 0, _errorRecords(i).strGrossAmount, _errorRecords(i).strCrAmount))
                    .Cells(intj, 27).SetValue(_errorRecords(i).strCrAccountName)
                    .Cells(intj, 28).SetValue(_errorRecords(i).strCrTds)
                    ' The expense is used when it has any characters, including spaces, and the
                    ' state only when it is empty.
                    .Cells(intj, 29).SetValue(IIf(Len(_errorRecords(i).strExpense) > 0, _errorRecords(i).strExpense, _errorRecords(i).strState))
                    .Cells(intj, 49).SetValue(_errorRecords(i).strdeposittonumber)

                    ' Four known rule values each give a label and a fill in the status column;
                    ' any other value gives an empty label and a white fill.
                    If _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29797) Then
                        .Cells(intj, 32).SetValue(AppHelper.StringResources.ReadString(29800))
                        .Cells(intj, 32).FillColor = Color.Silver
                    ElseIf _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29815) Then
                        .Cells(intj, 32).SetValue(AppHelper.StringResources.ReadString(29818))
                        .Cells(intj, 32).FillColor = Color.White
                        .Cells(intj, 32).Font.Color = Color.Red
                        ' Font colors are only ever set to red here and never reset, so rows for
                        ' other rules keep whatever font color the cells already had.
                        For icellcolumn = 0 To 22
                            .Cells(intj, icellcolumn).Font.Color = Color.Red
                        Next icellcolumn

                    ElseIf _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29837) Then
                        .Cells(intj, 32).SetValue(AppHelper.StringResources.ReadString(29840))
                        .Cells(intj, 32).FillColor = Color.Green
                    ElseIf _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29881) Then
                        .Cells(intj, 32).SetValue(AppHelper.StringResources.ReadString(29884))
                        .Cells(intj, 32).FillColor = Color.Silver
                    Else
                        .Cells(intj, 32).SetValue("")
                        .Cells(intj, 32).FillColor = Color.White
                    End If
                    ' With Option Strict Off the string is converted to a number before the
                    ' subtraction, so "7" gives 6; text that cannot be converted raises an
                    ' InvalidCastException and stops the export part-way.
                    .Cells(intj, 46).SetValue(_errorRecords(i).strRowNumber - 1)
                    ' Stores the raw rule value next to the displayed label so the original value
                    ' stays in the sheet.
                    .Cells(intj, 47).SetValue(_errorRecords(i).strIncometaxrule)
                    .Cells(intj, 33).SetValue(_errorRecords(i).strIncomeAccountName)
                Else
                    ' In this layout the block starts one column earlier, column 29 is cleared,
                    ' and the status label goes in column 31 instead of 32.
                    .Cells(intj, 25).SetValue(IIf(Val(_errorRecords(i).strCrAmount) <= 0, _errorRecords(i).strGrossAmount, _errorRecords(i).strCrAmount))
                    .Cells(intj, 26).SetValue(_errorRecords(i).strCrAccountName)
                    .Cells(intj, 27).SetValue(_errorRecords(i).strCrTds)
                    .Cells(intj, 28).SetValue(IIf(Len(_errorRecords(i).strExpense) > 0, _errorRecords(i).strExpense, _errorRecords(i).strState))
                    .Cells(intj, 29).SetValue("")
                    .Cells(intj, 49).SetValue(_errorRecords(i).strdeposittonumber)
                    If _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29797) Then
                        .Cells(intj, 31).SetValue(AppHelper.StringResources.ReadString(29800))
                        .Cells(intj, 31).FillColor = Color.Silver
                    ElseIf _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29815) Then
                        .Cells(intj, 31).SetValue(AppHelper.StringResources.ReadString(29818))
                        .Cells(intj, 31).FillColor = Color.White
                        .Cells(intj, 31).Font.Color = Color.Red
                        For icellcolumn = 0 To 22
                            .Cells(intj, icellcolumn).Font.Color = Color.Red
                        Next icellcolumn

                    ElseIf _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29837) Then
                        .Cells(intj, 31).SetValue(AppHelper.StringResources.ReadString(29840))
                        .Cells(intj, 31).FillColor = Color.Green
                    ElseIf _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29881) Then
                        .Cells(intj, 31).SetValue(AppHelper.StringResources.ReadString(29884))
                        .Cells(intj, 31).FillColor = Color.Silver
                    Else
                        .Cells(intj, 31).SetValue("")
                        .Cells(intj, 31).FillColor = Color.White
                    End If
                    .Cells(intj, 46).SetValue(_errorRecords(i).strRowNumber - 1)
                    .Cells(intj, 47).SetValue(_errorRecords(i).strIncometaxrule)
                    .Cells(intj, 33).SetValue(_errorRecords(i).strIncomeAccountName)
                End If

                ' This runs after either layout and reddens columns 0 through 22 for the red rule,
                ' the same range the loops above cover.
                If _errorRecords(i).strIncometaxrule = AppHelper.StringResources.ReadString(29815) Then
                    .Cells(intj, 0).Font.Color = Color.Red
                    .Cells(intj, 1).Font.Color = Color.Red
                    .Cells(intj, 2).Font.Color = Color.Red
                    .Cells(intj, 3).Font.Color = Color.Red
                    .Cells(intj, 4).Font.Color = Color.Red
                    .Cells(intj, 5).Font.Color = Color.Red
                    .Cells(intj, 6).Font.Color = Color.Red
                    .Cells(intj, 7).Font.Color = Color.Red
                    .Cells(intj, 8).Font.Color = Color.Red
                    .Cells(intj, 9).Font.Color = Color.Red
                    .Cells(intj, 10).Font.Color = Color.Red
                    .Cells(intj, 11).Font.Color = Color.Red
                    .Cells(intj, 12).Font.Color = Color.Red
                    .Cells(intj, 13).Font.Color = Color.Red
                    .Cells(intj, 14).Font.Color = Color.Red
                    .Cells(intj, 15).Font.Color = Color.Red
                    .Cells(intj, 16).Font.Color = Color.Red
                    .Cells(intj, 17).Font.Color = Color.Red
                    .Cells(intj, 18).Font.Color = Color.Red
                    .Cells(intj, 19).Font.Color = Color.Red
                    .Cells(intj, 20).Font.Color = Color.Red
                    .Cells(intj, 21).Font.Color = Color.Red
                    .Cells(intj, 22).Font.Color = Color.Red
                End If

                ' Each record takes exactly one row, so N records fill rows 3 through N+2.
                intj = intj + 1
            Next i

            ' Writes the record count to row 1, column 39, for example 5 after rows 3 to 7 are
            ' filled.
            .Cells(1, 39).SetValue(_recordIndex)

        End With
    End Sub

#End Region


End Class
