' Copies the header and summary values of the consolidated worksheet shown in SpreadsheetControl1
' into AppStartup.ActiveWorkItem. It also derives RowCounter.Factor, GetHashValueConsolidated and
' AppStartup.ErrorText from a few cells in columns D to F. The single method first points
' AppStartup.SourceWorkbook and AppStartup.DataSheet at that document and sheet. It then picks one
' of two fixed cell layouts by testing cell C2. Both layouts fill nearly the same fields in the
' same order, but the second mostly sits one row higher and one column further left. Every value
' is read as display text, so cell number formatting shapes what gets stored.
Imports System.Text.RegularExpressions

Imports DevExpress.Spreadsheet
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Cell indexes here are zero-based row and column pairs, so Cells(1, 2) is C2. Nothing is
    ''' returned; every result lands in shared state on AppStartup, RowCounter and
    ''' GetHashValueConsolidated, so this must run before anything reads those values for the
    ''' current sheet.
    ''' </summary>
    Private Sub ImportSpreadsheetValues()
        Dim d As Integer

        ' The workbook and sheet are kept on AppStartup rather than in locals, so the sheet chosen
        ' here stays reachable after the method returns.
        AppStartup.SourceWorkbook = SpreadsheetControl1.Document
        AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(RevTDS_ConsolidatedSheetName)
        Dim LastRowOfData = AppStartup.DataSheet.GetDataRange().BottomRowIndex
        With AppStartup.DataSheet
            ' Layout test: when C2 holds RevTDS_ConsolidatedSheetNameLimit, the values are read
            ' from column C starting at C3. Otherwise they come from column B starting at B2, and
            ' C2 itself becomes ReportName.
            If .Cells(1, 2).DisplayText = RevTDS_ConsolidatedSheetNameLimit Then
                AppStartup.ActiveWorkItem.ReportName = RevTDS_ConsolidatedSheetNameLimit
                AppStartup.ActiveWorkItem.Heading = .Cells(1, 1).DisplayText
                ' A blank or all-space cell stores RevTDS_BlankDate in place of empty text.
                If Trim(.Cells(2, 2).DisplayText) = "" Then
                    AppStartup.ActiveWorkItem.Name2 = RevTDS_BlankDate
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
                ' Only this layout trims and upper-cases Code, so ' ab1 ' becomes 'AB1' here; the
                ' other layout stores the display text unchanged.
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
                AppStartup.ActiveWorkItem.Extra = .Cells(27, 2).DisplayText
                AppStartup.ActiveWorkItem.Period = .Cells(28, 2).DisplayText
                ' Stamp joins the first four and last two characters of C30, so '1234-56' gives
                ' '123456'. Left and Right return text shorter than four characters whole, so 'AB'
                ' gives 'ABAB', and an empty cell gives an empty Stamp.
                AppStartup.ActiveWorkItem.Stamp = Strings.Left(.Cells(29, 2).DisplayText, 4) & Strings.Right(.Cells(29, 2).DisplayText, 2)
                ' DateStamp is shortened from the row 32 cell, while DateText keeps that cell's
                ' full text.
                AppStartup.ActiveWorkItem.Date = .Cells(30, 2).DisplayText
                AppStartup.ActiveWorkItem.DateText = .Cells(31, 2).DisplayText
                AppStartup.ActiveWorkItem.Quantity = .Cells(32, 2).DisplayText
                ' CDbl throws InvalidCastException on blank or non-numeric text, so these four
                ' cells must hold numbers for the import to finish. Unlike Val, it follows the
                ' current culture's number format.
                AppStartup.ActiveWorkItem.Amount = CDbl(.Cells(33, 2).DisplayText)
                AppStartup.ActiveWorkItem.Tax = CDbl(.Cells(34, 2).DisplayText)
                AppStartup.ActiveWorkItem.Discount = CDbl(.Cells(35, 2).DisplayText)
                AppStartup.ActiveWorkItem.Total = CDbl(.Cells(36, 2).DisplayText)
                AppStartup.ActiveWorkItem.Currency = .Cells(37, 2).DisplayText
                AppStartup.ActiveWorkItem.Terms = .Cells(38, 2).DisplayText
                AppStartup.ActiveWorkItem.Method = .Cells(39, 2).DisplayText
                AppStartup.ActiveWorkItem.Carrier = .Cells(40, 2).DisplayText
                ' Val never throws: it reads the leading number and ignores the rest, so '12.5 kg'
                ' gives 12.5 and a blank cell gives 0.
                AppStartup.ActiveWorkItem.Weight = Val(.Cells(41, 2).DisplayText)
                ' C43 and C44 are skipped; reading resumes at C45.
                AppStartup.ActiveWorkItem.Destination = .Cells(44, 2).DisplayText
                AppStartup.ActiveWorkItem.Route = .Cells(45, 2).DisplayText
                AppStartup.ActiveWorkItem.DateStamp = Strings.Left(.Cells(31, 2).DisplayText, 4) & Strings.Right(.Cells(31, 2).DisplayText, 2)
                AppStartup.ActiveWorkItem.Reason = .Cells(47, 2).DisplayText
                AppStartup.ActiveWorkItem.Mode = .Cells(48, 2).DisplayText
                AppStartup.ActiveWorkItem.Channel = .Cells(49, 2).DisplayText
                AppStartup.ActiveWorkItem.Segment = .Cells(50, 2).DisplayText
                AppStartup.ActiveWorkItem.Tier = .Cells(51, 2).DisplayText
                AppStartup.ActiveWorkItem.Group = .Cells(52, 2).DisplayText
                ' Batch comes from C59, well below the Group row, while the other layout reads it
                ' straight after Group.
                AppStartup.ActiveWorkItem.Batch = .Cells(58, 2).DisplayText
                ' From here the reads leave column C: Volume from F11, Serial, Lot and Pallet from
                ' D16, D19 and D21, and Length2 as text from F13.
                AppStartup.ActiveWorkItem.Volume = Val(.Cells(10, 5).DisplayText)
                AppStartup.ActiveWorkItem.Serial = .Cells(15, 3).DisplayText
                AppStartup.ActiveWorkItem.Lot = .Cells(18, 3).DisplayText
                AppStartup.ActiveWorkItem.Pallet = .Cells(20, 3).DisplayText
                AppStartup.ActiveWorkItem.Length2 = .Cells(12, 5).DisplayText

                ' RowCounter.Factor falls back to 1 whenever F13 does not start with a positive
                ' number. For example, '3' gives 3, but '0', '-2', blank or 'abc' give 1, so this
                ' layout never leaves the factor at zero or below.
                If Val(Trim(.Cells(12, 5).DisplayText)) > 0 Then
                    RowCounter.Factor = Val(.Cells(12, 5).DisplayText)
                Else
                    RowCounter.Factor = 1
                End If


                ' The reference code is kept at 20 characters: an exact 20-character value is
                ' taken as is, and a shorter one is zero-padded on the left. A blank cell or a
                ' longer value clears GetHashValueConsolidated.
                If Trim(.Cells(22, 5).DisplayText) <> "" Then
                    GetHashValueConsolidated = ""
                    ' Length is tested on the trimmed text, but the exact-20 case assigns the
                    ' untrimmed display text, so surrounding spaces are kept in that case only.
                    If Len(Trim(.Cells(22, 5).DisplayText)) = 20 Then
                        GetHashValueConsolidated = .Cells(22, 5).DisplayText
                    ElseIf Len(Trim(.Cells(22, 5).DisplayText)) < 20 Then
                        ' Each pass prepends one zero to the still-empty result. For example,
                        ' '12345' has 5 characters, so it runs 15 passes and yields fifteen zeros
                        ' followed by 12345.
                        For d = 1 To (20 - Len(Trim(.Cells(22, 5).DisplayText)))
                            GetHashValueConsolidated = "0" + GetHashValueConsolidated
                        Next
                        GetHashValueConsolidated = GetHashValueConsolidated & Trim(.Cells(22, 5).DisplayText)
                    End If
                Else
                    GetHashValueConsolidated = ""
                End If

                ' ErrorText is overwritten only by a non-blank F25; otherwise it keeps whatever it
                ' held before the call.
                If Trim(.Cells(24, 5).DisplayText) <> "" Then
                    AppStartup.ErrorText = .Cells(24, 5).DisplayText
                End If
            Else
                ' In this layout C2 is stored as ReportName, and the heading comes from B1, one
                ' row above where the other layout reads it.
                AppStartup.ActiveWorkItem.ReportName = .Cells(1, 2).DisplayText
                AppStartup.ActiveWorkItem.Heading = .Cells(0, 1).DisplayText
                If Trim(.Cells(1, 1).DisplayText) = "" Then
                    AppStartup.ActiveWorkItem.Name2 = RevTDS_BlankDate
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
                AppStartup.ActiveWorkItem.Extra = .Cells(26, 1).DisplayText
                AppStartup.ActiveWorkItem.Period = .Cells(27, 1).DisplayText
                AppStartup.ActiveWorkItem.Stamp = Strings.Left(.Cells(28, 1).DisplayText, 4) & Strings.Right(.Cells(28, 1).DisplayText, 2)
                ' DateText is not assigned in this layout, so it keeps its earlier value.
                ' DateStamp below is cut from this same B30 cell, whereas the other layout takes
                ' DateStamp and DateText from the row after Date.
                AppStartup.ActiveWorkItem.Date = .Cells(29, 1).DisplayText
                ' B31 is skipped, so Quantity and the amounts that follow sit one row below their
                ' Date cell's neighbour.
                AppStartup.ActiveWorkItem.Quantity = .Cells(31, 1).DisplayText
                AppStartup.ActiveWorkItem.Amount = CDbl(.Cells(32, 1).DisplayText)
                AppStartup.ActiveWorkItem.Tax = CDbl(.Cells(33, 1).DisplayText)
                AppStartup.ActiveWorkItem.Discount = CDbl(.Cells(34, 1).DisplayText)
                AppStartup.ActiveWorkItem.Total = CDbl(.Cells(35, 1).DisplayText)
                AppStartup.ActiveWorkItem.Currency = .Cells(36, 1).DisplayText
                AppStartup.ActiveWorkItem.Terms = .Cells(37, 1).DisplayText
                AppStartup.ActiveWorkItem.Method = .Cells(38, 1).DisplayText
                AppStartup.ActiveWorkItem.Carrier = .Cells(39, 1).DisplayText
                AppStartup.ActiveWorkItem.Weight = Val(.Cells(40, 1).DisplayText)
                AppStartup.ActiveWorkItem.Destination = .Cells(43, 1).DisplayText
                AppStartup.ActiveWorkItem.Route = .Cells(44, 1).DisplayText
                AppStartup.ActiveWorkItem.DateStamp = Strings.Left(.Cells(29, 1).DisplayText, 4) & Strings.Right(.Cells(29, 1).DisplayText, 2)
                AppStartup.ActiveWorkItem.Reason = .Cells(46, 1).DisplayText
                AppStartup.ActiveWorkItem.Mode = .Cells(47, 1).DisplayText
                AppStartup.ActiveWorkItem.Channel = .Cells(48, 1).DisplayText
                AppStartup.ActiveWorkItem.Segment = .Cells(49, 1).DisplayText
                AppStartup.ActiveWorkItem.Tier = .Cells(50, 1).DisplayText
                AppStartup.ActiveWorkItem.Group = .Cells(51, 1).DisplayText
                AppStartup.ActiveWorkItem.Batch = .Cells(52, 1).DisplayText
                ' Volume, Serial, Lot, Pallet and Length2 come from E10, C15, C18, C20 and E12.
                ' Each is one row up and one column left of the other layout's cells.
                AppStartup.ActiveWorkItem.Volume = Val(.Cells(9, 4).DisplayText)
                AppStartup.ActiveWorkItem.Serial = .Cells(14, 2).DisplayText
                AppStartup.ActiveWorkItem.Lot = .Cells(17, 2).DisplayText
                AppStartup.ActiveWorkItem.Pallet = .Cells(19, 2).DisplayText
                AppStartup.ActiveWorkItem.Length2 = .Cells(11, 4).DisplayText

                ' Here any text in E12 counts. TotalManualChallansCaption is removed before Val,
                ' so the caption followed by ' 7' yields 7. A cell holding only the caption, other
                ' non-numeric text, or nothing at all gives 0, unlike the fallback of 1 in the
                ' other layout.
                If Len(Trim(.Cells(11, 4).DisplayText)) > 0 Then
                    RowCounter.Factor = Val(Trim(Replace(.Cells(11, 4).DisplayText, TotalManualChallansCaption, "")))
                Else
                    RowCounter.Factor = 0
                End If


                ' Applies the same 20-character zero-padding rule, read from F15 instead of F23.
                If Trim(.Cells(14, 5).DisplayText) <> "" Then
                    GetHashValueConsolidated = ""
                    If Len(Trim(.Cells(14, 5).DisplayText)) = 20 Then
                        GetHashValueConsolidated = .Cells(14, 5).DisplayText
                    ElseIf Len(Trim(.Cells(14, 5).DisplayText)) < 20 Then
                        For d = 1 To (20 - Len(Trim(.Cells(14, 5).DisplayText)))
                            GetHashValueConsolidated = "0" + GetHashValueConsolidated
                        Next
                        GetHashValueConsolidated = GetHashValueConsolidated & Trim(.Cells(14, 5).DisplayText)
                    End If
                Else
                    GetHashValueConsolidated = ""
                End If

                ' F16 feeds ErrorText under the same keep-if-blank rule.
                If Trim(.Cells(15, 5).DisplayText) <> "" Then
                    AppStartup.ErrorText = .Cells(15, 5).DisplayText
                End If

            End If
        End With
    End Sub

End Class
