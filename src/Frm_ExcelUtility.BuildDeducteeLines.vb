' Turns the deductee rows of one group into separator-delimited text lines, one line per row, and
' writes them out. BuildDeducteeLines selects rows of _sourceTable by AutoID. It copies each value
' through a field of the shared _currentChallan object and appends it to the line, followed by
' TextHelper.FieldSeparator. Finished lines are collected in a StringBuilder that is handed to
' LicenseValidator.LogWriter. Record numbers come from the shared RowCounter, so successive calls
' continue one running sequence, while the position within the group restarts at 1 on each call.
' Several columns depend on the numeric value of financialYear.
Imports System.Data.OleDb
Imports Scripting
Imports System.Data.SqlClient
Imports System.Security.AccessControl
Imports System.Text
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Before reading any row, it points AppStartup.SummarySheet at the "Detailed Reconciliation"
    ''' worksheet and sets _isTemplateLoaded to False, so callers see both changes even when no row
    ''' matches. Each field's meaning comes from its position in the line, so the appends must keep
    ''' their order. Every field, including the last one, is followed by a separator.
    ''' </summary>
    Private Function BuildDeducteeLines(autoId As Double, branchNo As Double, financialYear As String, extraValue As Double) As String
        Dim sw As New System.Text.StringBuilder()
        Dim fso As New FileSystemObject
        Dim output As String

        AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("Detailed Reconciliation")
        Dim rng As Range
        rng = AppStartup.SummarySheet.GetDataRange()
        Me._isTemplateLoaded = False
        Dim lineText As String
        ' rowInGroup starts at 0 on every call and is raised before it is used, so the first
        ' matching row is numbered 1, the second 2, and so on.
        Dim errorValue, rowInGroup As Double
 
        Try


            ' Only rows whose AutoID equals autoId are visited; if none match, the builder stays
            ' empty and no lines are written.
            For Each item As DataRow In _sourceTable.AsEnumerable().Where(Function(x) x.Item("AutoID") = autoId).Select(Function(x) x)

                If item("AutoID") = autoId Then

                lineText = ""
                rowInGroup = rowInGroup + 1

                ' RowCounter.RecordNumber is not reset here, so record numbers carry on from
                ' earlier calls.
                RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                _currentChallan.RowNumber = RowCounter.RecordNumber
                lineText &= _currentChallan.RowNumber & TextHelper.FieldSeparator() 'recno

                _currentChallan.Header = "DeductorType"
                lineText &= _currentChallan.Header & TextHelper.FieldSeparator() '"Deductor Type"

                ' Whatever the trailing note says, this field takes the form's _totalAmount value,
                ' which is the same for every row built in this call.
                _currentChallan.Code = _totalAmount
                lineText &= _currentChallan.Code & TextHelper.FieldSeparator() 'TAN

                _currentChallan.Ordinal = branchNo
                lineText &= _currentChallan.Ordinal & TextHelper.FieldSeparator()   'DeductorBranch

                ' The position within the group is kept on _currentChallan.Quantity, which is also
                ' what the Catch message reports for the row that failed.
                _currentChallan.Quantity = rowInGroup
                Dim crmrw As Integer = CInt(_currentChallan.Quantity)
                lineText &= _currentChallan.Quantity & TextHelper.FieldSeparator() 'Row End

                _currentChallan.StatusText = "I"  'CHECH RECORD TYPE     
                lineText &= _currentChallan.StatusText & TextHelper.FieldSeparator() 'INDICATE RECORD TYPE'

                _currentChallan.ShortCode = ""
                ' The field is BookEntryDate formatted to width 9 when the status is Rectified,
                ' Complied or Other Status, or when the date is not blank; otherwise it is empty.
                ' For example, status "Pending" with a blank date gives an empty field.
                If (Trim(item("BCTDeducteetStatus")) = "Rectified" Or Trim(item("BCTDeducteetStatus")) = "Complied" Or Trim(item("BCTDeducteetStatus")) = "Other Status") Then
                    _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(item("BookEntryDate"), 9)
                ElseIf Len(Trim(item("BookEntryDate"))) > 0 Then
                    _currentChallan.ShortCode = AppStartup.FormatAmountToWidth(item("BookEntryDate"), 9)
                Else
                    _currentChallan.ShortCode = ""
                End If
                lineText &= _currentChallan.ShortCode & TextHelper.FieldSeparator() 'BookEntryDate

                _currentChallan.Description = item("Section")
                lineText &= _currentChallan.Description & TextHelper.FieldSeparator() 'Section 1007


                _currentChallan.Name2 = ""
                lineText &= _currentChallan.Name2 & TextHelper.FieldSeparator() 'FeeType


                _currentChallan.Owner = Trim(item("BCTDeducteetStatus"))
                lineText &= _currentChallan.Owner & TextHelper.FieldSeparator() 'DeductteeStatus


                _currentChallan.Notes = ""
                lineText &= _currentChallan.Notes & TextHelper.FieldSeparator() 'DeducteeType



                ' Val reads only the leading digits, so "2010-11" gives 2010 and this second date
                ' field is filled (width 10), while "2009-10" gives 2009 and leaves it empty.
                If Val(financialYear) > 2009 Then

                    If (Trim(item("BCTDeducteetStatus")) = "Rectified" Or Trim(item("BCTDeducteetStatus")) = "Complied" Or Trim(item("BCTDeducteetStatus")) = "Other Status") Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(item("BookEntryDate"), 10)
                    ElseIf Len(Trim(item("BookEntryDate"))) > 0 Then
                        _currentChallan.Tag = AppStartup.FormatAmountToWidth(item("BookEntryDate"), 10)
                    Else
                        _currentChallan.Tag = ""
                    End If

                Else
                    _currentChallan.Tag = ""
                End If

                lineText &= _currentChallan.Tag & TextHelper.FieldSeparator() 'BookEntryDate


                _currentChallan.Reference = item("SectioncParser")
                lineText &= _currentChallan.Reference & TextHelper.FieldSeparator() 'SectionCparser

                ' FormatNumber with 2 decimals, a leading zero and no grouping turns "1234.5" into
                ' "1234.50". Val maps a non-numeric cell to 0, giving "0.00".
                _currentChallan.Weight = FormatNumber(Val(item("AmtpaidorCreditedBeforeDeduction")), 2, vbTrue, vbFalse, vbFalse)
                lineText &= _currentChallan.Weight & TextHelper.FieldSeparator() 'Amtpaid'

                _currentChallan.Width2 = FormatNumber(Val(item("Totalamt")), 2, vbTrue, vbFalse, vbFalse)
                lineText &= _currentChallan.Width2 & TextHelper.FieldSeparator() 'Totalamt'

                _currentChallan.Height = FormatNumber(Val(item("tdsHeldAsPerReturnforThisDeductee")), 2, vbTrue, vbFalse, vbFalse)
                lineText &= _currentChallan.Height & TextHelper.FieldSeparator() 'Tds as per return for Deducete'


                _currentChallan.Total = FormatNumber(Val(item("LateDeductionFee")), 2, vbTrue, vbFalse, vbFalse)
                lineText &= _currentChallan.Total & TextHelper.FieldSeparator() 'Late Deduction Fee'

                _currentChallan.Discount = ""
                lineText &= _currentChallan.Discount & TextHelper.FieldSeparator() 'Amt Recod in TRACES'

                _currentChallan.Tax = FormatNumber(Val(item("TotalAmountRecoveredfromDeductee")), 2, vbTrue, vbFalse, vbFalse)
                lineText &= _currentChallan.Tax & TextHelper.FieldSeparator() 'Amt Recod in TRACES'

                _currentChallan.Subtotal = ""
                lineText &= _currentChallan.Subtotal & TextHelper.FieldSeparator() 'physical Presentation'


                _currentChallan.Remarks = ""
                lineText &= _currentChallan.Remarks & TextHelper.FieldSeparator() 'DemandAmount'

              

                ' This value is not passed through Val, so the cell must already convert to a
                ' number for FormatNumber to succeed; otherwise the Catch is reached.
                _currentChallan.Rate = FormatNumber(item("RecoveryAmount"), 2, vbTrue, vbFalse, vbFalse)
                lineText &= _currentChallan.Rate & TextHelper.FieldSeparator() 'RecoveryAmount

                _currentChallan.DueDate = FormatDateKey(item("ApplicablePeriodFromdatecParser"))
                lineText &= _currentChallan.DueDate & TextHelper.FieldSeparator() 'ApplicablePeriodFromdatecParser

                ' The statutory-from date is written only when the formatted late fee is positive:
                ' "150.00" gives 150 and fills the date, while "0.00" leaves it empty.
                If Val(_currentChallan.Total) > 0 Then
                    _currentChallan.StartDate = FormatDateKey("" & item("StatutoryDueFeeFrom"))
                Else
                    _currentChallan.StartDate = ""
                End If

                lineText &= _currentChallan.StartDate & TextHelper.FieldSeparator() 'StatutoryDueFeeFrom


                _currentChallan.EndDate = FormatDateKey("" & item("StatutoryDueFeeTo"))
                lineText &= _currentChallan.EndDate & TextHelper.FieldSeparator() 'StatutoryDueFeeTo

                ' When AppStartup.DownloadUrl holds exactly this literal, the interest column is
                ' empty; otherwise InterestAmount is written with 4 decimals.
                If AppStartup.DownloadUrl = "cPARSER Generated After Processing" Then
                    _currentChallan.Category = ""
                Else
                    _currentChallan.Category = FormatNumber(item("InterestAmount"), 4, vbTrue, vbFalse, vbFalse)
                End If
                lineText &= _currentChallan.Category & TextHelper.FieldSeparator() 'InterestAmount


                _currentChallan.Channel = ""
                lineText &= _currentChallan.Channel & TextHelper.FieldSeparator()


                ' Unlike the Val checks, this comparison converts financialYear to a number
                ' implicitly, so it needs a plain numeric string such as "2012". A value that does
                ' not convert throws and ends in the Catch.
                If financialYear > 2012 Then
                    _currentChallan.Region = ""
                Else
                    _currentChallan.Region = item("interestAmount")
                End If
                lineText &= _currentChallan.Region & TextHelper.FieldSeparator() 'interestAmount


                _currentChallan.Prefix = ""
                lineText &= _currentChallan.Prefix & TextHelper.FieldSeparator() 'RemarksStatusIDStr

                ' After 2009, FilingStatus is written as stored. Up to 2009, a trimmed value of
                ' "NA" becomes empty and any other value is kept.
                If financialYear > 2009 Then
                    _currentChallan.Unit = item("FilingStatus")   'FilingStatusKept
                Else
                    If Trim(item("FilingStatus")) = "NA" Then
                        _currentChallan.Unit = ""
                    Else
                        _currentChallan.Unit = item("FilingStatus")   'FilingStatusKept
                    End If
                End If


                lineText &= _currentChallan.Unit & TextHelper.FieldSeparator() 'FilingStatus



                _currentChallan.Suffix = ""  'DateStatusIDStr
                lineText &= _currentChallan.Suffix & TextHelper.FieldSeparator()

                _currentChallan.Comment = ""
                lineText &= _currentChallan.Comment + TextHelper.FieldSeparator()

                ' For years after 2012, this column is "NO" when the trimmed interestAmount cell
                ' equals "Regular" and "YES" otherwise, and the next column carries
                ' DelayedFilingDate. Earlier years leave both columns empty.
                If Val(financialYear) > 2012 Then
                    If (Trim(item("interestAmount")) = "Regular") Then
                        _currentChallan.Phone = Trim("NO")
                    Else
                        _currentChallan.Phone = Trim("YES")
                    End If
                    _currentChallan.Email = item("DelayedFilingDate")
                Else
                    _currentChallan.Phone = ""
                    _currentChallan.Email = ""
                End If

                lineText &= _currentChallan.Phone & TextHelper.FieldSeparator()

                lineText &= _currentChallan.Email & TextHelper.FieldSeparator()

                ' Country is set here but appended only after Zip, so the column order follows the
                ' append lines, not these assignments.
                _currentChallan.Street = ""
                _currentChallan.City = ""
                _currentChallan.Zip = ""
                _currentChallan.Country = ""

                lineText &= _currentChallan.Street & TextHelper.FieldSeparator() 'AcknowldgementKey
                lineText &= _currentChallan.City & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Zip & TextHelper.FieldSeparator() 'InterestLateFeeRemarksIDstr

                _currentChallan.Note = ""
                _currentChallan.Fax = ""
                _currentChallan.Website = ""
                _currentChallan.Mobile = ""
                _currentChallan.Landline = "" 'NA
                _currentChallan.Department = "" 'NA
                _currentChallan.Title = "" 'NA
                _currentChallan.Salutation = "" 'NA

                _currentChallan.Nickname = ""
                _currentChallan.Alias = ""
                _currentChallan.Gender = ""
                _currentChallan.Nationality = ""
                _currentChallan.Occupation = ""
                _currentChallan.Employer = ""
                _currentChallan.Memo = ""

                lineText &= _currentChallan.Country & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Note & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Fax & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Website & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Mobile & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Landline & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Department & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Title & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Salutation & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Nickname & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Alias & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Gender & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Nationality & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Occupation & TextHelper.FieldSeparator()
                lineText &= _currentChallan.Employer & TextHelper.FieldSeparator()
                ' The line, ending with its trailing separator, is passed whole through
                ' xplaceHidetxt before the newline is added, so the newline itself is not part of
                ' that call.
                lineText = xplaceHidetxt(lineText & _currentChallan.Memo & TextHelper.FieldSeparator()) & System.Environment.NewLine
                sw.Append(lineText)

                End If
            Next


            ' All lines built in this call are handed to the writer in one go, after the loop and
            ' before the builder is cleared.
            LicenseValidator.LogWriter.Write(sw)
            sw.Clear()
            output = sw.ToString()


        Catch ex As Exception
            ' Any exception stops the loop and shows errorValue, the running record number and the
            ' failing row's position in the group. The output variable is not assigned on this
            ' path, so the function returns Nothing.
            MsgBox(errorValue & " Error is" & RowCounter.RecordNumber & " Row No is ===>" & _currentChallan.Quantity)
        End Try

        Return output
    End Function


End Class
