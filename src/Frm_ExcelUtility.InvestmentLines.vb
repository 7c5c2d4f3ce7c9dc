' Builds the tab-separated "Investments" rows of an export from the audit sections held in
' AppStartup.AuditSections. BuildExportText picks the sections whose Code263 equals the given code
' and writes each one into the shared _currentChallan record. It then joins that record's fields
' into one line, passes the line through xplaceHidetxt, and adds the line to the result. The
' running serial in RowCounter.RecordNumber and the contents of _currentChallan carry over between
' calls, so each call continues the numbering and leaves the last matched row in that record.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Text
Imports System.Management
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns one line per matching section, joined in array order, or an empty string when
    ''' nothing matches; matchCode is compared with Code263 by numeric equality, and ordinal is
    ''' written unchanged into the fourth column of every row.
    ''' </summary>
    Private Function BuildExportText(ByVal matchCode As Double, ByVal ordinal As Double) As String
        Dim NewLine As String
        Dim sTable As StringBuilder = New StringBuilder()
        Dim objFSO As Scripting.FileSystemObject = New Scripting.FileSystemObject()
        Try
            Dim i As Double
            ' The loop covers every index from 0 to the upper bound, so a single-element array is
            ' still read once; a missing array makes UBound throw, which the Catch below absorbs.
            For i = 0 To UBound(AppStartup.AuditSections)
                If AppStartup.AuditSections(i).Code263 = matchCode Then
                    NewLine = ""
                    ' RecordNumber is not reset here, so serials continue from earlier builds. For
                    ' example, two earlier rows followed by three matches give serials 3, 4 and 5.
                    RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                    _currentChallan.RowNumber = CStr(RowCounter.RecordNumber)
                    NewLine = NewLine & _currentChallan.RowNumber & TextHelper.myTabMain
                    _currentChallan.Header = "Investments"
                    NewLine = NewLine & _currentChallan.Header & TextHelper.myTabMain
                    ' The third column takes the form-level _totalAmount rather than anything from
                    ' the section, so every row built in one call carries the same value there.
                    _currentChallan.Code = CStr(_totalAmount)
                    NewLine = NewLine & _currentChallan.Code & TextHelper.myTabMain
                    _currentChallan.Ordinal = CStr(ordinal)
                    NewLine = NewLine & _currentChallan.Ordinal & TextHelper.myTabMain
                    _currentChallan.Quantity = AppStartup.AuditSections(i).IncomeDesc
                    NewLine = NewLine & _currentChallan.Quantity & TextHelper.myTabMain
                    _currentChallan.StatusText = ""
                    NewLine = NewLine & _currentChallan.StatusText & TextHelper.myTabMain
                    _currentChallan.ShortCode = ""
                    NewLine = NewLine & _currentChallan.ShortCode & TextHelper.myTabMain
                    _currentChallan.Description = ""
                    NewLine = NewLine & _currentChallan.Description & TextHelper.myTabMain
                    _currentChallan.Name2 = ""
                    NewLine = NewLine & _currentChallan.Name2 & TextHelper.myTabMain
                    ' The owner name is upper-cased, so "smith" and "Smith" export identically in
                    ' the tenth column.
                    _currentChallan.Owner = UCase(AppStartup.AuditSections(i).OwnerName)
                    NewLine = NewLine & _currentChallan.Owner & TextHelper.myTabMain
                    _currentChallan.Notes = ""
                    NewLine = NewLine & _currentChallan.Notes & TextHelper.myTabMain
                    _currentChallan.Tag = ""
                    NewLine = NewLine & _currentChallan.Tag & TextHelper.myTabMain
                    _currentChallan.Reference = ""
                    NewLine = NewLine & _currentChallan.Reference & TextHelper.myTabMain
                    _currentChallan.Weight = ""
                    NewLine = NewLine & _currentChallan.Weight & TextHelper.myTabMain
                    _currentChallan.Width2 = ""
                    NewLine = NewLine & _currentChallan.Width2 & TextHelper.myTabMain
                    _currentChallan.Height = ""
                    NewLine = NewLine & _currentChallan.Height & TextHelper.myTabMain
                    _currentChallan.Total = ""
                    NewLine = NewLine & _currentChallan.Total & TextHelper.myTabMain
                    ' Val reads only the leading number of the text and FormatNumber gives two
                    ' decimals, a leading zero, a minus sign for negatives and no grouping, so
                    ' "1234.5" becomes "1234.50", ".5" becomes "0.50" and "abc" becomes "0.00";
                    ' this value is the eighteenth column.
                    _currentChallan.Discount = FormatNumber(CDbl((Val(AppStartup.AuditSections(i).TotalAmnt))), 2, TriState.True, TriState.False, TriState.False)
                    NewLine = NewLine & _currentChallan.Discount & TextHelper.myTabMain
                    _currentChallan.Tax = ""
                    NewLine = NewLine & _currentChallan.Tax & TextHelper.myTabMain
                    ' The own amount is formatted the same way and fills the twentieth column,
                    ' after the empty Tax column.
                    _currentChallan.Subtotal = FormatNumber(CDbl((Val(AppStartup.AuditSections(i).OwnAmnt))), 2, TriState.True, TriState.False, TriState.False)
                    NewLine = NewLine & _currentChallan.Subtotal & TextHelper.myTabMain
                    _currentChallan.Remarks = ""
                    NewLine = NewLine & _currentChallan.Remarks & TextHelper.myTabMain
                    _currentChallan.Rate = ""
                    NewLine = NewLine & _currentChallan.Rate & TextHelper.myTabMain
                    _currentChallan.DueDate = ""
                    NewLine = NewLine & _currentChallan.DueDate & TextHelper.myTabMain
                    _currentChallan.StartDate = ""
                    NewLine = NewLine & _currentChallan.StartDate & TextHelper.myTabMain
                    _currentChallan.EndDate = ""
                    NewLine = NewLine & _currentChallan.EndDate & TextHelper.myTabMain
                    _currentChallan.Category = ""
                    NewLine = NewLine & _currentChallan.Category & TextHelper.myTabMain
                    _currentChallan.Channel = ""
                    NewLine = NewLine & _currentChallan.Channel & TextHelper.myTabMain
                    _currentChallan.Region = ""
                    NewLine = NewLine & _currentChallan.Region & TextHelper.myTabMain
                    _currentChallan.Prefix = ""
                    NewLine = NewLine & _currentChallan.Prefix & TextHelper.myTabMain
                    _currentChallan.Unit = ""
                    NewLine = NewLine & _currentChallan.Unit & TextHelper.myTabMain
                    _currentChallan.Suffix = ""
                    NewLine = NewLine & _currentChallan.Suffix & TextHelper.myTabMain
                    _currentChallan.Comment = ""
                    NewLine = NewLine & _currentChallan.Comment & TextHelper.myTabMain
                    ' From here on, each field stores its own trailing tab and is not added to
                    ' NewLine immediately, because the fifteen fields are joined in one expression
                    ' below.
                    _currentChallan.Phone = "" & TextHelper.myTabMain
                    _currentChallan.Email = "" & TextHelper.myTabMain
                    _currentChallan.Street = "" & TextHelper.myTabMain
                    _currentChallan.City = "" & TextHelper.myTabMain
                    _currentChallan.Zip = "" & TextHelper.myTabMain
                    _currentChallan.Country = "" & TextHelper.myTabMain
                    _currentChallan.Note = "" & TextHelper.myTabMain
                    _currentChallan.Fax = "" & TextHelper.myTabMain
                    _currentChallan.Website = "" & TextHelper.myTabMain
                    _currentChallan.Mobile = "" & TextHelper.myTabMain
                    _currentChallan.Landline = "" & TextHelper.myTabMain
                    _currentChallan.Department = "" & TextHelper.myTabMain
                    _currentChallan.Title = "" & TextHelper.myTabMain
                    _currentChallan.Salutation = "" & TextHelper.myTabMain
                    _currentChallan.Nickname = "" & TextHelper.myTabMain
                    ' The finished line has 47 tab-terminated fields, so it ends in a tab before
                    ' the line break; the tag stripping runs over the whole line, including fields
                    ' taken from the section.
                    NewLine = xplaceHidetxt(NewLine & _currentChallan.Phone & _currentChallan.Email & _currentChallan.Street & _currentChallan.City & _currentChallan.Zip & _currentChallan.Country & _currentChallan.Note & _currentChallan.Fax & _currentChallan.Website & _currentChallan.Mobile & _currentChallan.Landline & _currentChallan.Department & _currentChallan.Title & _currentChallan.Salutation & _currentChallan.Nickname) & Environment.NewLine

                    sTable.Append(NewLine)
                End If
            Next
            ' The result is set only after the loop ends, so when any step throws, the Catch
            ' leaves the function returning Nothing and any rows already built are discarded.
            BuildExportText = sTable.ToString

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Removes every occurrence of "&lt;password&gt;", then "&lt;/password&gt;", then
    ''' "&lt;phtxt&gt;", leaving all other text as it was; for example,
    ''' "a&lt;phtxt&gt;b&lt;/password&gt;" becomes "ab".
    ''' </summary>
    Public Function xplaceHidetxt(ByVal WhatStr As String) As String
        xplaceHidetxt = Replace(Replace(Replace((WhatStr), "<password>", ""), "</password>", ""), "<phtxt>", "")

    End Function
    ''' <summary>
    ''' The parameter is passed ByVal, so clearing it changes only the local copy and leaves the
    ''' caller's string untouched; no return value is assigned, so the function returns Nothing.
    ''' </summary>
    Private Function ClearText(ByVal complainSTR As String) As String
        complainSTR = vbNullString

    End Function

End Class
