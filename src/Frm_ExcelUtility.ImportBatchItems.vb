' Reads rows from one worksheet of the form's spreadsheet control into the shared
' AppStartup.BatchItems array. It picks one of three column layouts by comparing
' AppStartup.DownloadUrl with decoded strings. Each layout scans downward from the fourth row,
' stops at the first row whose first cell is blank, and keeps only rows whose marker column
' matches one of three decoded codes. The form-level counter _recordIndex both sizes the array and
' names the slot being filled. It is read and advanced here but never reset, so whatever value it
' holds on entry decides where new rows are appended.
Imports DevExpress.Utils.Extensions
Imports DevExpress.Spreadsheet
Imports System.Drawing.Imaging

Imports System.Runtime.InteropServices.Marshal
Imports MySql.Data.MySqlClient
Imports AxWMPLib
Imports Activation


Partial Public Class Frm_ExcelUtility
    Inherits Form


    ''' <summary>
    ''' Precondition: SpreadsheetControl1 must already hold a workbook containing the named sheet,
    ''' and AppStartup.DownloadUrl must be set. When DownloadUrl matches none of the three layouts,
    ''' no row is read and BatchItems is left as it was.
    ''' </summary>
    Private Sub ImportBatchItems()

        ' The sheet is stored in the shared AppStartup.ReportSheet so other code works on the same
        ' sheet. This lookup and the next line run before the Try, so a failure here reaches the
        ' caller instead of the log.
        AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29510))
        ' The used range supplies BottomRowIndex, the last row any loop may reach. The
        ' blank-first-cell check below can end the scan earlier.
        Dim dataRange As Range = AppStartup.ReportSheet.GetDataRange()

        Try
        ' First layout: record fields run from GRNNo in column 1 to Areaname in column 27, and the
        ' marker code sits in column 29.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then

            With AppStartup.ReportSheet
            ' Row indexes are zero-based, so starting at 3 skips the first three rows of the
            ' sheet. With a BottomRowIndex of 10, at most rows 3 to 10 are read, which is eight
            ' rows.
            For i As Double = 3 To dataRange.BottomRowIndex
                    ' A blank first column ends the scan even if filled rows follow below it, so
                    ' the data rows must be contiguous.
                    If .Cells(i, 0).DisplayText = "" Then Exit For
                    ' The array is resized to _recordIndex before the filter, so the slot already
                    ' exists when the row qualifies. A rejected row leaves _recordIndex unchanged,
                    ' so the next row resizes to the same bound and reuses that slot.
                    ReDim Preserve AppStartup.BatchItems(_recordIndex)
                ' Both the cell text and each code are upper-cased, and the cell is also trimmed,
                ' so a cell with surrounding spaces or lower-case letters still matches. A row
                ' holding any other value is skipped without advancing the counter.
                If .Cells(i, 29).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28448)) Or .Cells(i, 29).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28199)) Or .Cells(i, 29).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28087)) Then
                        ' Val keeps only the leading number of the text, so "125A" gives 125, and
                        ' text that does not start with a digit gives 0.
                        AppStartup.BatchItems(_recordIndex).VFPVrno = Val(.Cells(i, 0).DisplayText)
                        ' Column 1 is read as GRNNo in this layout, so the date is taken from
                        ' ItemType instead of the sheet. Every row imported in this pass therefore
                        ' gets the same value.
                        AppStartup.BatchItems(_recordIndex).Vrdate = ItemType
                        AppStartup.BatchItems(_recordIndex).GRNNo = .Cells(i, 1).DisplayText
                        AppStartup.BatchItems(_recordIndex).Custcode = .Cells(i, 2).DisplayText
                        AppStartup.BatchItems(_recordIndex).CustName = .Cells(i, 3).DisplayText
                        AppStartup.BatchItems(_recordIndex).LSTNo = .Cells(i, 4).DisplayText
                        AppStartup.BatchItems(_recordIndex).LSTDate = .Cells(i, 5).DisplayText
                        AppStartup.BatchItems(_recordIndex).CSTNo = .Cells(i, 6).DisplayText
                        AppStartup.BatchItems(_recordIndex).CSTDate = .Cells(i, 7).DisplayText
                        AppStartup.BatchItems(_recordIndex).ItemCode = .Cells(i, 8).DisplayText
                        AppStartup.BatchItems(_recordIndex).sProdId = .Cells(i, 9).DisplayText
                        AppStartup.BatchItems(_recordIndex).Itemname = .Cells(i, 10).DisplayText
                        AppStartup.BatchItems(_recordIndex).GroupCode = .Cells(i, 11).DisplayText
                        AppStartup.BatchItems(_recordIndex).CategCode = Trim(.Cells(i, 12).DisplayText)
                        AppStartup.BatchItems(_recordIndex).UOMCode = Trim(.Cells(i, 13).DisplayText)
                        AppStartup.BatchItems(_recordIndex).PkSize = .Cells(i, 14).DisplayText
                        AppStartup.BatchItems(_recordIndex).Uprice = .Cells(i, 15).DisplayText
                        AppStartup.BatchItems(_recordIndex).Dprice1 = .Cells(i, 16).DisplayText
                        AppStartup.BatchItems(_recordIndex).DPrice2 = .Cells(i, 17).DisplayText
                        AppStartup.BatchItems(_recordIndex).MRP = .Cells(i, 18).DisplayText
                        AppStartup.BatchItems(_recordIndex).VATRate = .Cells(i, 19).DisplayText
                        AppStartup.BatchItems(_recordIndex).surRate = .Cells(i, 20).DisplayText
                        AppStartup.BatchItems(_recordIndex).CSTRate = .Cells(i, 21).DisplayText
                        AppStartup.BatchItems(_recordIndex).TAXType = .Cells(i, 22).DisplayText
                        AppStartup.BatchItems(_recordIndex).CessPer = .Cells(i, 23).DisplayText
                        ' The godown code becomes numeric through Val, while the godown name
                        ' beside it is copied as displayed text.
                        AppStartup.BatchItems(_recordIndex).GodownCode = Val(.Cells(i, 24).DisplayText & "")
                        AppStartup.BatchItems(_recordIndex).Godownname = .Cells(i, 25).DisplayText
                        AppStartup.BatchItems(_recordIndex).AreaCode = .Cells(i, 26).DisplayText
                        AppStartup.BatchItems(_recordIndex).Areaname = .Cells(i, 27).DisplayText
                        ' The matched marker is stored in its trimmed, upper-case form, so later
                        ' code sees one spelling whichever case the sheet used.
                        AppStartup.BatchItems(_recordIndex).vrnopref = .Cells(i, 29).DisplayText.Trim.ToUpper
                        ' catcode comes from column 49 in all three layouts, separately from
                        ' CategCode, which is read from column 12 as trimmed text.
                        AppStartup.BatchItems(_recordIndex).catcode = Val(.Cells(i, 49).DisplayText & "")
                        ' In this layout the quantity is in column 46 and the batch number in
                        ' column 47.
                        AppStartup.BatchItems(_recordIndex).StockQty = Val(.Cells(i, 46).DisplayText)
                        AppStartup.BatchItems(_recordIndex).batchno = .Cells(i, 47).DisplayText
                        ' The counter advances only after a row is accepted. That keeps it one
                        ' past the last filled slot, and it becomes the bound for the next ReDim.
                        _recordIndex = _recordIndex + 1
                    End If
            Next
            End With

        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Or AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then

            ' Second layout, shared by two DownloadUrl values. The date is read from column 1, and
            ' every field from GRNNo through Areaname sits one column further right than in the
            ' first layout. The marker stays in column 29.
            With AppStartup.ReportSheet
            For i As Double = 3 To dataRange.BottomRowIndex
                    If .Cells(i, 0).DisplayText = "" Then Exit For
                    ReDim Preserve AppStartup.BatchItems(_recordIndex)
                    ' This is the same case-insensitive marker test as the first layout, on the
                    ' same column.
                    If .Cells(i, 29).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28448)) Or .Cells(i, 29).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28199)) Or .Cells(i, 29).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28087)) Then
                            AppStartup.BatchItems(_recordIndex).VFPVrno = Val(.Cells(i, 0).DisplayText)
                            AppStartup.BatchItems(_recordIndex).Vrdate = .Cells(i, 1).DisplayText
                            AppStartup.BatchItems(_recordIndex).GRNNo = .Cells(i, 2).DisplayText
                            AppStartup.BatchItems(_recordIndex).Custcode = .Cells(i, 3).DisplayText
                            AppStartup.BatchItems(_recordIndex).CustName = .Cells(i, 4).DisplayText
                            AppStartup.BatchItems(_recordIndex).LSTNo = .Cells(i, 5).DisplayText
                            AppStartup.BatchItems(_recordIndex).LSTDate = .Cells(i, 6).DisplayText
                            AppStartup.BatchItems(_recordIndex).CSTNo = .Cells(i, 7).DisplayText
                            AppStartup.BatchItems(_recordIndex).CSTDate = .Cells(i, 8).DisplayText
                            AppStartup.BatchItems(_recordIndex).ItemCode = .Cells(i, 9).DisplayText
                            AppStartup.BatchItems(_recordIndex).sProdId = .Cells(i, 10).DisplayText
                            AppStartup.BatchItems(_recordIndex).Itemname = .Cells(i, 11).DisplayText
                            AppStartup.BatchItems(_recordIndex).GroupCode = .Cells(i, 12).DisplayText
                            AppStartup.BatchItems(_recordIndex).CategCode = Trim(.Cells(i, 13).DisplayText)
                            AppStartup.BatchItems(_recordIndex).UOMCode = Trim(.Cells(i, 14).DisplayText)
                            AppStartup.BatchItems(_recordIndex).PkSize = .Cells(i, 15).DisplayText
                            AppStartup.BatchItems(_recordIndex).Uprice = .Cells(i, 16).DisplayText
                            AppStartup.BatchItems(_recordIndex).Dprice1 = .Cells(i, 17).DisplayText
                            AppStartup.BatchItems(_recordIndex).DPrice2 = .Cells(i, 18).DisplayText
                            AppStartup.BatchItems(_recordIndex).MRP = .Cells(i, 19).DisplayText
                            AppStartup.BatchItems(_recordIndex).VATRate = .Cells(i, 20).DisplayText
                            AppStartup.BatchItems(_recordIndex).surRate = .Cells(i, 21).DisplayText
                            AppStartup.BatchItems(_recordIndex).CSTRate = .Cells(i, 22).DisplayText
                            AppStartup.BatchItems(_recordIndex).TAXType = .Cells(i, 23).DisplayText
                            AppStartup.BatchItems(_recordIndex).CessPer = .Cells(i, 24).DisplayText
                            AppStartup.BatchItems(_recordIndex).GodownCode = Val(.Cells(i, 25).DisplayText & "")
                            AppStartup.BatchItems(_recordIndex).Godownname = .Cells(i, 26).DisplayText
                            AppStartup.BatchItems(_recordIndex).AreaCode = .Cells(i, 27).DisplayText
                            AppStartup.BatchItems(_recordIndex).Areaname = .Cells(i, 28).DisplayText
                            AppStartup.BatchItems(_recordIndex).vrnopref = .Cells(i, 29).DisplayText.Trim.ToUpper
                            AppStartup.BatchItems(_recordIndex).catcode = Val(.Cells(i, 49).DisplayText & "")
                            ' The quantity moves to column 48 in this layout, while the batch
                            ' number stays in column 47 and catcode in column 49.
                            AppStartup.BatchItems(_recordIndex).StockQty = Val(.Cells(i, 48).DisplayText)
                            AppStartup.BatchItems(_recordIndex).batchno = .Cells(i, 47).DisplayText
                        _recordIndex = _recordIndex + 1
                    End If
                Next
            End With

        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then

            ' Third layout: the marker moves to column 30 and the date to column 25. The godown
            ' and area fields shift to columns 26 through 29, and column 1 is not read at all.
            With AppStartup.ReportSheet
            For i As Double = 3 To dataRange.BottomRowIndex
                If .Cells(i, 0).DisplayText = "" Then Exit For
                ReDim Preserve AppStartup.BatchItems(_recordIndex)
                ' The match rule is unchanged, but the marker is read from column 30. Column 29
                ' now holds Areaname.
                If .Cells(i, 30).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28448)) Or .Cells(i, 30).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28199)) Or .Cells(i, 30).DisplayText.Trim().ToUpper = UCase(StringDecoder.ReadString(28087)) Then
                            AppStartup.BatchItems(_recordIndex).VFPVrno = Val(.Cells(i, 0).DisplayText)
                            ' Column 25 lies between CessPer in column 24 and GodownCode in column
                            ' 26, so in this layout the date sits mid-row rather than near the
                            ' start.
                            AppStartup.BatchItems(_recordIndex).Vrdate = .Cells(i, 25).DisplayText
                            AppStartup.BatchItems(_recordIndex).GRNNo = .Cells(i, 2).DisplayText
                            AppStartup.BatchItems(_recordIndex).Custcode = .Cells(i, 3).DisplayText
                            AppStartup.BatchItems(_recordIndex).CustName = .Cells(i, 4).DisplayText
                            AppStartup.BatchItems(_recordIndex).LSTNo = .Cells(i, 5).DisplayText
                            AppStartup.BatchItems(_recordIndex).LSTDate = .Cells(i, 6).DisplayText
                            AppStartup.BatchItems(_recordIndex).CSTNo = .Cells(i, 7).DisplayText
                            AppStartup.BatchItems(_recordIndex).CSTDate = .Cells(i, 8).DisplayText
                            AppStartup.BatchItems(_recordIndex).ItemCode = .Cells(i, 9).DisplayText
                            AppStartup.BatchItems(_recordIndex).sProdId = .Cells(i, 10).DisplayText
                            AppStartup.BatchItems(_recordIndex).Itemname = .Cells(i, 11).DisplayText
                            AppStartup.BatchItems(_recordIndex).GroupCode = .Cells(i, 12).DisplayText
                            AppStartup.BatchItems(_recordIndex).CategCode = Trim(.Cells(i, 13).DisplayText)
                            AppStartup.BatchItems(_recordIndex).UOMCode = Trim(.Cells(i, 14).DisplayText)
                            AppStartup.BatchItems(_recordIndex).PkSize = .Cells(i, 15).DisplayText
                            AppStartup.BatchItems(_recordIndex).Uprice = .Cells(i, 16).DisplayText
                            AppStartup.BatchItems(_recordIndex).Dprice1 = .Cells(i, 17).DisplayText
                            AppStartup.BatchItems(_recordIndex).DPrice2 = .Cells(i, 18).DisplayText
                            AppStartup.BatchItems(_recordIndex).MRP = .Cells(i, 19).DisplayText
                            AppStartup.BatchItems(_recordIndex).VATRate = .Cells(i, 20).DisplayText
                            AppStartup.BatchItems(_recordIndex).surRate = .Cells(i, 21).DisplayText
                            AppStartup.BatchItems(_recordIndex).CSTRate = .Cells(i, 22).DisplayText
                            AppStartup.BatchItems(_recordIndex).TAXType = .Cells(i, 23).DisplayText
                            AppStartup.BatchItems(_recordIndex).CessPer = .Cells(i, 24).DisplayText
                            ' Every field after CessPer is one column further right than in the
                            ' second layout, because the date column was inserted at 25.
                            AppStartup.BatchItems(_recordIndex).GodownCode = Val(.Cells(i, 26).DisplayText & "")
                            AppStartup.BatchItems(_recordIndex).Godownname = .Cells(i, 27).DisplayText
                            AppStartup.BatchItems(_recordIndex).AreaCode = .Cells(i, 28).DisplayText
                            AppStartup.BatchItems(_recordIndex).Areaname = .Cells(i, 29).DisplayText
                            AppStartup.BatchItems(_recordIndex).vrnopref = .Cells(i, 30).DisplayText.Trim.ToUpper
                            AppStartup.BatchItems(_recordIndex).catcode = Val(.Cells(i, 49).DisplayText & "")
                        ' The quantity and batch number use the same columns as the first layout,
                        ' 46 and 47.
                        AppStartup.BatchItems(_recordIndex).StockQty = Val(.Cells(i, 46).DisplayText)
                        AppStartup.BatchItems(_recordIndex).batchno = .Cells(i, 47).DisplayText
                        _recordIndex = _recordIndex + 1
                    End If
                Next
            End With

        End If
        Catch ex As Exception
            ' Any exception raised inside the Try is logged with the form's Name and a decoded
            ' context string, and it is not rethrown. Rows copied before the failure remain in
            ' BatchItems, and _recordIndex keeps their count.
            AppStartup.WriteLog(ex, Name, StringDecoder.ReadString(82492))
        End Try
    End Sub

End Class
