' Copies one report's header fields from the spreadsheet control's document into the shared
' AppStartup.ActiveWorkItem, and also sets RowCounter.Factor, GetHashValueConsolidated and
' AppStartup.ErrorText. ImportSheet first stores the document as AppStartup.SourceWorkbook and
' picks AppStartup.DataSheet by comparing AppStartup.DownloadUrl with a decoded string. It then
' reads fixed cells by position. The text at row index 1, column index 2 chooses between two
' layouts: the "(89)" layout keeps its values in column index 2, and the other layout keeps most
' of them in column index 1, one row higher. Fields that the chosen layout does not set, such as
' DateText in the second layout, keep whatever value they had before.
Imports System.Text.RegularExpressions
Imports DevExpress.Spreadsheet
Imports WatiN.Core
Imports ExtExpress
Imports System.Data.Common
Imports BrasatiaDownload
Imports BrasatiaDownload.Ext
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads only cell display text and cell values, and writes only shared state, so the sheet
    ''' must already be loaded in SpreadsheetControl1 before this runs.
    ''' </summary>
    Private Sub ImportSheet()
        Dim RowCounts As Integer
        Dim L As Integer

        ' The workbook is stored before the worksheet lookup so that later code using
        ' AppStartup.SourceWorkbook sees the same document as AppStartup.DataSheet.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        ' The worksheet is looked up by name, and the decoded name depends on which DownloadUrl
        ' value is active.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(32446))
        Else
            AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
        End If

        ' GetDataRange.BottomRowIndex is zero-based, so a sheet whose data ends on row 60 gives
        ' 59.
        RowCounts = AppStartup.DataSheet.GetDataRange.BottomRowIndex
        With AppStartup.DataSheet
            ' DevExpress Cells(row, column) indices are zero-based, so this tests the text shown
            ' in cell C2.
            If .Cells(1, 2).DisplayText = "(89)" Then
                AppStartup.ActiveWorkItem.ReportName = "(89)"
                AppStartup.ActiveWorkItem.Heading = .Cells(1, 1).DisplayText
                ' A blank or whitespace-only branch cell falls back to the literal "Main Branch".
                If Trim(.Cells(2, 2).DisplayText) = "" Then
                    AppStartup.ActiveWorkItem.Name2 = "Main Branch"
                Else
                    AppStartup.ActiveWorkItem.Name2 = .Cells(2, 2).DisplayText
                End If
                AppStartup.ActiveWorkItem.Address = .Cells(3, 2).DisplayText
                AppStartup.ActiveWorkItem.City = .Cells(4, 2).DisplayText
                AppStartup.ActiveWorkItem.Region = .Cells(5, 2).DisplayText
                AppStartup.ActiveWorkItem.PostalCode = .Cells(6, 2).DisplayText
                AppStartup.ActiveWorkItem.Country = .Cells(7, 2).DisplayText
                AppStartup.ActiveWorkItem.Phone = .Cells(8, 2).DisplayText
                AppStartup.ActiveWorkItem.Email = .Cells(9, 2).DisplayText
                AppStartup.ActiveWorkItem.Website = .Cells(10, 2).DisplayText
                AppStartup.ActiveWorkItem.Contact = .Cells(11, 2).DisplayText
                AppStartup.ActiveWorkItem.Department = .Cells(12, 2).DisplayText
                AppStartup.ActiveWorkItem.Position = .Cells(13, 2).DisplayText
                AppStartup.ActiveWorkItem.Reference = .Cells(14, 2).DisplayText
                AppStartup.ActiveWorkItem.Category = .Cells(15, 2).DisplayText
                ' Only this layout trims and upper-cases Code, so " ab1 " becomes "AB1" here but
                ' stays as typed in the other layout.
                AppStartup.ActiveWorkItem.Code = Trim(UCase(.Cells(16, 2).DisplayText))
                AppStartup.ActiveWorkItem.Status = .Cells(17, 2).DisplayText
                AppStartup.ActiveWorkItem.Priority = .Cells(18, 2).DisplayText
                AppStartup.ActiveWorkItem.Owner = .Cells(19, 2).DisplayText
                AppStartup.ActiveWorkItem.Reviewer = .Cells(20, 2).DisplayText
                AppStartup.ActiveWorkItem.Approver = .Cells(21, 2).DisplayText
                AppStartup.ActiveWorkItem.Comment = .Cells(22, 2).DisplayText
                AppStartup.ActiveWorkItem.Summary = .Cells(23, 2).DisplayText
                AppStartup.ActiveWorkItem.Description = .Cells(24, 2).DisplayText
                AppStartup.ActiveWorkItem.Notes = .Cells(25, 2).DisplayText
                AppStartup.ActiveWorkItem.Remark = .Cells(26, 2).DisplayText
                ' Extra comes from the cell to the right of Remark on the same row.
                AppStartup.ActiveWorkItem.Extra = .Cells(26, 3).DisplayText
                AppStartup.ActiveWorkItem.Tag = .Cells(27, 2).DisplayText
                AppStartup.ActiveWorkItem.Period = .Cells(28, 2).DisplayText
                ' Keeps the first four and last two characters of the displayed text, so "1234/56"
                ' becomes "123456". Text shorter than six characters gives overlapping pieces.
                AppStartup.ActiveWorkItem.Stamp = Microsoft.VisualBasic.Left(.Cells(29, 2).DisplayText, 4) + Microsoft.VisualBasic.Right(.Cells(29, 2).DisplayText, 2)
                AppStartup.ActiveWorkItem.[Date] = .Cells(30, 2).DisplayText
                AppStartup.ActiveWorkItem.DateText = .Cells(31, 2).DisplayText
                AppStartup.ActiveWorkItem.Quantity = .Cells(32, 2).DisplayText
                ' CDbl throws on blank or non-numeric text, so this layout requires cells 33 to 36
                ' of column index 2 to hold numbers.
                AppStartup.ActiveWorkItem.Amount = CDbl(.Cells(33, 2).DisplayText)
                AppStartup.ActiveWorkItem.Tax = CDbl(.Cells(34, 2).DisplayText)
                AppStartup.ActiveWorkItem.Discount = CDbl(.Cells(35, 2).DisplayText)
                AppStartup.ActiveWorkItem.Total = CDbl(.Cells(36, 2).DisplayText)
                AppStartup.ActiveWorkItem.Currency = .Cells(37, 2).DisplayText
                AppStartup.ActiveWorkItem.Terms = .Cells(38, 2).DisplayText
                AppStartup.ActiveWorkItem.Method = .Cells(39, 2).DisplayText
                AppStartup.ActiveWorkItem.Carrier = .Cells(40, 2).DisplayText
                ' Val stops at the first character that is not part of a number, so "12.5 kg"
                ' gives 12.5 and "" gives 0.
                AppStartup.ActiveWorkItem.Weight = Val(.Cells(41, 2).DisplayText)
                AppStartup.ActiveWorkItem.Destination = .Cells(44, 2).DisplayText
                AppStartup.ActiveWorkItem.Route = .Cells(45, 2).DisplayText
                AppStartup.ActiveWorkItem.DateStamp = Microsoft.VisualBasic.Left(.Cells(31, 2).DisplayText, 4) + Microsoft.VisualBasic.Right(.Cells(31, 2).DisplayText, 2)
                AppStartup.ActiveWorkItem.Reason = .Cells(47, 2).DisplayText
                AppStartup.ActiveWorkItem.Mode = .Cells(48, 2).DisplayText
                AppStartup.ActiveWorkItem.Channel = .Cells(49, 2).DisplayText
                AppStartup.ActiveWorkItem.Segment = .Cells(50, 2).DisplayText
                AppStartup.ActiveWorkItem.Tier = .Cells(51, 2).DisplayText
                AppStartup.ActiveWorkItem.Group = .Cells(52, 2).DisplayText
                AppStartup.ActiveWorkItem.Batch = .Cells(58, 2).DisplayText
                ' Volume, Serial, Lot, Pallet and Length2 come from the side columns (index 3 and
                ' 5) rather than the main column.
                AppStartup.ActiveWorkItem.Volume = Val(.Cells(10, 5).DisplayText)

                AppStartup.ActiveWorkItem.Serial = .Cells(15, 3).DisplayText
                AppStartup.ActiveWorkItem.Lot = .Cells(18, 3).DisplayText
                AppStartup.ActiveWorkItem.Pallet = .Cells(20, 3).DisplayText

                AppStartup.ActiveWorkItem.Length2 = .Cells(12, 5).DisplayText

                ' A blank, zero or non-numeric factor cell makes Factor 1, so anything that uses
                ' RowCounter.Factor as a multiplier keeps its values unchanged in that case.
                If Val(Trim(.Cells(12, 5).DisplayText)) > 0 Then
                    RowCounter.Factor = Val(.Cells(12, 5).DisplayText)
                Else
                    RowCounter.Factor = 1
                End If

                ' Reset first, so a value from an earlier import never survives when this cell is
                ' blank or longer than 20 characters.
                GetHashValueConsolidated = ""
                If Trim(.Cells(22, 5).DisplayText) <> "" Then
                    ' Text of exactly 20 characters is kept as displayed, without trimming.
                    If Len(Trim(.Cells(22, 5).DisplayText)) = 20 Then
                        GetHashValueConsolidated = .Cells(22, 5).DisplayText
                    Else
                        ' Shorter text is left-padded with zeros to 20 characters. For example,
                        ' "12345" gets 15 zeros. The padding is computed from the trimmed display
                        ' text, but the digits appended come from the cell's raw value.
                        If Len(Trim(.Cells(22, 5).DisplayText)) < 20 Then
                            GetHashValueConsolidated = ""
                            For L = 1 To 20 - Len(Trim(.Cells(22, 5).DisplayText))
                                GetHashValueConsolidated = "0" & GetHashValueConsolidated
                            Next
                            GetHashValueConsolidated = GetHashValueConsolidated & Trim(.Cells(22, 5).Value.ToString)
                        End If
                    End If
                Else
                    GetHashValueConsolidated = ""
                End If

                ' ErrorText is only overwritten when the cell has text, so a blank cell leaves any
                ' earlier message in place.
                If Trim(.Cells(24, 5).DisplayText) <> "" Then
                    AppStartup.ErrorText = .Cells(24, 5).DisplayText
                End If
            Else
                ' In the second layout, ReportName comes from the same cell the layout test read,
                ' so it holds whatever text differs from "(89)".
                AppStartup.ActiveWorkItem.ReportName = .Cells(1, 2).DisplayText
                ' Heading here is on the first sheet row (index 0), one row above its position in
                ' the other layout.
                AppStartup.ActiveWorkItem.Heading = .Cells(0, 1).DisplayText
                If Trim(.Cells(1, 1).DisplayText) = "" Then
                    AppStartup.ActiveWorkItem.Name2 = "Main Branch"
                Else
                    AppStartup.ActiveWorkItem.Name2 = .Cells(1, 1).DisplayText
                End If
                AppStartup.ActiveWorkItem.Address = .Cells(2, 1).DisplayText
                AppStartup.ActiveWorkItem.City = .Cells(3, 1).DisplayText
                AppStartup.ActiveWorkItem.Region = .Cells(4, 1).DisplayText
                AppStartup.ActiveWorkItem.PostalCode = .Cells(5, 1).DisplayText
                AppStartup.ActiveWorkItem.Country = .Cells(6, 1).DisplayText
                AppStartup.ActiveWorkItem.Phone = .Cells(7, 1).DisplayText
                AppStartup.ActiveWorkItem.Email = .Cells(8, 1).DisplayText
                AppStartup.ActiveWorkItem.Website = .Cells(9, 1).DisplayText
                AppStartup.ActiveWorkItem.Contact = .Cells(10, 1).DisplayText
                AppStartup.ActiveWorkItem.Department = .Cells(11, 1).DisplayText
                AppStartup.ActiveWorkItem.Position = .Cells(12, 1).DisplayText
                AppStartup.ActiveWorkItem.Reference = .Cells(13, 1).DisplayText
                AppStartup.ActiveWorkItem.Category = .Cells(14, 1).DisplayText
                ' Code is copied as displayed, with no trimming or case change.
                AppStartup.ActiveWorkItem.Code = .Cells(15, 1).DisplayText
                AppStartup.ActiveWorkItem.Status = .Cells(16, 1).DisplayText
                AppStartup.ActiveWorkItem.Priority = .Cells(17, 1).DisplayText
                AppStartup.ActiveWorkItem.Owner = .Cells(18, 1).DisplayText
                AppStartup.ActiveWorkItem.Reviewer = .Cells(19, 1).DisplayText
                AppStartup.ActiveWorkItem.Approver = .Cells(20, 1).DisplayText
                AppStartup.ActiveWorkItem.Comment = .Cells(21, 1).DisplayText
                AppStartup.ActiveWorkItem.Summary = .Cells(22, 1).DisplayText
                AppStartup.ActiveWorkItem.Description = .Cells(23, 1).DisplayText
                AppStartup.ActiveWorkItem.Notes = .Cells(24, 1).DisplayText
                AppStartup.ActiveWorkItem.Remark = .Cells(25, 1).DisplayText
                AppStartup.ActiveWorkItem.Extra = .Cells(25, 2).DisplayText
                AppStartup.ActiveWorkItem.Tag = .Cells(26, 1).DisplayText
                AppStartup.ActiveWorkItem.Period = .Cells(27, 1).DisplayText
                AppStartup.ActiveWorkItem.Stamp = Microsoft.VisualBasic.Left(.Cells(28, 1).DisplayText, 4) + Microsoft.VisualBasic.Right(.Cells(28, 1).DisplayText, 2)
                AppStartup.ActiveWorkItem.[Date] = .Cells(29, 1).DisplayText
                AppStartup.ActiveWorkItem.Quantity = .Cells(31, 1).DisplayText
                ' Val with an appended empty string returns 0 for blank or text cells instead of
                ' throwing, unlike the CDbl reads in the "(89)" layout.
                AppStartup.ActiveWorkItem.Amount = Val(.Cells(32, 1).DisplayText)
                AppStartup.ActiveWorkItem.Tax = Val(.Cells(33, 1).DisplayText & "")
                AppStartup.ActiveWorkItem.Discount = Val(.Cells(34, 1).DisplayText & "")
                AppStartup.ActiveWorkItem.Total = Val(.Cells(35, 1).DisplayText & "")
                AppStartup.ActiveWorkItem.Currency = .Cells(36, 1).DisplayText
                AppStartup.ActiveWorkItem.Terms = .Cells(37, 1).DisplayText
                AppStartup.ActiveWorkItem.Method = .Cells(38, 1).DisplayText
                AppStartup.ActiveWorkItem.Carrier = .Cells(39, 1).DisplayText
                AppStartup.ActiveWorkItem.Weight = Val(.Cells(40, 1).DisplayText)
                AppStartup.ActiveWorkItem.Destination = .Cells(43, 1).DisplayText
                AppStartup.ActiveWorkItem.Route = .Cells(44, 1).DisplayText
                ' DateStamp uses the same six-character rule as Stamp, applied to the cell read
                ' for Date.
                AppStartup.ActiveWorkItem.DateStamp = Microsoft.VisualBasic.Left(.Cells(29, 1).DisplayText, 4) + Microsoft.VisualBasic.Right(.Cells(29, 1).DisplayText, 2)
                AppStartup.ActiveWorkItem.Reason = .Cells(46, 1).DisplayText
                AppStartup.ActiveWorkItem.Mode = .Cells(47, 1).DisplayText
                AppStartup.ActiveWorkItem.Channel = .Cells(48, 1).DisplayText
                AppStartup.ActiveWorkItem.Segment = .Cells(49, 1).DisplayText
                AppStartup.ActiveWorkItem.Tier = .Cells(50, 1).DisplayText
                AppStartup.ActiveWorkItem.Group = .Cells(51, 1).DisplayText

                ' Batch row depends on DownloadUrl: row index 57 for one decoded value, and row
                ' index 52 for every other value.
                If AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                    AppStartup.ActiveWorkItem.Batch = .Cells(57, 1).DisplayText
                Else
                    AppStartup.ActiveWorkItem.Batch = .Cells(52, 1).DisplayText
                End If

                ' If column index 4 yields 0, Volume falls back to the cell one row up and one
                ' column right. For example, a blank (9,4) with "7" in (8,5) gives 7.
                AppStartup.ActiveWorkItem.Volume = Val(.Cells(9, 4).DisplayText)
                If Val(AppStartup.ActiveWorkItem.Volume) = 0 Then
                    AppStartup.ActiveWorkItem.Volume = Val(.Cells(8, 5).DisplayText)
                End If

                AppStartup.ActiveWorkItem.Serial = .Cells(14, 2).DisplayText
                AppStartup.ActiveWorkItem.Lot = .Cells(17, 2).DisplayText
                AppStartup.ActiveWorkItem.Pallet = .Cells(19, 2).DisplayText

                AppStartup.ActiveWorkItem.Length2 = .Cells(11, 4).DisplayText

                ' Here a blank factor cell gives 0, not 1. Non-blank text has a decoded substring
                ' removed before Val, so any trailing non-numeric text is ignored.
                If Len(Trim(.Cells(11, 4).DisplayText)) > 0 Then
                    RowCounter.Factor = Val(Trim(Replace(.Cells(11, 4).DisplayText, StringDecoder.ReadString(21327), "")))
                Else
                    RowCounter.Factor = 0
                End If

                ' Same reset-then-pad rule as the other layout, but read from row index 14 of
                ' column index 5.
                GetHashValueConsolidated = ""
                If Trim(.Cells(14, 5).DisplayText) <> "" Then
                    If Len(Trim(.Cells(14, 5).DisplayText)) = 20 Then
                        GetHashValueConsolidated = .Cells(14, 5).DisplayText
                    Else
                        ' The length check here uses the trimmed raw value rather than the display
                        ' text, so a formatted display such as a thousands separator does not
                        ' change the padding count.
                        If Len(.Cells(14, 5).Value.ToString.Trim) < 20 Then
                            GetHashValueConsolidated = ""
                            ' The loop stops one zero short. For example, a 5-character value gets
                            ' 14 zeros, giving 19 characters, and the check below adds the last
                            ' zero.
                            For L = 1 To 20 - Len(.Cells(14, 5).Value.ToString.Trim) - 1
                                GetHashValueConsolidated = "0" & GetHashValueConsolidated
                            Next
                            GetHashValueConsolidated = GetHashValueConsolidated & Trim(.Cells(14, 5).Value.ToString)
                            ' This second pass brings any result still under 20 characters up to
                            ' exactly 20 with leading zeros.
                            If GetHashValueConsolidated.Length < 20 Then
                                Dim strZero As String = ""
                                For L = 1 To 20 - GetHashValueConsolidated.Length
                                    strZero = "0" & strZero
                                Next
                                GetHashValueConsolidated = strZero & GetHashValueConsolidated
                            End If
                        End If
                    End If
                Else
                    GetHashValueConsolidated = ""
                End If

                ' As in the other layout, ErrorText changes only when this cell is non-blank.
                If Trim(.Cells(15, 5).DisplayText) <> "" Then
                    AppStartup.ErrorText = .Cells(15, 5).DisplayText
                End If
            End If
        End With
    End Sub

End Class
