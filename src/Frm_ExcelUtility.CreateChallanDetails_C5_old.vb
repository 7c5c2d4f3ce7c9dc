' Builds a block of text with one record per entry of AppStartup.AuditItems. Each record is a line
' of fields joined by TextHelper.Separator(), and it is followed directly by whatever BuildReport
' returns for that entry. Field values come from the audit item, from the form's _totalAmount and
' _recordCounter, and from the active work item's code. Each value is stored on _currentDeductee
' before it is appended, so after the loop _currentDeductee holds the last record's values.
' RowCounter.RecordNumber is shared and rises once per record, so serial numbers continue from
' wherever earlier calls left them.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices.Marshal
Imports System.Text
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors.Controls
Imports Activation


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' AccYear only decides whether the payment-mode field carries Challan_Mode, which happens for
    ''' 2010 and later, or is left empty, as for 2009. The result is assigned only after the loop,
    ''' so any caught exception makes the function return Nothing instead of partial text.
    ''' </summary>
    Public Function CreateChallanDetails_C5_old(ByVal AccYear As Integer) As String
        Try
            Dim strResult As New StringBuilder
            Dim FSO As Scripting.FileSystemObject

            ' The report sheet is looked up by a name read through StringDecoder and kept on
            ' AppStartup, where other code can reach it. CTR_worksheet_Data receives the index of
            ' its last data row.
            AppStartup.ReportSheet = SpreadsheetControl1.Document.Worksheets(StringDecoder.ReadString(29510))
            Dim CTR_worksheet_Data As Integer = AppStartup.ReportSheet.GetDataRange.BottomRowIndex

            FSO = New Scripting.FileSystemObject

            ' UBound returns the highest index, and the loop runs from 0 up to it inclusive. For
            ' example, items indexed 0 to 3 give 3, which produces four records. If AuditItems is
            ' Nothing, UBound throws, and the handler below catches it.
            Dim Total_Challan As Double = UBound(AppStartup.AuditItems, 1)

            For icnt As Double = 0 To Total_Challan

                Dim strChallan As String = ""
                ' The counter is incremented before it is read, so a counter left at 5 gives this
                ' record serial 6.
                RowCounter.RecordNumber += 1
                _currentDeductee.SerialNo = CStr(RowCounter.RecordNumber)

                strChallan = strChallan + _currentDeductee.SerialNo + TextHelper.Separator()
                _currentDeductee.RecordType = StringDecoder.ReadString(927)
                strChallan = strChallan + _currentDeductee.RecordType + TextHelper.Separator()
                ' _totalAmount is not changed inside the loop, so every record in one call carries
                ' the same total.
                _currentDeductee.TotalAmount = CStr(_totalAmount)
                strChallan = strChallan + _currentDeductee.TotalAmount + TextHelper.Separator()
                _currentDeductee.ItemCode = AppStartup.AuditItems(icnt).BSR_Code
                strChallan = strChallan + _currentDeductee.ItemCode + TextHelper.Separator()
                ' Val turns the BSR code text into a number and yields 0 for text that does not
                ' start with digits. CountMatchingRows then returns the count written into this
                ' field.
                _currentDeductee.MatchCount = CStr(CountMatchingRows(Val(AppStartup.AuditItems(icnt).BSR_Code)))
                strChallan = strChallan + _currentDeductee.MatchCount + TextHelper.Separator()
                ' Val("") and Val("0") are both 0, so a blank or zero No_Book_Entries takes the
                ' second flag and a value such as "3" takes the first.
                If Val(AppStartup.AuditItems(icnt).No_Book_Entries) > 0 Then
                    _currentDeductee.BookEntryFlag = StringDecoder.ReadString(955)
                Else
                    _currentDeductee.BookEntryFlag = StringDecoder.ReadString(958)
                End If
                strChallan = strChallan + _currentDeductee.BookEntryFlag + TextHelper.Separator()

                _currentDeductee.Filler1 = ""
                strChallan = strChallan + _currentDeductee.Filler1 + TextHelper.Separator()
                _currentDeductee.Filler2 = ""
                strChallan = strChallan + _currentDeductee.Filler2 + TextHelper.Separator()
                _currentDeductee.Filler3 = ""
                strChallan = strChallan + _currentDeductee.Filler3 + TextHelper.Separator()
                _currentDeductee.Filler4 = ""
                strChallan = strChallan + _currentDeductee.Filler4 + TextHelper.Separator()

                ' KeyPayment is filled only when No_Book_Entries is non-zero and both
                ' Last_KeyPayment and Pay_CIN are non-blank after trimming. For example, 2 entries
                ' with key "X" and a blank CIN gives an empty field.
                If Val(AppStartup.AuditItems(icnt).No_Book_Entries) = 0 Then
                    _currentDeductee.KeyPayment = ""
                ElseIf Len(Trim(AppStartup.AuditItems(icnt).Last_KeyPayment)) > 0 And Trim(AppStartup.AuditItems(icnt).Pay_CIN) = "" Then
                    _currentDeductee.KeyPayment = ""
                ElseIf Len(Trim(AppStartup.AuditItems(icnt).Last_KeyPayment)) > 0 And Len(Trim(AppStartup.AuditItems(icnt).Pay_CIN)) > 0 Then
                    _currentDeductee.KeyPayment = Trim(AppStartup.AuditItems(icnt).Last_KeyPayment)
                Else
                    _currentDeductee.KeyPayment = ""
                End If
                strChallan = strChallan + _currentDeductee.KeyPayment + TextHelper.Separator()

                ' LicenseKey holds the text "True" or "False". For the Challan_Mode read from 958
                ' it is "False" only while _recordCounter is 1. Any other mode resets
                ' _recordCounter to 1 and stores "False".
                If AppStartup.AuditItems(icnt).Challan_Mode = StringDecoder.ReadString(958) Then
                    If _recordCounter = 1 Then
                        AppStartup.LicenseKey = CStr(False)
                    Else
                        AppStartup.LicenseKey = CStr(True)
                    End If
                Else
                    _recordCounter = 1
                    AppStartup.LicenseKey = CStr(False)
                End If

                ' KeyPayment has already been appended above. Clearing it here for these two
                ' work-item codes changes only what is left on _currentDeductee, not the record
                ' text.
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    _currentDeductee.KeyPayment = ""
                Else
                    _currentDeductee.Filler5 = ""
                End If
                strChallan = strChallan + _currentDeductee.Filler5 + TextHelper.Separator()

                ' This branch and the work-item branch below apply the same rule. A non-blank
                ' Last_KeyPayment gives an empty reference. Otherwise a non-blank Pay_CIN gives
                ' the trimmed Pay_Reference. Every other case gives an empty reference.
                If AppStartup.AuditItems(icnt).Challan_Mode = StringDecoder.ReadString(955) Then

                    If Len(Trim(AppStartup.AuditItems(icnt).Last_KeyPayment)) > 0 Then
                        _currentDeductee.PaymentReference = ""
                    ElseIf Len(Trim(AppStartup.AuditItems(icnt).Pay_CIN)) > 0 Then
                        _currentDeductee.PaymentReference = Trim(AppStartup.AuditItems(icnt).Pay_Reference)
                    ElseIf Trim(AppStartup.AuditItems(icnt).Pay_Reference) = "" _
                      And Trim(AppStartup.AuditItems(icnt).Pay_CIN) = "" Then
                        _currentDeductee.PaymentReference = ""
                    Else
                        _currentDeductee.PaymentReference = ""
                    End If

                ElseIf AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then

                    If Len(Trim(AppStartup.AuditItems(icnt).Last_KeyPayment)) > 0 Then
                        _currentDeductee.PaymentReference = ""
                    ElseIf Len(Trim(AppStartup.AuditItems(icnt).Pay_CIN)) > 0 Then
                        _currentDeductee.PaymentReference = Trim(AppStartup.AuditItems(icnt).Pay_Reference)
                    ElseIf Trim(AppStartup.AuditItems(icnt).Pay_Reference) = "" _
                      And Trim(AppStartup.AuditItems(icnt).Pay_CIN) = "" Then
                        _currentDeductee.PaymentReference = ""
                    Else
                        _currentDeductee.PaymentReference = ""
                    End If

                Else
                    ' For all other items the reference is the untrimmed Pay_Reference whenever
                    ' Pay_Online_Cnt has any length. Len of Nothing is 0, so a missing count gives
                    ' an empty field. IIf evaluates both arguments before choosing one.
                    _currentDeductee.PaymentReference = IIf(Len(AppStartup.AuditItems(icnt).Pay_Online_Cnt) > 0, AppStartup.AuditItems(icnt).Pay_Reference, "")
                End If
                strChallan = strChallan + _currentDeductee.PaymentReference + TextHelper.Separator()

                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    _currentDeductee.Filler6 = ""
                Else
                    _currentDeductee.Filler6 = ""
                End If
                strChallan = strChallan + _currentDeductee.Filler6 + TextHelper.Separator()

                ' For these two work-item codes, a padded CIN needs both Pay_CIN and
                ' Last_KeyPayment to be non-blank. For other codes, a non-blank Pay_CIN is enough.
                ' FormatAmountToWidth receives the untrimmed CIN and the width 7.
                If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                    If Len(Trim(AppStartup.AuditItems(icnt).Pay_CIN)) > 0 And Len(Trim(AppStartup.AuditItems(icnt).Last_KeyPayment)) > 0 Then
                        _currentDeductee.PaddedCin = AppStartup.FormatAmountToWidth(AppStartup.AuditItems(icnt).Pay_CIN, 7)
                    Else
                        _currentDeductee.PaddedCin = ""
                    End If
                ElseIf Len(Trim(AppStartup.AuditItems(icnt).Pay_CIN)) > 0 Then
                    _currentDeductee.PaddedCin = AppStartup.FormatAmountToWidth(AppStartup.AuditItems(icnt).Pay_CIN, 7)
                Else
                    _currentDeductee.PaddedCin = ""
                End If
                strChallan = strChallan + _currentDeductee.PaddedCin + TextHelper.Separator()

                _currentDeductee.Filler7 = ""
                strChallan = strChallan + _currentDeductee.Filler7 + TextHelper.Separator()

                ' CDate throws on text that is not a date. The outer handler then abandons the
                ' whole result, not just this record.
                _currentDeductee.DepositDateKey = FormatDateKey(CDate(AppStartup.AuditItems(icnt).Date_Deposit))
                strChallan = strChallan + _currentDeductee.DepositDateKey + TextHelper.Separator()

                _currentDeductee.Filler8 = ""
                strChallan = strChallan + _currentDeductee.Filler8 + TextHelper.Separator()
                _currentDeductee.Filler9 = ""
                strChallan = strChallan + _currentDeductee.Filler9 + TextHelper.Separator()
                _currentDeductee.Filler10 = ""
                strChallan = strChallan + _currentDeductee.Filler10 + TextHelper.Separator()
                _currentDeductee.Filler11 = ""
                strChallan = strChallan + _currentDeductee.Filler11 + TextHelper.Separator()
                _currentDeductee.Filler12 = ""
                strChallan = strChallan + _currentDeductee.Filler12 + TextHelper.Separator()
                _currentDeductee.Filler13 = ""
                strChallan = strChallan + _currentDeductee.Filler13 + TextHelper.Separator()
                _currentDeductee.Filler14 = ""
                strChallan = strChallan + _currentDeductee.Filler14 + TextHelper.Separator()
                _currentDeductee.Filler15 = ""
                strChallan = strChallan + _currentDeductee.Filler15 + TextHelper.Separator()
                _currentDeductee.Filler16 = ""
                strChallan = strChallan + _currentDeductee.Filler16 + TextHelper.Separator()
                _currentDeductee.Filler17 = ""
                strChallan = strChallan + _currentDeductee.Filler17 + TextHelper.Separator()

                ' FormatNumber keeps two decimals and a leading zero and uses no parentheses or
                ' digit grouping. For example, Tot_TV "1234.5" gives "1234.50", and a blank value
                ' gives "0.00".
                _currentDeductee.TvAmount = FormatNumber(Val(AppStartup.AuditItems(icnt).Tot_TV), 2, TriState.True, TriState.False, TriState.False)
                strChallan = strChallan + _currentDeductee.TvAmount + TextHelper.Separator()

                _currentDeductee.Filler18 = ""
                strChallan = strChallan + _currentDeductee.Filler18 + TextHelper.Separator()
                _currentDeductee.Filler19 = ""
                strChallan = strChallan + _currentDeductee.Filler19 + TextHelper.Separator()
                _currentDeductee.Filler20 = ""
                strChallan = strChallan + _currentDeductee.Filler20 + TextHelper.Separator()
                _currentDeductee.Filler21 = ""
                strChallan = strChallan + _currentDeductee.Filler21 + TextHelper.Separator()
                _currentDeductee.Filler22 = ""
                strChallan = strChallan + _currentDeductee.Filler22 + TextHelper.Separator()
                _currentDeductee.Filler23 = ""
                strChallan = strChallan + _currentDeductee.Filler23 + TextHelper.Separator()
                _currentDeductee.Filler24 = ""
                strChallan = strChallan + _currentDeductee.Filler24 + TextHelper.Separator()
                _currentDeductee.Filler25 = ""
                strChallan = strChallan + _currentDeductee.Filler25 + TextHelper.Separator()

                ' Only account years after 2009 carry the challan mode in this field.
                If AccYear > 2009 Then
                    _currentDeductee.PaymentMode = AppStartup.AuditItems(icnt).Challan_Mode
                Else
                    _currentDeductee.PaymentMode = ""

                End If
                strChallan = strChallan + _currentDeductee.PaymentMode + TextHelper.Separator()

                _currentDeductee.Filler26 = ""
                strChallan = strChallan + _currentDeductee.Filler26 + TextHelper.Separator()

                ' Each trailer adds one more separator. xplaceHidetxt runs on the whole line after
                ' each trailer is added, so the second call works on the output of the first. The
                ' line ends with the platform's newline.
                _currentDeductee.Trailer1 = TextHelper.Separator() & ""
                strChallan = xplaceHidetxt(strChallan + _currentDeductee.Trailer1)

                _currentDeductee.Trailer2 = TextHelper.Separator() & ""
                strChallan = xplaceHidetxt(strChallan + _currentDeductee.Trailer2) + System.Environment.NewLine

                strResult.Append(strChallan)


                ' Both arguments are the BSR code, because ItemCode was copied from it above. CDbl
                ' throws on non-numeric text, where Val above would have returned 0. The detail
                ' text follows its own challan line immediately.
                strResult.Append(BuildReport(CDbl(AppStartup.AuditItems(icnt).BSR_Code), CDbl(_currentDeductee.ItemCode)))

            Next
            CreateChallanDetails_C5_old = strResult.ToString()

        Catch ex As Exception
            ' The error is only shown to the user. Nothing is rethrown, so callers see a Nothing
            ' result and no exception.
            MsgBox(ex.Message)

        End Try
    End Function

End Class
