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
    ''' "sec". Each line is logged along with the matching BuildReport6 output. Any exception stops
    ''' the loop for all remaining rows, and the function then returns Nothing.
    ''' </summary>
    Private Function BuildReport2(ByVal pFinancialYear20 As String) As String
        Dim strString20 As String
        Dim sRow20 As String
        Dim strdeductorsecCode20 As String
        Dim strdeductorscBasis20 As String
        Dim strdeductorscount20 As String
        Dim besectionamt20 As String
        Dim strdeductorsechigher20 As String
        Dim strsellerpannum20 As String
        Dim strobranch20 As String
        Dim strDeducteename20 As String
        Dim strDeducteebirthinno20 As String
        Dim strStateName20 As String
        Dim strGstinnum20 As String
        Dim strobranch01_20 As String
        Dim strobranchcode20 As String
        Dim strDeducteedob20 As String
        Dim strobranchname20 As String
        Dim strResidentialstatus20 As String
        Dim strDatededuct20 As String
        Dim strAckno20 As String
        Dim strRemark20 As String
        Dim strdeclflag20 As String
        Dim strTDSPaid20 As String
        Dim strTDSDeposit20 As String
        Dim strDebitfeeamt20 As String
        Dim strInterestamt20 As String
        Dim strDebitfeeOinstratio20 As String
        Dim strOinstdutyamt20 As String
        Dim strOthers20 As String
        Dim strGrandtotal20 As String
        Dim strtotaltds20 As String
        Dim strFilteredTotal3_20 As String
        Dim strFilteredTotal4_20 As String
        Dim strFilteredTotal5_20 As String
        Dim strinterestrate20 As String
        Dim stramountpayment20 As String
        Dim strOtherremarks20 As String
        Dim strPANStat20 As String
        Dim strSPECRATEindi20 As String
        Dim strBalanceAmount20 As String
        Dim strdateremitnv20 As String
        Try
            Dim objFSO20 As New Scripting.FileSystemObject
            Dim strContents As New System.Text.StringBuilder
            Dim dv20 As New DataView(_dataTable)

            ' LIKE '%No%' is a substring match, so any IsError value containing "No" passes the
            ' filter.
            dv20.RowFilter = " IsError like '%No%' "
            dv20.Sort = " TagId asc "
            ' Holds the distinct "sec" values; its row count plus one is passed to BuildReport6
            ' for every line.
            Dim dtnew20 As DataTable = dv20.ToTable(True, New String() {"sec"})
            ' ToTable(True) drops rows that are identical in every column, so exact duplicates
            ' produce only one line. The TagId sort order is kept.
            For Each dtRowNew As DataRow In dv20.ToTable(True).Rows
                ' "And" does not short-circuit, so both tests always run. A non-numeric "sec"
                ' gives Val 0, and the row is skipped.
                If dtRowNew.Item("TagId") = "17" And Val(dtRowNew.Item("sec")) > 0 Then
                    strString20 = ""
                    ' The serial is shared state and is never reset here, so numbering continues
                    ' across calls.
                    RowCounter.GrossIncome = RowCounter.GrossIncome + 1
                    sRow20 = CStr(RowCounter.GrossIncome)
                    strString20 = strString20 & sRow20 & TextHelper.MAID20()
                    strdeductorsecCode20 = "27"
                    strString20 = strString20 & strdeductorsecCode20 & TextHelper.MAID20()
                    strdeductorscBasis20 = CStr(_totalAmount)
                    strString20 = strString20 & strdeductorscBasis20 & TextHelper.MAID20()

                    If FlagConsolidate = True Then
                        ' The count field is later passed through CDbl, so both NextCounter and
                        ' "sec" must yield numeric text.
                        strdeductorscount20 = NextCounter()
                    Else
                        strdeductorscount20 = dtRowNew.Item("sec")
                    End If

                    strString20 = strString20 & strdeductorscount20 & TextHelper.MAID20()
                    besectionamt20 = CountDeducteeRowsSecond(Val(dtRowNew.Item("sec")))
                    strString20 = strString20 & besectionamt20 & TextHelper.MAID20()
                    If Val(dtRowNew.Item("sechigher")) > 0 Then
                        strdeductorsechigher20 = "Yes"
                    Else
                        strdeductorsechigher20 = "No"
                    End If

                    strString20 = strString20 & strdeductorsechigher20 & TextHelper.MAID20()

                    strsellerpannum20 = ""
                    strString20 = strString20 & strsellerpannum20 & TextHelper.MAID20()
                    strobranch20 = ""
                    strString20 = strString20 & strobranch20 & TextHelper.MAID20()
                    strDeducteename20 = ""
                    strString20 = strString20 & strDeducteename20 & TextHelper.MAID20()
                    strDeducteebirthinno20 = ""
                    strString20 = strString20 & strDeducteebirthinno20 & TextHelper.MAID20()
                    ' LicenseKey carries across rows. After any row whose gstn is not "No",
                    ' _recordCounter is 1, so later "No" rows also set it to "False".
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
                    strStateName20 = IIf(Len(dtRowNew.Item("StateName")) > 0, dtRowNew.Item("StateName"), "")
                    strString20 = strString20 & strStateName20 & TextHelper.MAID20()
                    strGstinnum20 = dtRowNew.Item("StateName")
                    strString20 = strString20 & strGstinnum20 & TextHelper.MAID20()
                    strobranch01_20 = IIf(Len(dtRowNew.Item("Pre")) > 0, dtRowNew.Item("Pre"), "")
                    strString20 = strString20 & strobranch01_20 & TextHelper.MAID20()
                    If dtRowNew.Item("gstn") = "No" Then
                        ' This field is filled only when gstn is "No"; in every other case it is
                        ' empty.
                        strobranchcode20 = AppStartup.FormatAmountToWidth(dtRowNew.Item("Pre"), 5)
                    Else
                        strobranchcode20 = ""
                    End If
                    strString20 = strString20 & strobranchcode20 & TextHelper.MAID20()
                    strDeducteedob20 = ""
                    strString20 = strString20 & strDeducteedob20 & TextHelper.MAID20()
                    If dtRowNew.Item("gstn") = "No" Then
                        ' When gstn is "No", this field is filled only for financial years after
                        ' 2009.
                        If Val(pFinancialYear20) > 2009 Then
                            strobranchname20 = AppStartup.FormatAmountToWidth(dtRowNew.Item("GSTN3"), 7)
                        Else
                            If Len(Trim(dtRowNew.Item("GSTN3"))) > 0 Then
                                strobranchname20 = ""
                            Else
                                strobranchname20 = ""
                            End If
                        End If
                    Else
                        If Len(dtRowNew.Item("StateName")) > 0 Then
                            strobranchname20 = AppStartup.FormatAmountToWidth(dtRowNew.Item("GSTN3"), 7)
                        Else
                            strobranchname20 = ""
                        End If
                    End If
                    strString20 = strString20 & strobranchname20 & TextHelper.MAID20()

                    strResidentialstatus20 = ""
                    strString20 = strString20 & strResidentialstatus20 & TextHelper.MAID20()
                    If Not IsValidDate(dtRowNew.Item("")) Then
                        strDatededuct20 = ""
                    Else
                        strDatededuct20 = FormatDateKey(CDate("" & dtRowNew.Item("")))
                    End If
                    strString20 = strString20 & strDatededuct20 & TextHelper.MAID20()
                    strAckno20 = ""
                    strString20 = strString20 & strAckno20 & TextHelper.MAID20()
                    strRemark20 = ""
                    strString20 = strString20 & strRemark20 & TextHelper.MAID20()

                    ' From 2013 on the field is blank. For earlier years it depends on
                    ' AppStartup.DownloadUrl. If no label matches, strdeclflag20 keeps the value
                    ' it held before.
                    If Val(pFinancialYear20) > 2012 Then
                        strdeclflag20 = ""
                    ElseIf AppStartup.DownloadUrl = "Section 194" Then
                        strdeclflag20 = dtRowNew.Item("")
                    ElseIf AppStartup.DownloadUrl = "Section 206AA - Sec 194" Then
                        strdeclflag20 = ResolveReportLabel(Trim(dtRowNew.Item("")))
                    ElseIf AppStartup.DownloadUrl = "Section 206AA - Lower Deduction(Sec 197)" Then
                        strdeclflag20 = getSectionCode27(Trim(dtRowNew.Item("")))
                    ElseIf AppStartup.DownloadUrl = "Section 197" Then
                        strdeclflag20 = Trim(dtRowNew.Item(""))
                    End If

                    strString20 = strString20 & strdeclflag20 & TextHelper.MAID20()

                    ' The amount is formatted with two decimals, a leading zero, a minus sign for
                    ' negatives and no grouping. For example, 1234.5 becomes "1234.50" and -0.5
                    ' becomes "-0.50". Non-numeric text gives "0.00".
                    strTDSPaid20 = FormatNumber(Val(dtRowNew.Item("sec20Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strTDSPaid20 & TextHelper.MAID20()
                    strTDSDeposit20 = FormatNumber(Val(dtRowNew.Item("Sec27Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strTDSDeposit20 & TextHelper.MAID20()
                    strDebitfeeamt20 = FormatNumber(Val(dtRowNew.Item("Sec26Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strDebitfeeamt20 & TextHelper.MAID20()
                    strInterestamt20 = FormatNumber(Val(dtRowNew.Item("Sec25Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strInterestamt20 & TextHelper.MAID20()
                    strDebitfeeOinstratio20 = FormatNumber(Val(dtRowNew.Item("Sec23Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strDebitfeeOinstratio20 & TextHelper.MAID20()
                    strOinstdutyamt20 = FormatNumber(Val(dtRowNew.Item("Sec22Total")), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strOinstdutyamt20 & TextHelper.MAID20()
                    strOthers20 = ""
                    strString20 = strString20 & strOthers20 & TextHelper.MAID20()
                    ' CDbl throws on text such as "12a", which Val read as 12 at the filter. That
                    ' exception ends the whole loop.
                    strGrandtotal20 = FormatNumber(ComputeFilteredValue1(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strGrandtotal20 & TextHelper.MAID20()
                    strtotaltds20 = FormatNumber(ComputeFilteredValue2(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strtotaltds20 & TextHelper.MAID20()
                    strFilteredTotal3_20 = FormatNumber(ComputeFilteredValue3(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strFilteredTotal3_20 & TextHelper.MAID20()
                    strFilteredTotal4_20 = FormatNumber(ComputeFilteredValue4(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strFilteredTotal4_20 & TextHelper.MAID20()
                    strFilteredTotal5_20 = FormatNumber(ComputeFilteredValue5(CDbl(dtRowNew.Item("sec"))), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strFilteredTotal5_20 & TextHelper.MAID20()
                    strinterestrate20 = FormatNumber(Val(dtRowNew.Item("IntRate")), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & strinterestrate20 & TextHelper.MAID20()
                    stramountpayment20 = FormatNumber(Val(dtRowNew.Item("")), 2, TriState.True, TriState.False, TriState.False)
                    strString20 = strString20 & stramountpayment20 & TextHelper.MAID20()

                    If dtRowNew.Item("gstn") = "No" Then
                        strOtherremarks20 = ""
                    ElseIf Val(dtRowNew.Item("sechigher")) > 0 Then
                        If Trim(dtRowNew.Item("notesno")) = "" Then
                            strOtherremarks20 = ""
                        Else
                            strOtherremarks20 = dtRowNew.Item("notesno")
                        End If
                    Else
                        strOtherremarks20 = ""
                    End If
                    strString20 = strString20 & strOtherremarks20 & TextHelper.MAID20()
                    strPANStat20 = dtRowNew.Item("gstn")
                    strString20 = strString20 & strPANStat20 & TextHelper.MAID20()
                    strSPECRATEindi20 = ""
                    strString20 = strString20 & strSPECRATEindi20 & TextHelper.MAID20()

                    ' Unlike the Val checks above, CDbl throws if the year is not numeric.
                    ' BalanceAmount is written only after 2011.
                    If CDbl(pFinancialYear20) > 2011 Then
                        strBalanceAmount20 = FormatNumber(Val(dtRowNew.Item("BalanceAmount")), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        strBalanceAmount20 = ""
                    End If
                    strString20 = strString20 & strBalanceAmount20 & TextHelper.MAID20()

                    ' DateRemitNV is written only after 2012, and only when sechigher is positive
                    ' and gstn is not "No".
                    If CDbl(pFinancialYear20) > 2012 Then
                        If strdeductorsechigher20 = "No" Or dtRowNew.Item("gstn") = "No" Then
                            strdateremitnv20 = ""
                        Else
                            strdateremitnv20 = dtRowNew.Item("DateRemitNV")
                        End If
                    Else
                        strdateremitnv20 = ""
                    End If
                    ' xplaceHidetxt runs over the complete line, including the trailing delimiter,
                    ' before the newline is added.
                    strString20 = xplaceHidetxt(strString20 & strdateremitnv20 & TextHelper.MAID20()) & System.Environment.NewLine
                    strContents.Append(strString20)
                    ' The line is logged before the BuildReport6 output is appended, so each log
                    ' write holds only this row's line.
                    LicenseValidator.LogWriter.Write(strContents)
                    ' dtnew20.Rows.Count + 1 stays the same for every row. For example, three
                    ' distinct sections pass 4.
                    strContents.Append(BuildReport6(CDbl(dtRowNew.Item("sec")), CDbl(strdeductorscount20), pFinancialYear20, dtnew20.Rows.Count + 1))
                    ' The builder is emptied at the end of each pass, so the next write holds only
                    ' the next row's line.
                    strContents.Clear()
                End If
            Next

            BuildReport2 = strContents.ToString()
        Catch ex As Exception
            ' The message shows the serial and count of the row being built when the error
            ' occurred.
            MsgBox(LicenseValidator.CharIndex & "Here Error !!!" & RowCounter.GrossIncome & " Sr No : " & strdeductorscount20)
            AppStartup.WriteLog(ex.Message, "  " & AppStartup.DownloadUrl, "")
        End Try
    End Function
End Class
