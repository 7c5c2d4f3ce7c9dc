' Writes the loaded records onto the summary worksheet of the spreadsheet control and blanks old
' rows there. FillSheet stores the control's workbook and the named summary sheet in shared
' AppStartup fields. It then walks _records from 0 to _rowCount - 1, giving each record one sheet
' row with a running number, copied text, parsed dates, Val-converted amounts and red highlights.
' ClearRows works on that same AppStartup.SummarySheet, so the field must be set, as FillSheet
' does, before it runs.
Imports System.Data.OleDb
Imports DevExpress.Spreadsheet
Imports DevExpress.Office
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub FillSheet()

        Dim CurrentRow As Double = 0
        ' Rows are zero-based, so writing starts at the third sheet row: record 0 lands on row 2
        ' and record 5 on row 7.
        CurrentRow = 2

        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))

        With AppStartup.SummarySheet
            For _currentIndex = 0 To _rowCount - 1
                AppStartup.ShowWaitMessage(StringDecoder.ReadString(32320) & _currentIndex)

                ' update status and write the record to the destination worksheet
                ' add each record as line on the report tabsheet
                .Cells(CurrentRow, 0).SetValue(_currentIndex + 1)
                .Cells(CurrentRow, 1).SetValue(_records(_currentIndex).TValue2)
                .Cells(CurrentRow, 2).SetValue(_records(_currentIndex).TValue7)
                .Cells(CurrentRow, 53).SetValue(_records(_currentIndex).TValue3)
                .Cells(CurrentRow, 3).SetValue(_records(_currentIndex).TValue6)
                .Cells(CurrentRow, 4).SetValue(_records(_currentIndex).TValue8)
                .Cells(CurrentRow, 5).SetValue(CDate(_records(_currentIndex).TValue1))
                ' Val takes the leading number of the text and gives 0 when there is none, so
                ' "12.5kg" becomes 12.5 and an empty value 0; CDate instead throws on text it
                ' cannot parse.
                .Cells(CurrentRow, 6).SetValue(Val(_records(_currentIndex).TValue14))
                .Cells(CurrentRow, 7).SetValue(Val(_records(_currentIndex).TValue10))
                .Cells(CurrentRow, 8).SetValue(Val(_records(_currentIndex).TValue16))
                .Cells(CurrentRow, 9).SetValue(Val(_records(_currentIndex).TValue11))
                ' Column 10 holds the sum of the amounts in columns 7, 8 and 9; with "10", "5" and
                ' "" it holds 15. Column 19 repeats the same sum.
                .Cells(CurrentRow, 10).SetValue(Val(_records(_currentIndex).TValue10) + Val(_records(_currentIndex).TValue11) + Val(_records(_currentIndex).TValue16))
                .Cells(CurrentRow, 11).SetValue(_records(_currentIndex).TValue17)
                .Cells(CurrentRow, 12).SetValue(Val(_records(_currentIndex).TValue9))
                ' TValue4 is the date when it has text, otherwise TValue1 is used.
                .Cells(CurrentRow, 13).SetValue(CDate(IIf((Len(_records(_currentIndex).TValue4)) <= 0, _records(_currentIndex).TValue1, _records(_currentIndex).TValue4)))
                ' When TValue5 is empty, column 14 is not written and keeps any earlier value.
                If Len(_records(_currentIndex).TValue5) > 0 Then
                    .Cells(CurrentRow, 14).SetValue(CDate(_records(_currentIndex).TValue5))
                End If
                .Cells(CurrentRow, 15).SetValue(_records(_currentIndex).TValue18)
                .Cells(CurrentRow, 16).SetValue(Val(_records(_currentIndex).TValue19))
                .Cells(CurrentRow, 17).SetValue(_records(_currentIndex).TValue2)
                .Cells(CurrentRow, 18).SetValue(_records(_currentIndex).TValue6)
                .Cells(CurrentRow, 19).SetValue(Val(_records(_currentIndex).TValue11) + Val(_records(_currentIndex).TValue16) + Val(_records(_currentIndex).TValue10))
                .Cells(CurrentRow, 20).SetValue(Val(_records(_currentIndex).TValue9))
                .Cells(CurrentRow, 23).SetValue(Val(_records(_currentIndex).TValue10))
                .Cells(CurrentRow, 24).SetValue(Val(_records(_currentIndex).TValue16))
                .Cells(CurrentRow, 25).SetValue(Val(_records(_currentIndex).TValue11))
                .Cells(CurrentRow, 49).SetValue(Val(_records(_currentIndex).TValue30))
                .Cells(CurrentRow, 21).SetValue("")
                .Cells(CurrentRow, 50).SetValue(_records(_currentIndex).TValue26)
                ' A TValue26 count above 1, such as "2", puts the ReadString text in red in column
                ' 26; 1, 0 or non-numeric text empties that cell.
                If Val(_records(_currentIndex).TValue26) > 1 Then
                    .Cells(CurrentRow, 26).SetValue(StringDecoder.ReadString(21832))
                    .Cells(CurrentRow, 26).Font.Color = Color.Red
                Else
                    .Cells(CurrentRow, 26).SetValue("")
                End If
                ' With Newconsolfile set, only records whose TValue27 matches get column 3 in red
                ' and reach the check below; others just move on a row, keeping the cells already
                ' written.
                If Newconsolfile Then
                    If Newconsolfile And _records(_currentIndex).TValue27 = StringDecoder.ReadString(955) Then
                        .Cells(CurrentRow, 3).Font.Color = Color.Red
                    Else
                        CurrentRow = CurrentRow + 1
                        Continue For
                    End If
                End If
                If Trim(_records(_currentIndex).TValue26) = StringDecoder.ReadString(21330) Then
                    .Cells(CurrentRow, 3).Font.Color = Color.Red
                End If
                CurrentRow = CurrentRow + 1
            Next

        End With
    End Sub
    ''' <summary>
    ''' Blanks columns 1 to 22 from row i downward and stops at the first row where columns 1 and 2
    ''' are both empty; column 0 and columns 23 onward keep their values. Because i is ByVal, the
    ''' caller's row number is unchanged.
    ''' </summary>
    Private Sub ClearRows(ByVal i As Double)
        Dim myworksheet As DevExpress.Spreadsheet.Worksheet
        myworksheet = AppStartup.SummarySheet

        While myworksheet.Cells(i, 1).Value <> "" Or myworksheet.Cells(i, 2).Value <> ""
            myworksheet.Cells(i, 1).SetValue("")
            myworksheet.Cells(i, 2).SetValue("")
            myworksheet.Cells(i, 3).SetValue("")
            myworksheet.Cells(i, 4).SetValue("")
            myworksheet.Cells(i, 5).SetValue("")
            myworksheet.Cells(i, 6).SetValue("")
            myworksheet.Cells(i, 7).SetValue("")
            myworksheet.Cells(i, 8).SetValue("")
            myworksheet.Cells(i, 9).SetValue("")
            myworksheet.Cells(i, 10).SetValue("")
            myworksheet.Cells(i, 11).SetValue("")
            myworksheet.Cells(i, 12).SetValue("")
            myworksheet.Cells(i, 13).SetValue("")
            myworksheet.Cells(i, 14).SetValue("")
            myworksheet.Cells(i, 15).SetValue("")
            myworksheet.Cells(i, 16).SetValue("")
            myworksheet.Cells(i, 17).SetValue("")
            myworksheet.Cells(i, 18).SetValue("")
            myworksheet.Cells(i, 19).SetValue("")
            myworksheet.Cells(i, 20).SetValue("")
            myworksheet.Cells(i, 21).SetValue("")
            myworksheet.Cells(i, 22).SetValue("")
            i = i + 1
        End While
        ' Only the local reference is dropped; the sheet stays held in AppStartup.SummarySheet.
        myworksheet = Nothing
    End Sub
End Class
