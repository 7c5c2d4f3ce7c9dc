' Per-item totals are computed from rows of the shared _sourceTable, plus a count over
' AppStartup.HistoryRows. The net-total functions take an item's rows, sort each by its ColDef
' code into M, A or D buckets, and return A plus M minus D. The filtered-value functions narrow
' _sourceTable to one item through a DataView and ask the copied table to Compute a value, which
' Val turns into a number.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Only rows whose ItemID matches and whose vchType is "Purchase" count. For example, an M row
    ''' with Amount 100 and QtyAdjXRate 10, an A row of 20 and a D row of 5 give 20 + 90 - 5 = 105.
    ''' </summary>
    Private Function ComputeNetTotal(ItemID As Double) As Double

        ' And does not short-circuit, so both comparisons run for every row.
        Dim rows = _sourceTable.AsEnumerable().
                Where(Function(r) r("ItemID") = ItemID And r("vchType") = "Purchase").
                Select(Function(r) r)
        ' The buckets start at zero, so an item with no matching rows returns 0.
        Dim totM, totA, totD As Double
        For Each r As DataRow In rows
            If r("ItemID") = ItemID Then
                ' Rows whose ColDef is anything other than M, A or D add nothing.
                If r("ColDef") = "M" Then
                    ' Val reads the leading number of each cell and gives 0 when none can be read.
                    totM += Val(r("Amount")) - Val(r("QtyAdjXRate"))
                ElseIf r("ColDef") = "A" Then
                    totA += Val(r("Amount"))
                ElseIf r("ColDef") = "D" Then
                    totD += Val(r("Amount"))
                End If
            End If
        Next
        Return totA + totM - totD
    End Function
    ''' <summary>
    ''' Copies one item's rows into a new table through a DataView row filter and returns the
    ''' numeric form of Compute's result. ComputeFilteredValue2 to 5 repeat these steps.
    ''' </summary>
    Private Function ComputeFilteredValue1(ItemID As Double) As Double
        Dim dv As New DataView(_sourceTable)
        ' The filter is built by concatenating ItemID, so its string form must parse as a number
        ' in a DataView expression.
        dv.RowFilter = "ItemID = " & ItemID & ""
        Dim dt As DataTable = dv.ToTable()
        Dim strExpr As String = ""
        Dim strFilter As String = "" & ItemID
        ' A result with no leading number yields 0.
        Dim retVal As Double = Val(LicenseValidator.ToSafeString(dt.Compute(strExpr, strFilter)))
        Return retVal
    End Function
    Private Function ComputeFilteredValue2(ItemID As Double) As Double
        Dim dv As New DataView(_sourceTable)
        dv.RowFilter = "ItemID = " & ItemID & ""
        Dim dt As DataTable = dv.ToTable()
        Dim strExpr As String = ""
        Dim strFilter As String = "" & ItemID
        Dim retVal As Double = Val(LicenseValidator.ToSafeString(dt.Compute(strExpr, strFilter)))
        Return retVal
    End Function
    Private Function ComputeFilteredValue3(ItemID As Double) As Double
        Dim dv As New DataView(_sourceTable)
        dv.RowFilter = "ItemID = " & ItemID & ""
        Dim dt As DataTable = dv.ToTable()
        Dim strExpr As String = ""
        Dim strFilter As String = "" & ItemID
        Dim retVal As Double = Val(LicenseValidator.ToSafeString(dt.Compute(strExpr, strFilter)))
        Return retVal
    End Function
    Private Function ComputeFilteredValue4(ItemID As Double) As Double
        Dim dv As New DataView(_sourceTable)
        dv.RowFilter = "ItemID = " & ItemID & ""
        Dim dt As DataTable = dv.ToTable()
        Dim strExpr As String = ""
        Dim strFilter As String = "" & ItemID
        Dim retVal As Double = Val(LicenseValidator.ToSafeString(dt.Compute(strExpr, strFilter)))
        Return retVal
    End Function
    Private Function ComputeFilteredValue5(ItemID As Double) As Double
        Dim dv As New DataView(_sourceTable)
        dv.RowFilter = "ItemID = " & ItemID & ""
        Dim dt As DataTable = dv.ToTable()
        Dim strExpr As String = ""
        Dim strFilter As String = "" & ItemID
        Dim retVal As Double = Val(LicenseValidator.ToSafeString(dt.Compute(strExpr, strFilter)))
        Return retVal
    End Function
    ''' <summary>
    ''' Uses the same bucketing as ComputeNetTotal, but every row of the item counts, whatever its
    ''' vchType.
    ''' </summary>
    Private Function ComputeNetTotalByCode(ItemID As Double) As Double

        Dim rows = _sourceTable.AsEnumerable().
                Where(Function(r) r("ItemID") = ItemID).
                Select(Function(r) r)
        Dim totM, totA, totD As Double
        For Each r As DataRow In rows
            If r("ItemID") = ItemID Then
                If r("ColDef") = "M" Then
                    totM += Val(r("")) - Val(r(""))
                ElseIf r("ColDef") = "A" Then
                    totA += Val(r(""))
                ElseIf r("ColDef") = "D" Then
                    totD += Val(r(""))
                End If
            End If
        Next
        Return totA + totM - totD
    End Function
    ''' <summary>
    ''' Sums all of the item's rows into M, A and D buckets and returns A plus M minus D.
    ''' </summary>
    Private Function ComputeNetTotalByRegion(ItemID As Double) As Double

        Dim rows = _sourceTable.AsEnumerable().
                Where(Function(r) r("ItemID") = ItemID).
                Select(Function(r) r)
        Dim totM, totA, totD As Double
        For Each r As DataRow In rows
            If r("ItemID") = ItemID Then
                If r("ColDef") = "M" Then
                    totM += Val(r("")) - Val(r(""))
                ElseIf r("ColDef") = "A" Then
                    totA += Val(r(""))
                ElseIf r("ColDef") = "D" Then
                    totD += Val(r(""))
                End If
            End If
        Next
        Return totA + totM - totD
    End Function
    Private Function ComputeNetTotalWithDeduction(ItemID As Double) As Double

        Dim rows = _sourceTable.AsEnumerable().
                Where(Function(r) r("ItemID") = ItemID).
                Select(Function(r) r)
        Dim totM, totA, totD As Double
        For Each r As DataRow In rows
            If r("ItemID") = ItemID Then
                If r("ColDef") = "M" Then
                    ' Explicit addition here gives the same running sum as +=.
                    totM = Val(totM) + (Val(r("")) - Val(r("")))
                ElseIf r("ColDef") = "A" Then
                    totA += Val(r(""))
                ElseIf r("ColDef") = "D" Then
                    totD += Val(r(""))
                End If
            End If
        Next
        Return totA + totM - totD
    End Function
    ''' <summary>
    ''' Counts entries whose Status is not exactly "OK" and whose Amount parses to more than zero.
    ''' </summary>
    Private Function CountPositiveRowsNotOk() As Double
        Dim ICt As Double
        ' For a zero-length array, UBound returns -1, so the loop does not run and the result is
        ' 0.
        For i As Double = 0 To UBound(AppStartup.HistoryRows, 1)
            If AppStartup.HistoryRows(i).Status <> "OK" And Val(AppStartup.HistoryRows(i).Amount) > 0 Then
                ICt = ICt + 1
            End If
        Next
        Return ICt

    End Function


End Class
