' Maps section and form names to numeric code strings, and reads challan figures for an id from
' the form's _sourceTable and _dataTable. getSectionCode is a standalone lookup that ignores case.
' The other functions filter rows by id, using filter prefixes and column names from
' StringDecoder.ReadString, and return a flag, a first-found value or a sum. MatchRowByKey also
' writes _challanNumberText, and GetFirstDetailValue and ReadFirstDetailAmount reassign the shared
' AppStartup.ReportSheet, so callers see those fields change after the call.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Public Function getSectionCode(ByVal section As String) As String
        ' With On Error Resume Next, any runtime error in a comparison moves on to the next
        ' statement instead of propagating, so the function can return its default Nothing rather
        ' than throw.
        On Error Resume Next

        ' Each test trims and upper-cases both the input and the literal, so " b1r " matches B1R.
        ' An input that matches no branch leaves the result at Nothing.
        If UCase(Trim(section)) = UCase("1961") Then
            getSectionCode = "1961"
        ElseIf UCase(Trim(section)) = UCase("B1R") Then
            getSectionCode = "B1R"
        ElseIf UCase(Trim(section)) = UCase("2C23") Then
            getSectionCode = "200833"
        ElseIf UCase(Trim(section)) = UCase("1961A") Then
            getSectionCode = "200834"
        ElseIf UCase(Trim(section)) = UCase("2C32") Then
            getSectionCode = "200835"
        ElseIf UCase(Trim(section)) = UCase("2C35") Then
            getSectionCode = "200836"
        ElseIf UCase(Trim(section)) = UCase("F16194") Then
            getSectionCode = "31606"
        ElseIf UCase(Trim(section)) = UCase("ITAXRULE94B") Then
            getSectionCode = "31600"
        ElseIf UCase(Trim(section)) = UCase("ITAXRULE94D") Then
            getSectionCode = "31601"
        ElseIf UCase(Trim(section)) = UCase("ITAXRULE94H") Then
            getSectionCode = "31602"
        ElseIf UCase(Trim(section)) = UCase("ITAXRULE94I") Then
            getSectionCode = "31603"
        ElseIf UCase(Trim(section)) = UCase("ITAXRULE94J") Then
            getSectionCode = "31604"
        ElseIf UCase(Trim(section)) = UCase("2C33") Then
            getSectionCode = "200837"
        ElseIf UCase(Trim(section)) = UCase("ITAXRULE94A") Then
            getSectionCode = "31599"
        ElseIf UCase(Trim(section)) = UCase("ITAXRULE94C") Then
            ' Because the comparison ignores case, ITaxRule94C is caught by this branch and never
            ' reaches the version-dependent branch further down, which in practice only handles
            ' the two 26A names.
            getSectionCode = "31607"
        ElseIf UCase(Trim(section)) = UCase("ITAXRULE94IA") Then
            getSectionCode = "31608"
        ElseIf UCase(Trim(section)) = UCase("D235_1961A_2_B") Then
            getSectionCode = "35273"
        ElseIf UCase(Trim(section)) = UCase("D235_SEC_2C_33") Then
            getSectionCode = "35274"
        ElseIf UCase(Trim(section)) = UCase("D235_SEC_2C_23") Then
            getSectionCode = "35275"
        ElseIf UCase(Trim(section)) = UCase("F16194K") Then
            getSectionCode = "31605"
        ElseIf UCase(Trim(section)) = UCase("F30201115IAB") Then
            getSectionCode = "40144"
        ElseIf UCase(Trim(section)) = UCase("D235_SEC_2CA_23") Then
            getSectionCode = "115870"
        ElseIf UCase(Trim(section)) = UCase("AddendumD235_1955/67") Then
            getSectionCode = "115876"
        ElseIf UCase(Trim(section)) = UCase("FORM_26Q") Then
            getSectionCode = "33884"
        ElseIf UCase(Trim(section)) = UCase("AddendumD235Chln") Then
            getSectionCode = "115880"
        ElseIf UCase(Trim(section)) = UCase("FORM_26QB") Then
            getSectionCode = "40707"
        ElseIf UCase(Trim(section)) = UCase("FORM_26QC") Then
            getSectionCode = "40710"
        ElseIf UCase(Trim(section)) = UCase("D235_ITAX_RULE_30_2011_15_IA") Then
            getSectionCode = "40147"
        ElseIf UCase(Trim(section)) = UCase("Addendum_24_quote_1961A_1B") Then
            getSectionCode = "32511"
        ElseIf UCase(Trim(section)) = UCase("ITaxRule194LA") Then
            getSectionCode = "32521"
        ElseIf UCase(Trim(section)) = UCase("ITaxRule194IA") Then
            getSectionCode = "32520"
        ElseIf (UCase(Trim(section)) = UCase("ITaxRule94C") Or UCase(Trim(section)) = UCase("IncomeTaxRulesForm26A") Or UCase(Trim(section)) = UCase("FORM_26A")) Then
            ' Val reads the leading number of VersionText. For example, "2013" gives 2013 and
            ' selects 86144 or 86151. Text with no leading digits gives 0 and takes the Else path,
            ' where every name in the branch maps to 31607.
            If Val(AppStartup.VersionText) > 2012 Then
                If UCase(Trim(section)) = UCase("FORM_26A") Then
                    getSectionCode = "86144"
                ElseIf UCase(Trim(section)) = UCase("IncomeTaxRulesForm26A") Then
                    getSectionCode = "86151"
                End If

            Else
                If UCase(Trim(section)) = UCase("ITaxRule94C") Then
                    getSectionCode = "31607"
                ElseIf UCase(Trim(section)) = UCase("IncomeTaxRulesForm26A") Then
                    getSectionCode = "31607"
                ElseIf UCase(Trim(section)) = UCase("FORM_26A") Then
                    getSectionCode = "31607"
                End If
            End If
        ElseIf UCase(Trim(section)) = UCase("Addendum_24Q_ITAXRULE94H") Then
            getSectionCode = "33517"
        ElseIf UCase(Trim(section)) = UCase("CHALLAN ADDENDUM") Then
            getSectionCode = "89448"
        ElseIf UCase(Trim(section)) = UCase("Addendum_Form3BB") Then
            getSectionCode = "39934"
        ElseIf UCase(Trim(section)) = UCase("FORM_16A") Then
            getSectionCode = "39932"
        ElseIf UCase(Trim(section)) = UCase("FORM_16C") Then
            getSectionCode = "39936"
        End If
        Exit Function
    End Function

    Private Function MatchRowByKey(ByVal id As Double) As Boolean
        Dim collRows As DataRow()
        collRows = _sourceTable.Select(StringDecoder.ReadString(84447) & id)
        For Each row As DataRow In collRows
            If row(StringDecoder.ReadString(58298)) = id Then
                ' The result starts as False. Every row whose status value matches a tested string
                ' sets it True and overwrites _challanNumberText, so the last such row decides the
                ' text. The 52093 and 52274 strings give the 28448 text, and the 50190 string
                ' gives the 86457 text.
                If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                    MatchRowByKey = True
                    _challanNumberText = StringDecoder.ReadString(28448)
                ElseIf (row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093)) Or (row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274)) Then
                    MatchRowByKey = True
                    _challanNumberText = StringDecoder.ReadString(28448)
                ElseIf row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274) Then
                    MatchRowByKey = True
                    _challanNumberText = StringDecoder.ReadString(28448)
                ElseIf row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    MatchRowByKey = True
                    _challanNumberText = StringDecoder.ReadString(86457)
                ElseIf (row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190)) And (row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52274)) Then
                    MatchRowByKey = True
                    _challanNumberText = StringDecoder.ReadString(86457)
                End If
            End If
        Next
    End Function

    Private Function IsUnmatched(ByVal id As Double) As Boolean
    End Function

    Private Function LookupDetailValue(ByVal id As Double) As Double
        Dim dv As New DataView(_dataTable)
        dv.RowFilter = StringDecoder.ReadString(36481) & id
        ' RowFilter only changes the view. dv.Table.Rows is the whole _dataTable, so the id test
        ' on the next line is what picks the row.
        For Each row As DataRow In dv.Table.Rows
            If row(StringDecoder.ReadString(24119)) = id Then
                ' The first row with a matching id supplies the value. If no row matches, the
                ' function returns the Double default 0.
                LookupDetailValue = CDbl(row(StringDecoder.ReadString(52744)))
                Exit For
            End If
        Next
    End Function

    Private Function GetFirstDetailValue(ByVal id As Double) As Double
        ' The assignment persists after return, so any later code that reads
        ' AppStartup.ReportSheet sees this worksheet.
        AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
        Dim lastRow As Integer = AppStartup.ReportSheet.GetDataRange().BottomRowIndex
        Dim result As Double = 0
        Dim collRows As DataRow() = _dataTable.Select(StringDecoder.ReadString(36481) & id)
        For Each row As DataRow In collRows
            ' Prefixing "" turns a DBNull cell into empty text, so Val yields 0 instead of
            ' failing. Only the first selected row is read, and the function returns 0 when the
            ' filter finds nothing.
            result = Val("" & row(StringDecoder.ReadString(53314)))
            Exit For
        Next
        Return result
    End Function

    Private Function ReadFirstDetailAmount(ByVal id As Double) As Double
        ' Same sheet reassignment and first-row read as GetFirstDetailValue, but from a different
        ' column.
        AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
        Dim lastRow As Integer = AppStartup.ReportSheet.GetDataRange().BottomRowIndex
        Dim result As Double = 0
        Dim collRows As DataRow() = _dataTable.Select(StringDecoder.ReadString(36481) & id)
        For Each row As DataRow In collRows
            ' Val keeps only the leading numeric part of the cell text. For example, "250.5 "
            ' gives 250.5.
            result = Val("" & row(StringDecoder.ReadString(53285)))
            Exit For
        Next
        Return result
    End Function

    Private Function ComputeBalance(ByVal id As Double) As Double
        ' The query is deferred and is evaluated when the For Each below enumerates it, so rows
        ' added to _sourceTable before then are included.
        Dim matchedRows = From row In _sourceTable.AsEnumerable()
                          Where row(StringDecoder.ReadString(58298)) = id
                          Select row
        Dim balance, depositTotal, deductionTotal, adjustmentTotal As Double
        For Each row As DataRow In matchedRows
            If row(StringDecoder.ReadString(58298)) = id Then
                ' Each row adds to exactly one total, chosen by its status string. The 52093 rows
                ' contribute the 58095 column minus the 58588 column, 50190 rows add 58095 to
                ' deposits, 28199 rows add 58095 to adjustments, and any other status is ignored.
                If row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(52093) Then
                    deductionTotal += Val(row(StringDecoder.ReadString(58095))) - Val(row(StringDecoder.ReadString(58588)))
                ElseIf row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(50190) Then
                    depositTotal += Val(row(StringDecoder.ReadString(58095)))
                ElseIf row(StringDecoder.ReadString(53621)) = StringDecoder.ReadString(28199) Then
                    adjustmentTotal += Val(row(StringDecoder.ReadString(58095)))
                End If
            End If
        Next
        ' Example: a 50190 row of 1000, a 52093 row of 200 with 50 in the second column, and a
        ' 28199 row of 100 give 1000 + 150 − 100 = 1050. No matching rows give 0.
        balance = depositTotal + deductionTotal - adjustmentTotal
        Return balance
    End Function

    Private Function LookupDetailOffset(ByVal id As Double) As Double
        Dim result As Double = 0
        Dim dv As New DataView(_dataTable)
        dv.RowFilter = StringDecoder.ReadString(36481) & id
        For Each row As DataRow In dv.Table.Rows
            ' As in LookupDetailValue, the loop walks the full table and the id test selects the
            ' row. The first match's CDbl value is returned, or 0 if no row matches.
            If row(StringDecoder.ReadString(24119)) = id Then
                result = CDbl(row(StringDecoder.ReadString(52779)))
                Exit For
            End If
        Next
        Return result
    End Function

End Class
