' Finds the last serial-numbered block on a report sheet in the form's spreadsheet control and
' copies one row of that block into the shared batch item array. A first pass from row index 3
' looks for where the block ends: a blank first column, the marker text in the second column, or
' the sheet's last data row. It then reads the serial number from the row above that stop, or from
' two rows above unless the row above carries the column 31 marker. A second pass finds the first
' row with that serial and copies its cells into a batch item. Results are left in shared state on
' Activation.AppStartup (ReportSheet, ErrorCount, BatchItems) and in the form's _recordIndex.
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports BrasatiaPostActivity.PostActivity
Imports AxWMPLib
Imports RegistrationCommn.Encryption
Imports RegistrationCommn.Status
Imports BrasatiaDownload.clsDownload
Imports BrasatiaDownload.Web_Portals
Imports BrasatiaDownload.MyExtension
Imports System.Threading.Thread
Imports ExcelTestVB.ExtForm
Imports ExcelTestVB.Form1.Global_Vari

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Columns Arrays & Variable"
#End Region

    ''' <summary>
    ''' _recordIndex is reset to 0 on each call, but ErrorCount is not, so if the data range ends
    ''' above row 3 neither loop runs and ErrorCount keeps its earlier value.
    ''' </summary>
    Private Sub LoadLastRecord()
        ' ReportSheet is replaced on every call, and both scans below read only this worksheet.
        Activation.AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(Activation.StringDecoder.ReadString(29510))
        ' BottomRowIndex, which is zero-based, is the upper bound for both loops.
        Dim dataRange As DevExpress.Spreadsheet.Range = Activation.AppStartup.ReportSheet.GetDataRange()
        _recordIndex = 0
        Dim rowIndex As Double
        With Activation.AppStartup.ReportSheet
            ' Rows 0 to 2 are skipped. The loop variable is a Double, so every cell access
            ' converts it with CInt.
            For rowIndex = 3 To dataRange.BottomRowIndex
                ' The loop stops at the first row that is blank in column 0 or has the marker in
                ' column 1, and otherwise at the bottom row, so it always exits by then. For
                ' example, if rows 3 to 7 are filled and row 8 is blank, the stop is row 8.
                If Trim(.Cells(CInt(rowIndex), 0).DisplayText) = "" Or Trim(.Cells(CInt(rowIndex), 1).DisplayText) = Activation.StringDecoder.ReadString(51556) Or rowIndex = dataRange.BottomRowIndex Then
                    ' A last data row that is neither blank nor marked belongs to the block, so
                    ' the stop is taken as the row below it.
                    Dim stopRow As Double = rowIndex
                    If rowIndex = dataRange.BottomRowIndex AndAlso Trim(.Cells(CInt(rowIndex), 0).DisplayText) <> "" AndAlso Trim(.Cells(CInt(rowIndex), 1).DisplayText) <> Activation.StringDecoder.ReadString(51556) Then
                        stopRow = rowIndex + 1
                    End If
                    ' When the row just above the stop has the column 31 marker, that row's serial
                    ' is used: with a stop at 8, row 7 is read.
                    If Trim(.Cells(CInt(stopRow - 1), 31).DisplayText) = Activation.StringDecoder.ReadString(29800) Then
                        Activation.AppStartup.ErrorCount = CInt(Val(.Cells(CInt(stopRow - 1), 0).DisplayText))
                        Exit For
                    End If
                    ' Otherwise the serial comes from two rows above the stop, which is row 6 for
                    ' a stop at 8. Val reads only leading digits, so text that is not numeric
                    ' gives 0.
                    Activation.AppStartup.ErrorCount = CInt(Val(.Cells(CInt(stopRow - 2), 0).DisplayText))
                    Exit For
                End If
            Next

            ' A serial of 0 skips the copy and leaves BatchItems as it was.
            If Activation.AppStartup.ErrorCount <> 0 Then
                For rowIndex = 3 To dataRange.BottomRowIndex
                    ' The scan ends at the first row with an empty column 1, so a matching row
                    ' below such a gap is never reached.
                    If .Cells(CInt(rowIndex), 1).DisplayText = "" Then
                        Exit For
                    End If
                    ' While _recordIndex is 0, this resizes the array to one element and keeps
                    ' that element's contents. It runs on every row visited, whether or not the
                    ' row matches.
                    ReDim Preserve Activation.AppStartup.BatchItems(CInt(_recordIndex))
                    ' The comparison is numeric, so a cell showing "005" matches a serial of 5.
                    If Val(.Cells(CInt(rowIndex), 0).DisplayText) = Activation.AppStartup.ErrorCount Then
                        ' SerialNo is stored after going through Val, so "007" is stored as "7".
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).SerialNo = CStr(Val(.Cells(CInt(rowIndex), 0).DisplayText))
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).RecordType = ItemType
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column1 = .Cells(CInt(rowIndex), 1).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column2 = .Cells(CInt(rowIndex), 2).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column3 = .Cells(CInt(rowIndex), 3).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column4 = .Cells(CInt(rowIndex), 4).DisplayText
                        ' Column20 and Column21 are assigned again from columns 20 and 21 further
                        ' down, and those later values are the ones kept.
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column20 = .Cells(CInt(rowIndex), 4).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column5 = .Cells(CInt(rowIndex), 5).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column21 = .Cells(CInt(rowIndex), 5).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column6 = .Cells(CInt(rowIndex), 6).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column7 = .Cells(CInt(rowIndex), 7).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column8 = .Cells(CInt(rowIndex), 8).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column9 = .Cells(CInt(rowIndex), 9).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column10 = .Cells(CInt(rowIndex), 10).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column11 = .Cells(CInt(rowIndex), 11).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column12 = .Cells(CInt(rowIndex), 12).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column13 = .Cells(CInt(rowIndex), 13).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column14 = .Cells(CInt(rowIndex), 14).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column15 = .Cells(CInt(rowIndex), 15).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column16 = .Cells(CInt(rowIndex), 16).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column17 = .Cells(CInt(rowIndex), 17).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column18 = .Cells(CInt(rowIndex), 18).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column19 = .Cells(CInt(rowIndex), 19).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column20 = .Cells(CInt(rowIndex), 20).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column21 = .Cells(CInt(rowIndex), 21).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column22 = .Cells(CInt(rowIndex), 22).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column23 = .Cells(CInt(rowIndex), 23).DisplayText
                        ' Numeric fields go through Val, so blank or non-numeric cells give 0.
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column24Value = Val(.Cells(CInt(rowIndex), 24).DisplayText & "")
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column25 = .Cells(CInt(rowIndex), 25).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column26 = .Cells(CInt(rowIndex), 26).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column27 = .Cells(CInt(rowIndex), 27).DisplayText
                        ' Column28 is not read from the sheet; it always gets the same decoded
                        ' string.
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column28 = Activation.StringDecoder.ReadString(28448)
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column49Value = Val(.Cells(CInt(rowIndex), 49).DisplayText & "")
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column46Value = Val(.Cells(CInt(rowIndex), 46).DisplayText)
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column47 = .Cells(CInt(rowIndex), 47).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column20Text = .Cells(CInt(rowIndex), 20).DisplayText
                        Activation.AppStartup.BatchItems(CInt(_recordIndex)).Column21Text = .Cells(CInt(rowIndex), 21).DisplayText
                        _recordIndex += 1
                        ' Only the first matching row is copied, and _recordIndex is 1 when the
                        ' method returns.
                        Exit Sub
                    End If
                Next
            End If
        End With
    End Sub

End Class
