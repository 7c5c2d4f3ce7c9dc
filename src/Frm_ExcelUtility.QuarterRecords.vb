' Turns the rows of one quarter from _sourceTable into fixed-layout text records, one value per
' line, and hands them in batches to Activation.LicenseValidator.LogWriter. BuildReport walks the
' quarter's rows in SrNo order and fills the shared _currentChallan object field by field. It
' joins those fields into a block that xplaceHidetxt transforms before the block is buffered. A
' record number kept in Activation.RowCounter grows with every row and is not reset here, so
' numbering carries over between calls.
Imports WatiN.Core

Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports Scripting
Imports Microsoft.Win32
Imports System.Text
Imports ExtExpress
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns whatever is still buffered after the last flush; QtrNo selects the rows and Itemcode
    ''' is written as the fourth line of each record.
    ''' </summary>
    Private Function BuildReport(ByVal QtrNo As Double, ByVal Itemcode As Double) As String
        Dim Result As String
        Dim Str As String = ""
        Dim sb As New System.Text.StringBuilder
        Dim FSO As New Scripting.FileSystemObject
        ' Counts records appended since the last flush and drives the batching below.
        Dim dcc As Double
        Try
            Dim quarterView As New DataView(_sourceTable)
            quarterView.RowFilter = " Quarter = " & QtrNo & ""
            Dim dr As DataRow
            ' Select applies the Quarter filter and sorts by SrNo; with QtrNo = 2 the filter
            ' expression becomes "Quarter = 2".
            For Each dr In _sourceTable.Select(" Quarter = " & QtrNo & "", "SrNo")
                ' Column 3 is compared to QtrNo again, so a row is only written when that column
                ' equals the requested quarter.
                If dr.Item(3) = QtrNo Then
                    Str = ""
                    ' The counter lives on Activation.RowCounter, so a second call continues from
                    ' the last number instead of starting at 1.
                    Activation.RowCounter.RecordNumber += 1
                    _currentChallan.RowNumber = CStr(Activation.RowCounter.RecordNumber)
                    Str = Str & _currentChallan.RowNumber & vbCrLf
                    Str = Str & _currentChallan.Header & vbCrLf
                    ' Every record in one call carries the same _totalAmount text and the same
                    ' Itemcode text, e.g. an Itemcode of 3 gives "3".
                    _currentChallan.Code = CStr(_totalAmount)
                    Str = Str & _currentChallan.Code & vbCrLf
                    _currentChallan.Ordinal = CStr(Itemcode)
                    Str = Str & _currentChallan.Ordinal & vbCrLf
                    _currentChallan.Quantity = CStr(dr.Item(4))
                    Str = Str & _currentChallan.Quantity & vbCrLf
                    _currentChallan.StatusText = ""
                    Str = Str & _currentChallan.StatusText & vbCrLf
                    _currentChallan.ShortCode = ""
                    Str = Str & _currentChallan.ShortCode & vbCrLf
                    _currentChallan.Description = ""
                    Str = Str & _currentChallan.Description & vbCrLf
                    _currentChallan.Name2 = ""
                    Str = Str & _currentChallan.Name2 & vbCrLf
                    ' Concatenating with "" turns a DBNull BankName into an empty string before it
                    ' is upper-cased.
                    _currentChallan.Owner = CStr(UCase("" & dr.Item("BankName")))
                    Str = Str & _currentChallan.Owner & vbCrLf
                    _currentChallan.Notes = ""
                    Str = Str & _currentChallan.Notes & vbCrLf
                    _currentChallan.Tag = ""
                    Str = Str & _currentChallan.Tag & vbCrLf
                    _currentChallan.Reference = ""
                    Str = Str & _currentChallan.Reference & vbCrLf
                    _currentChallan.Weight = ""
                    Str = Str & _currentChallan.Weight & vbCrLf
                    _currentChallan.Width2 = ""
                    Str = Str & _currentChallan.Width2 & vbCrLf
                    _currentChallan.Height = ""
                    Str = Str & _currentChallan.Height & vbCrLf
                    _currentChallan.Total = ""
                    Str = Str & _currentChallan.Total & vbCrLf
                    ' FormatNumber keeps two decimals with a leading zero, no grouping and no
                    ' parentheses: "1234.5" becomes "1234.50", and an empty or non-numeric cell
                    ' gives Val 0, so "0.00".
                    _currentChallan.Discount = FormatNumber(Val("" & dr.Item(18)), 2, TriState.True, TriState.False, TriState.False)
                    Str = Str & _currentChallan.Discount & vbCrLf
                    _currentChallan.Tax = ""
                    Str = Str & _currentChallan.Tax & vbCrLf
                    _currentChallan.Subtotal = FormatNumber(Val("" & dr.Item(21)), 2, TriState.True, TriState.False, TriState.False)
                    Str = Str & _currentChallan.Subtotal & vbCrLf
                    _currentChallan.Remarks = ""
                    Str = Str & _currentChallan.Remarks & vbCrLf
                    _currentChallan.Rate = ""
                    Str = Str & _currentChallan.Rate & vbCrLf
                    _currentChallan.DueDate = ""
                    Str = Str & _currentChallan.DueDate & vbCrLf
                    _currentChallan.StartDate = ""
                    Str = Str & _currentChallan.StartDate & vbCrLf
                    _currentChallan.EndDate = ""
                    Str = Str & _currentChallan.EndDate & vbCrLf
                    _currentChallan.Category = ""
                    Str = Str & _currentChallan.Category & vbCrLf
                    _currentChallan.Channel = ""
                    Str = Str & _currentChallan.Channel & vbCrLf
                    _currentChallan.Region = ""
                    Str = Str & _currentChallan.Region & vbCrLf
                    _currentChallan.Prefix = ""
                    Str = Str & _currentChallan.Prefix & vbCrLf
                    _currentChallan.Unit = ""
                    Str = Str & _currentChallan.Unit & vbCrLf
                    _currentChallan.Suffix = ""
                    Str = Str & _currentChallan.Suffix & vbCrLf
                    _currentChallan.Comment = ""
                    Str = Str & _currentChallan.Comment & vbCrLf
                    ' From here on each field carries its own line break, so the concatenation in
                    ' the block's last statement needs no separators between these fields.
                    _currentChallan.Phone = "" & vbCrLf
                    _currentChallan.Email = "" & vbCrLf
                    _currentChallan.Street = "" & vbCrLf
                    _currentChallan.City = "" & vbCrLf
                    _currentChallan.Zip = "" & vbCrLf
                    _currentChallan.Country = "" & vbCrLf
                    _currentChallan.Note = "" & vbCrLf
                    _currentChallan.Fax = "" & vbCrLf
                    _currentChallan.Website = "" & vbCrLf
                    _currentChallan.Mobile = "" & vbCrLf
                    _currentChallan.Landline = "" & vbCrLf
                    _currentChallan.Department = "" & vbCrLf
                    _currentChallan.Title = "" & vbCrLf
                    _currentChallan.Salutation = "" & vbCrLf
                    _currentChallan.Nickname = "" & vbCrLf
                    _currentChallan.Alias = "" & vbCrLf
                    _currentChallan.Gender = "" & vbCrLf
                    _currentChallan.Nationality = "" & vbCrLf
                    _currentChallan.Occupation = "" & vbCrLf
                    _currentChallan.Employer = "" & vbCrLf
                    _currentChallan.Memo = "" & vbCrLf
                    ' The whole block, including the trailing empty lines, passes through
                    ' xplaceHidetxt before a final Environment.NewLine closes the record.
                    Str = xplaceHidetxt(Str & _currentChallan.Phone & _currentChallan.Email & _currentChallan.Street & _currentChallan.City & _currentChallan.Zip & _currentChallan.Country & _currentChallan.Note & _currentChallan.Fax & _currentChallan.Website & _currentChallan.Mobile & _currentChallan.Landline & _currentChallan.Department & _currentChallan.Title & _currentChallan.Salutation & _currentChallan.Nickname & _currentChallan.Alias & _currentChallan.Gender & _currentChallan.Nationality & _currentChallan.Occupation & _currentChallan.Employer & _currentChallan.Memo) & Environment.NewLine

                    sb.Append(Str)
                    ' The check runs before the increment, so the first flush happens on the
                    ' 10001st record and writes 10001 records; after that each flush writes 10000.
                    If dcc = 10000 Then
                        dcc = 0
                        Activation.LicenseValidator.LogWriter.Write(sb)
                        sb.Clear()
                    End If
                    dcc = dcc + 1
                End If
            Next
            ' When the loop ends with fewer than 10000 pending records, they are written and the
            ' buffer is cleared, which leaves Result empty; with exactly 10000 pending, nothing is
            ' written and Result holds them.
            If dcc < 10000 Then
                dcc = 0
                Activation.LicenseValidator.LogWriter.Write(sb)
                sb.Clear()
            End If
            Result = sb.ToString
        Catch ex As Exception

        End Try

        ' If an exception is thrown before Result is assigned, it is caught and Nothing is
        ' returned.
        Return Result
    End Function

End Class
