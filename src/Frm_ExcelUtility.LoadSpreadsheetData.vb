' Reads a fixed-layout worksheet from the form's spreadsheet control into the shared
' AppStartup.ActiveWorkItem record and a few other shared values. The workbook and the named data
' sheet are first stored on AppStartup, then the text of cell C2 decides which of two layouts is
' read. The first layout mostly places each field one row lower and one column further right than
' the second. Both layouts fill the same work-item properties, then set RowCounter.Factor,
' GetHashValueConsolidated and possibly AppStartup.ErrorText, while only the second layout sets
' ItemType. The document must already be loaded into SpreadsheetControl1, since every value is
' read from it.
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies cell values into shared state, with no return value. Each field is an assignment from
    ''' a fixed cell address, so inserting or moving a row in the sheet layout means shifting every
    ''' later address in the matching branch.
    ''' </summary>
    Private Sub LoadSpreadsheetData()
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        ' The sheet is looked up by the name returned from StringDecoder.ReadString(31610). It is
        ' stored before the With block because every read below goes through AppStartup.DataSheet.
        AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(31610))
        Dim rowEnd As Integer = AppStartup.DataSheet.GetDataRange().BottomRowIndex
        Dim i As Integer

        With AppStartup.DataSheet
            ' DevExpress Cells takes zero-based row and column indexes, so (1, 2) is cell C2. When
            ' C2 shows the string from ReadString(82461), the first layout is read; any other
            ' text, including blank, selects the second.
            If .Cells(1, 2).DisplayText = StringDecoder.ReadString(82461) Then
                ' This assigns the same string that matched C2, so in both branches ReportName
                ' ends up equal to C2's displayed text.
                AppStartup.ActiveWorkItem.ReportName = StringDecoder.ReadString(82461)
                AppStartup.ActiveWorkItem.Heading = .Cells(1, 1).DisplayText
                ' A blank or whitespace-only cell falls back to the string from ReadString(65482)
                ' rather than storing an empty name.
                If Trim(.Cells(2, 2).DisplayText) = "" Then
                    AppStartup.ActiveWorkItem.Name2 = StringDecoder.ReadString(65482)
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
                ' Only this layout trims and upper-cases Code; the second layout stores the cell
                ' text unchanged.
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
                AppStartup.ActiveWorkItem.Extra = .Cells(26, 3).DisplayText
                AppStartup.ActiveWorkItem.Tag = .Cells(27, 2).DisplayText
                AppStartup.ActiveWorkItem.Period = .Cells(28, 2).DisplayText
                ' Keeps the first four and last two characters of the displayed text, e.g.
                ' "ABCDEFGH" gives "ABCDGH". Text shorter than four characters is not rejected:
                ' "XY" gives "XYXY".
                AppStartup.ActiveWorkItem.Stamp = Strings.Left(.Cells(29, 2).DisplayText, 4) & Strings.Right(.Cells(29, 2).DisplayText, 2)
                AppStartup.ActiveWorkItem.Date = .Cells(30, 2).DisplayText
                AppStartup.ActiveWorkItem.DateText = .Cells(31, 2).DisplayText
                AppStartup.ActiveWorkItem.Quantity = .Cells(32, 2).DisplayText
                ' CDbl raises an exception on empty or non-numeric text, which ends the method
                ' with the fields above already assigned and those below untouched. The four
                ' amount cells must therefore always hold numbers.
                AppStartup.ActiveWorkItem.Amount = CDbl(.Cells(33, 2).DisplayText)
                AppStartup.ActiveWorkItem.Tax = CDbl(.Cells(34, 2).DisplayText)
                AppStartup.ActiveWorkItem.Discount = CDbl(.Cells(35, 2).DisplayText)
                AppStartup.ActiveWorkItem.Total = CDbl(.Cells(36, 2).DisplayText)
                AppStartup.ActiveWorkItem.Currency = .Cells(37, 2).DisplayText
                AppStartup.ActiveWorkItem.Terms = .Cells(38, 2).DisplayText
                AppStartup.ActiveWorkItem.Method = .Cells(39, 2).DisplayText
                AppStartup.ActiveWorkItem.Carrier = .Cells(40, 2).DisplayText
                ' Val, unlike CDbl, never throws: it reads leading digits and gives 0 for blank or
                ' non-numeric text, so "12 kg" becomes 12.
                AppStartup.ActiveWorkItem.Weight = Val(.Cells(41, 2).DisplayText)
                AppStartup.ActiveWorkItem.Destination = .Cells(44, 2).DisplayText
                AppStartup.ActiveWorkItem.Route = .Cells(45, 2).DisplayText
                ' Built from the DateText cell, as in the other layout.
                AppStartup.ActiveWorkItem.DateStamp = Strings.Left(.Cells(31, 2).DisplayText, 4) & Strings.Right(.Cells(31, 2).DisplayText, 2)
                AppStartup.ActiveWorkItem.Reason = .Cells(47, 2).DisplayText
                AppStartup.ActiveWorkItem.Mode = .Cells(48, 2).DisplayText
                AppStartup.ActiveWorkItem.Channel = .Cells(49, 2).DisplayText
                AppStartup.ActiveWorkItem.Segment = .Cells(50, 2).DisplayText
                AppStartup.ActiveWorkItem.Tier = .Cells(51, 2).DisplayText
                AppStartup.ActiveWorkItem.Group = .Cells(52, 2).DisplayText
                AppStartup.ActiveWorkItem.Batch = .Cells(58, 2).DisplayText
                ' The volume comes from E11, outside the main column B.
                AppStartup.ActiveWorkItem.Volume = Val(.Cells(10, 5).DisplayText)
                AppStartup.ActiveWorkItem.Serial = .Cells(15, 3).DisplayText
                AppStartup.ActiveWorkItem.Lot = .Cells(18, 3).DisplayText
                AppStartup.ActiveWorkItem.Pallet = .Cells(20, 3).DisplayText
                AppStartup.ActiveWorkItem.Length2 = .Cells(12, 5).DisplayText
                ' A blank, zero or non-numeric E13 yields 0 from Val, so the factor defaults to 1.
                ' A value such as "2.5" sets it to 2.5.
                If Val(Trim(.Cells(12, 5).DisplayText)) > 0 Then
                    RowCounter.Factor = Val(.Cells(12, 5).DisplayText)
                Else
                    RowCounter.Factor = 1
                End If
                If Trim(.Cells(22, 5).DisplayText) <> "" Then
                    ' Cleared first. A value of exactly 20 characters is used as is. Shorter
                    ' values are left-padded. Longer ones match neither branch and leave it empty.
                    GetHashValueConsolidated = ""
                    If Len(Trim(.Cells(22, 5).DisplayText)) = 20 Then
                        GetHashValueConsolidated = Trim(.Cells(22, 5).DisplayText)
                    ElseIf Len(Trim(.Cells(22, 5).DisplayText)) < 20 Then
                        ' The loop runs once for each missing character. A seven-character value
                        ' runs it 13 times, prepending the ReadString(21330) string each time. The
                        ' count is based on the displayed text, but the text appended afterwards
                        ' comes from the cell's underlying value.
                        For i = 1 To 20 - Len(Trim(.Cells(22, 5).DisplayText))
                            GetHashValueConsolidated = StringDecoder.ReadString(21330) & GetHashValueConsolidated
                        Next
                        GetHashValueConsolidated &= Trim(.Cells(22, 5).Value.ToString())
                    End If
                Else
                    GetHashValueConsolidated = ""
                End If
                ' A nonblank E25 replaces any ErrorText already set; a blank cell leaves the
                ' existing value alone.
                If Trim(.Cells(24, 5).DisplayText) <> "" Then
                    AppStartup.ErrorText = .Cells(24, 5).DisplayText
                End If
            Else
                ' In the second layout, ReportName is C2's own text. Heading comes from B1, which
                ' the first layout uses for its own heading cell.
                AppStartup.ActiveWorkItem.ReportName = .Cells(1, 2).DisplayText
                AppStartup.ActiveWorkItem.Heading = .Cells(0, 1).DisplayText
                If Trim(.Cells(1, 1).DisplayText) = "" Then
                    AppStartup.ActiveWorkItem.Name2 = StringDecoder.ReadString(65482)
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
                AppStartup.ActiveWorkItem.Stamp = Strings.Left(.Cells(28, 1).DisplayText, 4) & Strings.Right(.Cells(28, 1).DisplayText, 2)
                AppStartup.ActiveWorkItem.Date = .Cells(29, 1).DisplayText
                AppStartup.ActiveWorkItem.DateText = .Cells(30, 1).DisplayText
                AppStartup.ActiveWorkItem.Quantity = .Cells(31, 1).DisplayText
                AppStartup.ActiveWorkItem.Amount = CDbl(.Cells(32, 1).DisplayText)
                AppStartup.ActiveWorkItem.Tax = CDbl(.Cells(33, 1).DisplayText)
                AppStartup.ActiveWorkItem.Discount = CDbl(.Cells(34, 1).DisplayText)
                AppStartup.ActiveWorkItem.Total = CDbl(.Cells(35, 1).DisplayText)
                AppStartup.ActiveWorkItem.Currency = .Cells(36, 1).DisplayText
                AppStartup.ActiveWorkItem.Terms = .Cells(37, 1).DisplayText
                ' Method and Route read the cell's underlying value rather than its formatted
                ' display text, so number or date formatting on these cells is not applied.
                AppStartup.ActiveWorkItem.Method = .Cells(38, 1).Value.ToString()
                AppStartup.ActiveWorkItem.Carrier = .Cells(39, 1).DisplayText
                AppStartup.ActiveWorkItem.Weight = Val(.Cells(40, 1).DisplayText)
                AppStartup.ActiveWorkItem.Destination = .Cells(43, 1).DisplayText
                AppStartup.ActiveWorkItem.Route = .Cells(44, 1).Value.ToString()
                AppStartup.ActiveWorkItem.DateStamp = Strings.Left(.Cells(30, 1).DisplayText, 4) & Strings.Right(.Cells(30, 1).DisplayText, 2)
                AppStartup.ActiveWorkItem.Reason = .Cells(46, 1).DisplayText
                AppStartup.ActiveWorkItem.Mode = .Cells(47, 1).DisplayText
                AppStartup.ActiveWorkItem.Channel = .Cells(48, 1).DisplayText
                AppStartup.ActiveWorkItem.Segment = .Cells(49, 1).DisplayText
                AppStartup.ActiveWorkItem.Tier = .Cells(50, 1).DisplayText
                AppStartup.ActiveWorkItem.Group = .Cells(51, 1).DisplayText
                AppStartup.ActiveWorkItem.Batch = .Cells(57, 1).DisplayText
                ' The second layout reads volume from D10 and the extra fields from column C, one
                ' row and column up from the first layout.
                AppStartup.ActiveWorkItem.Volume = Val(.Cells(9, 4).DisplayText)
                AppStartup.ActiveWorkItem.Serial = .Cells(14, 2).DisplayText
                AppStartup.ActiveWorkItem.Lot = .Cells(17, 2).DisplayText
                AppStartup.ActiveWorkItem.Pallet = .Cells(19, 2).DisplayText
                AppStartup.ActiveWorkItem.Length2 = .Cells(11, 4).DisplayText
                ' Unlike the first layout, a blank cell gives a factor of 0, not 1. Nonblank text
                ' first has every occurrence of the ReadString(21327) string removed, then Val
                ' reads its leading number.
                If Len(Trim(.Cells(11, 4).DisplayText)) > 0 Then
                    RowCounter.Factor = Val(Trim(Replace(.Cells(11, 4).DisplayText, StringDecoder.ReadString(21327), "")))
                Else
                    RowCounter.Factor = 0
                End If
                ' A nonblank L16 supplies ItemType directly. Otherwise the type is chosen by
                ' comparing the upper-cased Code against eight decoded strings.
                If Trim(.Cells(15, 11).DisplayText) <> "" Then
                    ItemType = .Cells(15, 11).DisplayText
                ElseIf UCase(AppStartup.ActiveWorkItem.Code) = StringDecoder.ReadString(34644) Or UCase(AppStartup.ActiveWorkItem.Code) = StringDecoder.ReadString(34677) Or UCase(AppStartup.ActiveWorkItem.Code) = StringDecoder.ReadString(34671) Or UCase(AppStartup.ActiveWorkItem.Code) = StringDecoder.ReadString(34823) Or UCase(AppStartup.ActiveWorkItem.Code) = StringDecoder.ReadString(59294) Or UCase(AppStartup.ActiveWorkItem.Code) = StringDecoder.ReadString(34686) Or UCase(AppStartup.ActiveWorkItem.Code) = StringDecoder.ReadString(34826) Or UCase(AppStartup.ActiveWorkItem.Code) = StringDecoder.ReadString(955) Then
                    ItemType = StringDecoder.ReadString(59297)
                Else
                    ItemType = StringDecoder.ReadString(59304)
                End If
                If Trim(.Cells(21, 4).DisplayText) <> "" Then
                    GetHashValueConsolidated = ""
                    If Len(Trim(.Cells(21, 4).DisplayText)) = 20 Then
                        GetHashValueConsolidated = Trim(.Cells(21, 4).DisplayText)
                    ElseIf Len(Trim(.Cells(21, 4).DisplayText)) < 20 Then
                        ' The padding matches the first layout: the count comes from the length of
                        ' D22's trimmed display text, and then its underlying value is appended.
                        For i = 1 To 20 - Len(Trim(.Cells(21, 4).DisplayText))
                            GetHashValueConsolidated = StringDecoder.ReadString(21330) & GetHashValueConsolidated
                        Next
                        GetHashValueConsolidated &= Trim(.Cells(21, 4).Value.ToString())
                        If GetHashValueConsolidated.Length > 20 Then
                            Dim excess As Integer = GetHashValueConsolidated.Length - 20
                        End If
                    End If
                Else
                    GetHashValueConsolidated = ""
                End If
                ' In this layout, ErrorText is filled from D24 only when it is still empty, so a
                ' message set earlier is kept.
                If AppStartup.ErrorText = "" Then
                    If Trim(.Cells(23, 4).DisplayText) <> "" Then
                        AppStartup.ErrorText = .Cells(23, 4).DisplayText
                    End If
                End If
            End If
        End With
    End Sub
End Class
