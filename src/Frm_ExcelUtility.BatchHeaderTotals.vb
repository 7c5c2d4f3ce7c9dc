' Derives totals and counts from the form's _sourceTable and _dataTable and from
' AppStartup.SummaryItems, using filters and column names read through StringDecoder.
' CalculateMatchedTotal and CountDistinctMatches2 take the distinct positive codes from a filtered
' view of _sourceTable and look each one up in _dataTable. SumUnmatchedRows and SumFilteredValues
' sum one _dataTable column over selected rows. Every function builds its own views, and none
' writes to the tables.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    'Form Variables

    Private Function CalculateMatchedTotal() As Double
        Try
            CalculateMatchedTotal = 0
            Dim ChkAmt As Double = 0

            Dim DView As DataView
            Dim DView17 As New DataView(_dataTable)
            ' Two views of the same table: DView17's filter is replaced for each code inside the
            ' loop, while this one keeps its fixed filter for the lookups.
            Dim DView17_Challan As New DataView(_dataTable)
            Dim dtDeduct As DataTable
            Dim dtDetails As DataTable

            DView = New DataView(_sourceTable)
            DView.RowFilter = StringDecoder.ReadString(59536)
            dtDeduct = DView.ToTable(True, StringDecoder.ReadString(58298))

            DView17.RowFilter = StringDecoder.ReadString(84810)
            DView17_Challan.RowFilter = StringDecoder.ReadString(84221)
            dtDetails = DView17_Challan.ToTable(True, StringDecoder.ReadString(24119))

            For Each roww As DataRow In dtDeduct.Rows
                If roww(StringDecoder.ReadString(58298)) > 0 Then
                    ' With no matching detail row this stays 0, so the code is compared against 0
                    ' and its amount is counted.
                    Dim TDSP_amt As Integer = 0
                    If DView17_Challan.Count > 0 Then
                        Dim tdrs() As DataRow = dtDetails.Select(StringDecoder.ReadString(84849) & roww(StringDecoder.ReadString(58298)))
                        If tdrs.Length > 0 Then
                            TDSP_amt = CInt(Val(tdrs(0)(StringDecoder.ReadString(24119)).ToString))
                        End If
                    End If
                    ' A code whose detail value equals the code itself is skipped. For example,
                    ' code 5 with detail 5 adds nothing, but code 5 with no detail row adds the
                    ' first distinct amount for 5.
                    If Val(roww(StringDecoder.ReadString(58298)).ToString) <> TDSP_amt Then
                        DView17.RowFilter = StringDecoder.ReadString(84849) & roww(StringDecoder.ReadString(58298))
                        Dim DviewTDetl = DView17.ToTable(True, StringDecoder.ReadString(52835))
                        If DviewTDetl.Rows.Count > 0 Then
                            ChkAmt += Val(DviewTDetl.Rows(0)(StringDecoder.ReadString(52835)).ToString)
                        Else
                            ChkAmt = ChkAmt
                        End If
                    End If
                End If
            Next

            CalculateMatchedTotal = ChkAmt
        Catch ex As Exception
            ' After an error the log is written and the function returns the 0 set at its start,
            ' not a partial sum.
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(84870))
        End Try
    End Function
    Private Function SumUnmatchedRows() As Double
        Dim Tot As Double = 0
        Dim dataRows As DataRow() = _dataTable.Select(StringDecoder.ReadString(84917))
        For Each row As DataRow In dataRows
            ' The query runs once per selected row, so the cost grows with the product of the two
            ' tables' sizes.
            Dim matchingRows = (From rows In _sourceTable Where rows("DeductCode").ToString = row("C_Code_id") Select rows)
            ' Only rows whose code has no DeductCode in _sourceTable are added.
            If matchingRows.Count = 0 Then
                Tot += Val(row(StringDecoder.ReadString(52835)))
            End If
        Next

        SumUnmatchedRows = Tot
    End Function
    Private Function SumFilteredValues() As Double
        Dim CTDS As Double = 0
        Dim filteredRows As DataRow() = _dataTable.Select(StringDecoder.ReadString(84221))
        For Each filteredRow As DataRow In filteredRows
            CTDS += Val(filteredRow(StringDecoder.ReadString(52835)))
        Next
        SumFilteredValues = CTDS
    End Function
    Private Function CountPositiveEntries() As Double
        Dim total As Double = 0
        If Not IsFilterEmpty() Then
            ' An empty SummaryItems array gives an upper bound of -1, so the loop does not run and
            ' the count is 0.
            For i As Double = 0 To UBound(AppStartup.SummaryItems, 1)
                If Val(AppStartup.SummaryItems(CInt(i)).Amount) > 0 Then
                    total += 1
                End If
            Next
        End If

        CountPositiveEntries = total
    End Function
    Private Function CountDistinctMatches2() As Double
        Dim matchCount As Integer = 0
        ' lastCode starts at 0, so a code of 0 is never counted. Codes are distinct, so each
        ' matched code adds 1 at most once, e.g. codes 3 and 7 both matched give 2.
        Dim lastCode As Integer = 0
        Dim dtCodes As DataTable
        Dim matchedRows As IEnumerable(Of DataRow)
        Dim extraRows As DataRow()
        Try
            dtCodes = New DataView(_sourceTable) With {.RowFilter = StringDecoder.ReadString(59536)}.ToTable(True, StringDecoder.ReadString(58298))
            ' This query is deferred, so IsNotKindFirst and EmitRow run again for every code row.
            matchedRows = From r In _dataTable Where IsNotKindFirst(r) Select EmitRow(r)

            For Each codeRow As DataRow In dtCodes.Rows
                For Each matchRow As DataRow In matchedRows
                    If matchRow(StringDecoder.ReadString(24119)) = codeRow(StringDecoder.ReadString(58298)) Then
                        If codeRow(StringDecoder.ReadString(58298)) <> lastCode Then
                            lastCode = CInt(codeRow(StringDecoder.ReadString(58298)))
                            matchCount += 1
                        End If
                    End If
                Next
            Next

            extraRows = _sourceTable.Select(StringDecoder.ReadString(83431))
            ' When no code matched but the extra filter finds rows, the count is raised to 1.
            If matchCount = 0 And extraRows.Count > 0 Then
                matchCount = 1
            End If

            ' If an exception occurs, it is passed on to the caller.
            CountDistinctMatches2 = matchCount
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
