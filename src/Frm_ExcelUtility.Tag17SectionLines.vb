' Turns the form's loaded rows in _dataTable into delimited text lines, one per qualifying row,
' each field followed by the TextHelper.MAID20 separator. Each row is filtered, then
' de-duplicated, and its columns are mapped field by field into one line. Several fields depend on
' the row's "gstn" value and on the numeric financial year passed in. The routine reads and
' updates shared state: RowCounter.RecordNumber, _recordCounter and several AppStartup values.
Imports DevExpress.Spreadsheet
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Text
Imports MySql.Data.MySqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one delimited line for each distinct error-free row with TagId "17" and a positive
    ''' "sec". Each line is logged along with the matching BuildDeducteeLines output. Any exception stops
    ''' the loop for all remaining rows, and the function then returns Nothing.
    ''' </summary>
    Private Function BuildReport2(ByVal pFinancialYear As String) As String
        ' The locals are declared outside the Try so that the Catch block can still read
        ' strdeductorscount when it reports the failing row.
        Dim strString As String
        Dim sRow As String
        Dim strdeductorsecCode As String
        Dim strdeductorscBasis As String
        Dim strdeductorscount As String
        Dim besectionamt As String
        Dim strdeductorsechigher As String
        Dim strsellerpannum As String
        Dim strobranch As String
        Dim strDeducteename As String
        Dim strDeducteebirthinno As String
        Dim strStateName As String
        Dim strGstinnum As String
        Dim strobranch01 As String
        Dim strobranchcode As String
        Dim strDeducteedob As String
        Dim strobranchname As String
        Dim strResidentialstatus As String
        Dim strDatededuct As String
        Dim strAckno As String
        Dim strRemark As String
        Dim strdeclflag As String
        Dim strTDSPaid As String
        Dim strTDSDeposit As String
        Dim strDebitfeeamt As String
        Dim strInterestamt As String
        Dim strDebitfeeOinstratio As String
        Dim strOinstdutyamt As String
        Dim strOthers As String
        Dim strGrandtotal As String
        Dim strtotaltds As String
        Dim strFilteredTotal3 As String
        Dim strFilteredTotal4 As String
        Dim strFilteredTotal5 As String
        Dim strinterestrate As String
        Dim stramountpayment As String
        Dim strOtherremarks As String
        Dim strPANStat As String
        Dim strSPECRATEindi As String
        Dim strBalanceAmount As String
        Dim strdateremitnv As String
        Try
            Dim objFSO As New Scripting.FileSystemObject
            Dim strContents As New System.Text.StringBuilder
            Dim dv As New DataView(_dataTable)

            ' LIKE with wildcards on both sides keeps any row whose IsError text contains "No"
            ' anywhere, not only rows equal to "No".
            dv.RowFilter = " IsError like '%No%' "
            ' The sort sets the order in which lines are numbered by RowCounter.RecordNumber.
            dv.Sort = " TagId asc "
            ' Holds the distinct "sec" values; its row count plus one is passed to BuildDeducteeLines
            ' for every line.
            Dim dtnew As DataTable = dv.ToTable(True, New String() {"sec"})
            ' ToTable(True) with no column list removes rows that are identical in every column,
            ' so two rows differing in any one column each still produce a line.
            For Each dtRowNew As DataRow In dv.ToTable(True).Rows
                ' Val turns a non-numeric "sec" into 0, so such rows are skipped rather than
                ' failing. VB's And evaluates both comparisons.
                If dtRowNew.Item("TagId") = "17" And Val(dtRowNew.Item("sec")) > 0 Then
                    strString = ""
                    ' The counter is shared beyond this method and is never reset here, so
                    ' numbering continues from wherever earlier calls left it.
                    RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                    sRow = CStr(RowCounter.RecordNumber)
                    strString = strString & sRow & TextHelper.MAID20()
                    ' The second field is always the literal "27" for every line this method
                    ' writes.
                    strdeductorsecCode = "27"
                    strString = strString & strdeductorsecCode & TextHelper.MAID20()
                    ' _totalAmount is read once per line but does not change inside the loop, so
                    ' every line carries the same value.
                    strdeductorscBasis = CStr(_totalAmount)
                    strString = strString & strdeductorscBasis & TextHelper.MAID20()

                    ' In consolidate mode the count field comes from NextCounter's sequence.
                    ' Otherwise it is the row's own "sec" value. Either way it is later passed
                    ' through CDbl to BuildDeducteeLines.
                    If FlagConsolidate = True Then
                        strdeductorscount = NextCounter()
                    Else
                        strdeductorscount = dtRowNew.Item("sec")
                    End If

                    strString = strString & strdeductorscount & TextHelper.MAID20()
                    ' The count of deductee rows for this section fills the fifth field.
                    besectionamt = CountDeducteeRowsSecond(Val(dtRowNew.Item("sec")))
                    strString = strString & besectionamt & TextHelper.MAID20()
                    ' The Yes/No result is kept in strdeductorsechigher and checked again for the
                    ' remittance date at the end of the line.
                    If Val(dtRowNew.Item("sechigher")) > 0 Then
                        strdeductorsechigher = "Yes"
                    Else
                        strdeductorsechigher = "No"
                    End If

                    strString = strString & strdeductorsechigher & TextHelper.MAID20()

                    ' Empty fields still get a separator so that later fields keep their positions
                    ' in the line.
                    strsellerpannum = ""
                    strString = strString & strsellerpannum & TextHelper.MAID20()
                    strobranch = ""
                    strString = strString & strobranch & TextHelper.MAID20()
                    strDeducteename = ""
                    strString = strString & strDeducteename & TextHelper.MAID20()
                    strDeducteebirthinno = ""
                    strString = strString & strDeducteebirthinno & TextHelper.MAID20()
                    ' When "gstn" is not "No", _recordCounter is forced to 1 and the key is set to
                    ' "False". When it is "No", the key depends on the counter's current value,
                    ' which this method never increments.
                    If dtRowNew.Item("gstn") = "No" Then
                        If _recordCounter = 1 Then
                            AppStartup.LicenseKey = "False"
                        Else
                            AppStartup.LicenseKey = "True"
                        End If

                    Else
                        _recordCounter = 1
                        AppStartup.LicenseKey = "False"
                    End If
                    strStateName = IIf(Len(dtRowNew.Item("StateName")) > 0, dtRowNew.Item("StateName"), "")
                    strString = strString & strStateName & TextHelper.MAID20()
                    strGstinnum = dtRowNew.Item("StateName")
                    strString = strString & strGstinnum & TextHelper.MAID20()
                    strobranch01 = IIf(Len(dtRowNew.Item("Pre")) > 0, dtRowNew.Item("Pre"), "")
                    strString = strString & strobranch01 & TextHelper.MAID20()
                    If dtRowNew.Item("gstn") = "No" Then
                        ' The five-width formatting of "Pre" is only applied when "gstn" is "No".
                        ' Other rows leave this field empty.
                        strobranchcode = AppStartup.FormatAmountToWidth(dtRowNew.Item("Pre"), 5)
                    Else
                        strobranchcode = ""
                    End If
                    strString = strString & strobranchcode & TextHelper.MAID20()
                    strDeducteedob = ""
                    strString = strString & strDeducteedob & TextHelper.MAID20()
                    If dtRowNew.Item("gstn") = "No" Then
                        ' The year goes through Val, so "2010" gives 2010 and takes the formatted
                        ' GSTN3 branch, while "2009" yields an empty field.
                        If Val(pFinancialYear) > 2009 Then
                            strobranchname = AppStartup.FormatAmountToWidth(dtRowNew.Item("GSTN3"), 7)
                        Else
                            If Len(Trim(dtRowNew.Item("GSTN3"))) > 0 Then
                                strobranchname = ""
                            Else
                                strobranchname = ""
                            End If
                        End If
                    Else
                        ' Rows whose "gstn" is not "No" only get the GSTN3 value when StateName is
                        ' non-empty.
                        If Len(dtRowNew.Item("StateName")) > 0 Then
                            strobranchname = AppStartup.FormatAmountToWidth(dtRowNew.Item("GSTN3"), 7)
                        Else
                            strobranchname = ""
                        End If
                    End If
                    strString = strString & strobranchname & TextHelper.MAID20()

                    strResidentialstatus = ""
                    strString = strString & strResidentialstatus & TextHelper.MAID20()
                    ' The date is checked first so that CDate is only reached for values
                    ' IsValidDate accepts. Otherwise the field stays blank.
                    If Not IsValidDate(dtRowNew.Item("")) Then
                        strDatededuct = ""
                    Else
                        strDatededuct = FormatDateKey(CDate("" & dtRowNew.Item("")))
                    End If
                    strString = strString & strDatededuct & TextHelper.MAID20()
                    strAckno = ""
                    strString = strString & strAckno & TextHelper.MAID20()
                    strRemark = ""
                    strString = strString & strRemark & TextHelper.MAID20()

                    ' From 2013 on the field is blank. For earlier years it depends on
                    ' AppStartup.DownloadUrl. If no label matches, strdeclflag keeps the value
                    ' it held before.
                    If Val(pFinancialYear) > 2012 Then
                        strdeclflag = ""
                    ElseIf AppStartup.DownloadUrl = "Section 194" Then
                        strdeclflag = dtRowNew.Item("")
                    ElseIf AppStartup.DownloadUrl = "Section 206AA - Sec 194" Then
                        strdeclflag = ResolveReportLabel(Trim(dtRowNew.Item("")))
                    ElseIf AppStartup.DownloadUrl = "Section 206AA - Lower Deduction(Sec 197)" Then
                        strdeclflag = getSectionCode27(Trim(dtRowNew.Item("")))
                    ElseIf AppStartup.DownloadUrl = "Section 197" Then
                        strdeclflag = Trim(dtRowNew.Item(""))
                    End If

                    strString = strString & strdeclflag & TextHelper.MAID20()

                    ' FormatNumber gives two decimals, a leading zero, no parentheses and no
                    ' grouping. For example, "1234.5" becomes "1234.50", and non-numeric text
                    ' gives "0.00". Val stops at a comma, so "1,234" yields "1.00".
                    strTDSPaid = FormatNumber(Val(dtRowNew.Item("sec20Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strTDSPaid & TextHelper.MAID20()
                    strTDSDeposit = FormatNumber(Val(dtRowNew.Item("Sec27Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strTDSDeposit & TextHelper.MAID20()
                    strDebitfeeamt = FormatNumber(Val(dtRowNew.Item("Sec26Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strDebitfeeamt & TextHelper.MAID20()
                    strInterestamt = FormatNumber(Val(dtRowNew.Item("Sec25Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strInterestamt & TextHelper.MAID20()
                    strDebitfeeOinstratio = FormatNumber(Val(dtRowNew.Item("Sec23Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strDebitfeeOinstratio & TextHelper.MAID20()
                    strOinstdutyamt = FormatNumber(Val(dtRowNew.Item("Sec22Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strOinstdutyamt & TextHelper.MAID20()
                    strOthers = ""
                    strString = strString & strOthers & TextHelper.MAID20()
                    ' These five totals use CDbl rather than Val on "sec". A value like "12abc"
                    ' passes the earlier Val check but throws here, and that ends the loop through
                    ' the Catch.
                    strGrandtotal = FormatNumber(ComputeFilteredValue1(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strGrandtotal & TextHelper.MAID20()
                    strtotaltds = FormatNumber(ComputeFilteredValue2(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strtotaltds & TextHelper.MAID20()
                    strFilteredTotal3 = FormatNumber(ComputeFilteredValue3(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strFilteredTotal3 & TextHelper.MAID20()
                    strFilteredTotal4 = FormatNumber(ComputeFilteredValue4(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strFilteredTotal4 & TextHelper.MAID20()
                    strFilteredTotal5 = FormatNumber(ComputeFilteredValue5(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strFilteredTotal5 & TextHelper.MAID20()
                    strinterestrate = FormatNumber(Val(dtRowNew.Item("IntRate")), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & strinterestrate & TextHelper.MAID20()
                    stramountpayment = FormatNumber(Val(dtRowNew.Item("")), 2, TriState.True, TriState.False, TriState.False)
                    strString = strString & stramountpayment & TextHelper.MAID20()

                    ' Remarks are only written when "gstn" is not "No" and "sechigher" is
                    ' positive. A blank or whitespace "notesno" still yields an empty field.
                    If dtRowNew.Item("gstn") = "No" Then
                        strOtherremarks = ""
                    ElseIf Val(dtRowNew.Item("sechigher")) > 0 Then
                        If Trim(dtRowNew.Item("notesno")) = "" Then
                            strOtherremarks = ""
                        Else
                            strOtherremarks = dtRowNew.Item("notesno")
                        End If
                    Else
                        strOtherremarks = ""
                    End If
                    strString = strString & strOtherremarks & TextHelper.MAID20()
                    ' The raw "gstn" text is written as the PAN status field without any mapping.
                    strPANStat = dtRowNew.Item("gstn")
                    strString = strString & strPANStat & TextHelper.MAID20()
                    strSPECRATEindi = ""
                    strString = strString & strSPECRATEindi & TextHelper.MAID20()

                    ' CDbl is used here rather than Val, so a non-numeric year throws and is
                    ' caught below. For example, "2012" leaves the balance blank, while "2013"
                    ' formats it to two decimals.
                    If CDbl(pFinancialYear) > 2011 Then
                        strBalanceAmount = FormatNumber(Val(dtRowNew.Item("BalanceAmount")), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        strBalanceAmount = ""
                    End If
                    strString = strString & strBalanceAmount & TextHelper.MAID20()

                    ' A remittance date is only written for years after 2012, and only when
                    ' "sechigher" is positive and "gstn" is not "No".
                    If CDbl(pFinancialYear) > 2012 Then
                        If strdeductorsechigher = "No" Or dtRowNew.Item("gstn") = "No" Then
                            strdateremitnv = ""
                        Else
                            strdateremitnv = dtRowNew.Item("DateRemitNV")
                        End If
                    Else
                        strdateremitnv = ""
                    End If
                    ' xplaceHidetxt receives the whole line, including the trailing separator
                    ' after the last field. The newline is added afterwards.
                    strString = xplaceHidetxt(strString & strdateremitnv & TextHelper.MAID20()) & System.Environment.NewLine
                    strContents.Append(strString)
                    ' The line is logged before the BuildDeducteeLines output is appended, so each log
                    ' write holds only this row's line.
                    LicenseValidator.LogWriter.Write(strContents)
                    ' dtnew.Rows.Count + 1 stays the same for every row. For example, three
                    ' distinct sections pass 4.
                    strContents.Append(BuildDeducteeLines(CDbl(dtRowNew.Item("sec")), CDbl(strdeductorscount), pFinancialYear, dtnew.Rows.Count + 1))
                    ' Clearing the builder here means each row's text starts from an empty buffer.
                    ' The value returned below therefore holds only what was appended after the
                    ' last Clear.
                    strContents.Clear()
                End If
            Next

            ' The result is set by assigning to the function name. The Catch path never assigns
            ' it, so a failure returns Nothing.
            BuildReport2 = strContents.ToString()
        Catch ex As Exception
            ' If the failure happens before the count field is set for the first row,
            ' strdeductorscount is Nothing and adds nothing to the message.
            MsgBox(LicenseValidator.CharIndex & "Here Error !!!" & RowCounter.RecordNumber & " Sr No : " & strdeductorscount)
            AppStartup.WriteLog(ex.Message, "  " & AppStartup.DownloadUrl, "")
        End Try
    End Function
End Class
