' Filters the shared batch rows by transaction code into the shared summary array. Every row whose
' code matches is copied field by field into the next summary slot. Its tax amount is added to the
' form's running total, and its amount is passed to AppendMatchingRows. All of this state lives on
' AppStartup or the form, so results persist after the call.
Imports DevExpress.Spreadsheet
Imports Express
Imports ExtExpress
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub SumMatchingRows()

        ' This runs before the empty check, so it happens even when the method exits early.
        AppStartup.TempWorkItem = AppStartup.ActiveWorkItem



        ' Loop index over BatchItems; VB converts this Double to an integer when it is used as an
        ' array subscript.
        Dim i As Double
        ' Count of matches so far, starting at 0, and also the next free SummaryItems slot.
        Dim k As Double

        ' Leaves SummaryItems and _runningTotal as they were when IsBatchEmpty reports true.
        If IsBatchEmpty() = True Then
            Exit Sub
        End If

        For i = 0 To UBound(AppStartup.BatchItems)
            ' The comparison string is read again for each row; non-matching rows are skipped
            ' entirely.
            If AppStartup.BatchItems(i).TransactionCode = StringDecoder.ReadString(50190) Then
                ' Grows the array to k+1 elements and keeps earlier entries. On the first match,
                ' k=0 shrinks any earlier contents to one slot, so only this run's matches remain.
                ReDim Preserve AppStartup.SummaryItems(k)
                AppStartup.SummaryItems(k).Amount = AppStartup.BatchItems(i).Amount
                AppStartup.SummaryItems(k).Column02 = AppStartup.BatchItems(i).Column02
                AppStartup.SummaryItems(k).Column03 = AppStartup.BatchItems(i).Column03
                AppStartup.SummaryItems(k).Column04 = AppStartup.BatchItems(i).Column04
                AppStartup.SummaryItems(k).Column05 = AppStartup.BatchItems(i).Column05
                AppStartup.SummaryItems(k).Column06 = AppStartup.BatchItems(i).Column06
                AppStartup.SummaryItems(k).Column07 = AppStartup.BatchItems(i).Column07
                AppStartup.SummaryItems(k).TaxAmount = AppStartup.BatchItems(i).TaxAmount
                AppStartup.SummaryItems(k).Column09 = AppStartup.BatchItems(i).Column09
                AppStartup.SummaryItems(k).Column10 = AppStartup.BatchItems(i).Column10
                AppStartup.SummaryItems(k).Column11 = AppStartup.BatchItems(i).Column11
                AppStartup.SummaryItems(k).Column12 = AppStartup.BatchItems(i).Column12
                AppStartup.SummaryItems(k).Column13 = AppStartup.BatchItems(i).Column13
                AppStartup.SummaryItems(k).Column14 = AppStartup.BatchItems(i).Column14
                AppStartup.SummaryItems(k).Column15 = AppStartup.BatchItems(i).Column15
                AppStartup.SummaryItems(k).Column16 = AppStartup.BatchItems(i).Column16
                AppStartup.SummaryItems(k).Column17 = AppStartup.BatchItems(i).Column17
                AppStartup.SummaryItems(k).Column18 = AppStartup.BatchItems(i).Column18
                AppStartup.SummaryItems(k).Column19 = AppStartup.BatchItems(i).Column19
                AppStartup.SummaryItems(k).Column20 = AppStartup.BatchItems(i).Column20
                AppStartup.SummaryItems(k).Column21 = AppStartup.BatchItems(i).Column21
                AppStartup.SummaryItems(k).Column22 = AppStartup.BatchItems(i).Column22
                AppStartup.SummaryItems(k).Column23 = AppStartup.BatchItems(i).Column23
                AppStartup.SummaryItems(k).Column24 = AppStartup.BatchItems(i).Column24
                AppStartup.SummaryItems(k).Column25 = AppStartup.BatchItems(i).Column25
                AppStartup.SummaryItems(k).Column26 = AppStartup.BatchItems(i).Column26
                AppStartup.SummaryItems(k).Column27 = AppStartup.BatchItems(i).Column27
                AppStartup.SummaryItems(k).TransactionCode = AppStartup.BatchItems(i).TransactionCode
                AppStartup.SummaryItems(k).Column29 = AppStartup.BatchItems(i).Column29
                AppStartup.SummaryItems(k).Column30 = AppStartup.BatchItems(i).Column30
                AppStartup.SummaryItems(k).Column31 = AppStartup.BatchItems(i).Column31
                ' Adds the tax amount, not the amount, and is never reset here, so the total
                ' carries across calls.
                _runningTotal += CDbl(AppStartup.BatchItems(i).TaxAmount)
                ' Runs after the copy, so SummaryItems(k) is already filled when
                ' AppendMatchingRows receives its amount.
                AppendMatchingRows(CDbl(AppStartup.SummaryItems(k).Amount))

                ' Advances only on a match, keeping entries contiguous: matches at rows 1 and 4
                ' land in slots 0 and 1.
                k += 1
            End If
        Next
    End Sub
End Class
