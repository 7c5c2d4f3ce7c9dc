Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the BatchItems rows that match either code and pass IsValueAbsent into HistoryItems,
    ''' adds their Amount to _runningTotal, and then sorts HistoryItems by the numeric value of
    ''' SerialNo. Any exception is passed on to the caller, and a failure part-way leaves HistoryItems,
    ''' _runningTotal and BatchRows as far as they had got.
    ''' </summary>
    Private Sub SortAndSummarize()
        ' rowIndex and outIndex are Double. They are converted to Integer wherever they index an
        ' array or size a ReDim, which holds as long as they stay whole numbers counted up from 0.
        Dim rowIndex As Double
        ' Every call starts outIndex at 0, so the first accepted row's ReDim Preserve cuts
        ' HistoryItems down to a single slot. Rows left over from an earlier, longer call are
        ' dropped instead of being appended to.
        Dim outIndex As Double

        ' Everything from the backup through both sort passes sits inside this one Try, so an
        ' exception at any step leaves the shared arrays exactly as that step left them.
        Try
            ' The backup is taken before the IsSingleRowSet check, so it is made even when the
            ' method exits early.
            AppStartup.BackupWorkItem = AppStartup.ActiveWorkItem

            ' When this returns True, no rows are copied, summed or sorted.
            If IsSingleRowSet() Then
                ' On this early exit HistoryItems, BatchRows and _runningTotal keep whatever
                ' values they had before the call. Only BackupWorkItem has changed.
                Exit Sub
            End If

            ' The sort counters are Integer, so unlike rowIndex and outIndex they index
            ' HistoryItems directly. startIndex is recomputed for every outer pass.
            Dim outer, inner, startIndex As Integer

            ' BatchItems must already be dimensioned: if it is Nothing, UBound throws and the
            ' exception reaches the caller before any row is read. The loop covers every slot from
            ' 0 up, so slot 0 is a real row and not a header.
            For rowIndex = 0 To UBound(AppStartup.BatchItems)
                ' Only the first comparison trims the row's code before comparing; the second
                ' compares it untrimmed. Both ignore case. Or evaluates both sides even when the
                ' first already matches.
                If (AppStartup.BatchItems(rowIndex).Code.Trim.ToUpper = StringDecoder.ReadString(28448).ToUpper Or AppStartup.BatchItems(rowIndex).Code.ToUpper = StringDecoder.ReadString(28199).ToUpper) Then
                    ' CDbl throws on a SerialNo that is not numeric, including an empty one. That
                    ' ends the whole method through the Catch rather than skipping just this row.
                    If IsValueAbsent(CDbl(AppStartup.BatchItems(rowIndex).SerialNo)) Then
                        ' HistoryItems grows by one slot per accepted row, so after the loop it
                        ' holds exactly outIndex entries. If no row is accepted it is never
                        ' resized, and the sort below runs on whatever it held before. If it was
                        ' Nothing, UBound throws and the method ends.
                        ReDim Preserve AppStartup.HistoryItems(outIndex)
                        ' The accepted row is copied one field at a time into the slot just made.
                        ' The set of fields written here decides what each sorted entry carries,
                        ' because the swap blocks below only move what is already in the slot.
                        AppStartup.HistoryItems(outIndex).SerialNo = AppStartup.BatchItems(rowIndex).SerialNo
                        AppStartup.HistoryItems(outIndex).Field2 = AppStartup.BatchItems(rowIndex).Field2
                        AppStartup.HistoryItems(outIndex).Field3 = AppStartup.BatchItems(rowIndex).Field3
                        AppStartup.HistoryItems(outIndex).Field4 = AppStartup.BatchItems(rowIndex).Field4
                        AppStartup.HistoryItems(outIndex).Field5 = AppStartup.BatchItems(rowIndex).Field5
                        AppStartup.HistoryItems(outIndex).Field6 = AppStartup.BatchItems(rowIndex).Field6
                        AppStartup.HistoryItems(outIndex).Field7 = AppStartup.BatchItems(rowIndex).Field7
                        ' Amount is copied in its stored form. The numeric conversion happens
                        ' separately for the total below, so the copied value is never changed by
                        ' that conversion.
                        AppStartup.HistoryItems(outIndex).Amount = AppStartup.BatchItems(rowIndex).Amount
                        AppStartup.HistoryItems(outIndex).Field9 = AppStartup.BatchItems(rowIndex).Field9
                        AppStartup.HistoryItems(outIndex).Field10 = AppStartup.BatchItems(rowIndex).Field10
                        AppStartup.HistoryItems(outIndex).Field11 = AppStartup.BatchItems(rowIndex).Field11
                        AppStartup.HistoryItems(outIndex).Field12 = AppStartup.BatchItems(rowIndex).Field12
                        AppStartup.HistoryItems(outIndex).Field13 = AppStartup.BatchItems(rowIndex).Field13
                        AppStartup.HistoryItems(outIndex).Field14 = AppStartup.BatchItems(rowIndex).Field14
                        AppStartup.HistoryItems(outIndex).Field15 = AppStartup.BatchItems(rowIndex).Field15
                        AppStartup.HistoryItems(outIndex).Field16 = AppStartup.BatchItems(rowIndex).Field16
                        AppStartup.HistoryItems(outIndex).Field17 = AppStartup.BatchItems(rowIndex).Field17
                        AppStartup.HistoryItems(outIndex).Field18 = AppStartup.BatchItems(rowIndex).Field18
                        AppStartup.HistoryItems(outIndex).Field19 = AppStartup.BatchItems(rowIndex).Field19
                        AppStartup.HistoryItems(outIndex).Field20 = AppStartup.BatchItems(rowIndex).Field20
                        AppStartup.HistoryItems(outIndex).Field21 = AppStartup.BatchItems(rowIndex).Field21
                        AppStartup.HistoryItems(outIndex).Field22 = AppStartup.BatchItems(rowIndex).Field22
                        AppStartup.HistoryItems(outIndex).Field23 = AppStartup.BatchItems(rowIndex).Field23
                        AppStartup.HistoryItems(outIndex).Field24 = AppStartup.BatchItems(rowIndex).Field24
                        AppStartup.HistoryItems(outIndex).Field25 = AppStartup.BatchItems(rowIndex).Field25
                        AppStartup.HistoryItems(outIndex).Field26 = AppStartup.BatchItems(rowIndex).Field26
                        ' Field27 is the last of the numbered run before Code. The copy skips from
                        ' here to Code and then Field29 to Field31, and the swap blocks below list
                        ' the same fields.
                        AppStartup.HistoryItems(outIndex).Field27 = AppStartup.BatchItems(rowIndex).Field27
                        ' Field32 and Field33 are not set from the source row here, although the
                        ' sort below moves them along with each entry.
                        AppStartup.HistoryItems(outIndex).Code = AppStartup.BatchItems(rowIndex).Code
                        ' Field29 to Field31 are copied after Code here. In the swap blocks they
                        ' are interleaved elsewhere, which makes no difference because each
                        ' assignment targets its own field.
                        AppStartup.HistoryItems(outIndex).Field29 = AppStartup.BatchItems(rowIndex).Field29
                        AppStartup.HistoryItems(outIndex).Field30 = AppStartup.BatchItems(rowIndex).Field30
                        ' Field31 completes the copy. From this point the slot is fully written,
                        ' apart from the fields this block leaves out.
                        AppStartup.HistoryItems(outIndex).Field31 = AppStartup.BatchItems(rowIndex).Field31
                        ' _runningTotal is never reset in this method, so repeated calls keep
                        ' adding to it. If Amount is not numeric, CDbl throws after the row has
                        ' already been copied into slot outIndex, and that row is neither summed
                        ' nor counted.
                        _runningTotal += CDbl(AppStartup.BatchItems(rowIndex).Amount)
                        ' outIndex only advances after the copy and the sum, so a failure on this
                        ' row leaves its slot filled but uncounted.
                        outIndex += 1
                    End If
                End If
            Next

            ' Every outer pass assigns startIndex before the inner loop reads it. This 0 is
            ' therefore never the value the inner loop starts from.
            startIndex = 0
            ' BatchRows(0) is used as the scratch slot for each swap. The ReDim without Preserve
            ' throws away whatever BatchRows held before, so after this method BatchRows has a
            ' single element holding the last swapped entry.
            ReDim AppStartup.BatchRows(0)

            ' The sort reads serials with Val while the filter above used CDbl, and the two can
            ' disagree. Under a culture with comma grouping, CDbl("1,000") gives 1000 but Val
            ' stops at the comma and gives 1, so that row sorts as serial 1.
            For outer = 0 To UBound(AppStartup.HistoryItems)
                ' When outer is the last index, inner starts at outer itself. The entry is
                ' compared with itself, the >= test is true, and it is swapped with itself,
                ' leaving it unchanged.
                If outer = UBound(AppStartup.HistoryItems) Then
                    ' Without this branch startIndex would be UBound + 1 and the inner loop would
                    ' run zero times. With three entries (UBound 2), outer = 2 makes startIndex 2,
                    ' giving one self-comparison.
                    startIndex = outer
                Else
                    ' Each entry is compared only with those after it, so slots before outer,
                    ' already settled, are never touched again. With UBound 2, outer 0 compares
                    ' against 1 and 2, and outer 1 against 2.
                    startIndex = outer + 1
                End If
                ' This is an exchange sort into ascending order. After each outer pass, slot outer
                ' holds the smallest remaining serial. For example, serials 30, 10, 20 become 10,
                ' 30, 20 at outer = 0 and then 10, 20, 30 at outer = 1.
                For inner = startIndex To UBound(AppStartup.HistoryItems)
                    ' Val reads only the leading number of the string and gives 0 when there is
                    ' none, so "12A" sorts as 12 and a blank serial sorts first. Because the test
                    ' is >=, equal serials are also swapped, so ties do not keep their input
                    ' order.
                    If Val(AppStartup.HistoryItems(outer).SerialNo) >= Val(AppStartup.HistoryItems(inner).SerialNo) Then
                        ' The scratch copy begins here. Each assignment overwrites one field of
                        ' BatchRows(0), so any field not listed keeps the default value the ReDim
                        ' gave it.
                        AppStartup.BatchRows(0).SerialNo = AppStartup.HistoryItems(outer).SerialNo
                        AppStartup.BatchRows(0).Field2 = AppStartup.HistoryItems(outer).Field2
                        AppStartup.BatchRows(0).Field3 = AppStartup.HistoryItems(outer).Field3
                        AppStartup.BatchRows(0).Field4 = AppStartup.HistoryItems(outer).Field4
                        AppStartup.BatchRows(0).Field5 = AppStartup.HistoryItems(outer).Field5
                        AppStartup.BatchRows(0).Field6 = AppStartup.HistoryItems(outer).Field6
                        AppStartup.BatchRows(0).Field7 = AppStartup.HistoryItems(outer).Field7
                        ' Field29 is saved here, after Field7 rather than after Code as in the
                        ' copy loop. The position in the block does not matter, only that all
                        ' three blocks name it.
                        AppStartup.BatchRows(0).Field29 = AppStartup.HistoryItems(outer).Field29
                        ' Amount travels with its row, so each amount stays paired with its
                        ' serial. _runningTotal was summed before sorting and does not depend on
                        ' this order.
                        AppStartup.BatchRows(0).Amount = AppStartup.HistoryItems(outer).Amount
                        AppStartup.BatchRows(0).Field9 = AppStartup.HistoryItems(outer).Field9
                        AppStartup.BatchRows(0).Field10 = AppStartup.HistoryItems(outer).Field10
                        AppStartup.BatchRows(0).Field11 = AppStartup.HistoryItems(outer).Field11
                        AppStartup.BatchRows(0).Field12 = AppStartup.HistoryItems(outer).Field12
                        AppStartup.BatchRows(0).Field13 = AppStartup.HistoryItems(outer).Field13
                        AppStartup.BatchRows(0).Field14 = AppStartup.HistoryItems(outer).Field14
                        AppStartup.BatchRows(0).Field15 = AppStartup.HistoryItems(outer).Field15
                        AppStartup.BatchRows(0).Field30 = AppStartup.HistoryItems(outer).Field30
                        AppStartup.BatchRows(0).Field16 = AppStartup.HistoryItems(outer).Field16
                        AppStartup.BatchRows(0).Field17 = AppStartup.HistoryItems(outer).Field17
                        AppStartup.BatchRows(0).Field18 = AppStartup.HistoryItems(outer).Field18
                        AppStartup.BatchRows(0).Field19 = AppStartup.HistoryItems(outer).Field19
                        AppStartup.BatchRows(0).Field20 = AppStartup.HistoryItems(outer).Field20
                        AppStartup.BatchRows(0).Field21 = AppStartup.HistoryItems(outer).Field21
                        ' Field32 and Field33 are saved, moved and restored in all three blocks.
                        ' Whatever values those slots already held therefore stay with their entry
                        ' through the sort.
                        AppStartup.BatchRows(0).Field32 = AppStartup.HistoryItems(outer).Field32
                        AppStartup.BatchRows(0).Field33 = AppStartup.HistoryItems(outer).Field33
                        AppStartup.BatchRows(0).Field22 = AppStartup.HistoryItems(outer).Field22
                        AppStartup.BatchRows(0).Field23 = AppStartup.HistoryItems(outer).Field23
                        AppStartup.BatchRows(0).Field24 = AppStartup.HistoryItems(outer).Field24
                        AppStartup.BatchRows(0).Field25 = AppStartup.HistoryItems(outer).Field25
                        AppStartup.BatchRows(0).Field26 = AppStartup.HistoryItems(outer).Field26
                        AppStartup.BatchRows(0).Field27 = AppStartup.HistoryItems(outer).Field27
                        AppStartup.BatchRows(0).Code = AppStartup.HistoryItems(outer).Code
                        ' The scratch slot now holds a full copy of entry outer. Only after this
                        ' is it safe to overwrite outer.
                        AppStartup.BatchRows(0).Field31 = AppStartup.HistoryItems(outer).Field31
                        ' The swap goes outer into BatchRows(0), then inner into outer, then
                        ' BatchRows(0) into inner. The scratch copy must be complete before outer
                        ' is overwritten. Any field left out of one of the three blocks would not
                        ' move with its row.
                        AppStartup.HistoryItems(outer).SerialNo = AppStartup.HistoryItems(inner).SerialNo
                        ' Entry outer now takes inner's values. Traced with serials 30 at outer
                        ' and 10 at inner: outer becomes 10 here, and inner is given 30 from the
                        ' scratch slot below.
                        AppStartup.HistoryItems(outer).Field2 = AppStartup.HistoryItems(inner).Field2
                        AppStartup.HistoryItems(outer).Field3 = AppStartup.HistoryItems(inner).Field3
                        AppStartup.HistoryItems(outer).Field4 = AppStartup.HistoryItems(inner).Field4
                        AppStartup.HistoryItems(outer).Field5 = AppStartup.HistoryItems(inner).Field5
                        AppStartup.HistoryItems(outer).Field6 = AppStartup.HistoryItems(inner).Field6
                        AppStartup.HistoryItems(outer).Field7 = AppStartup.HistoryItems(inner).Field7
                        AppStartup.HistoryItems(outer).Field29 = AppStartup.HistoryItems(inner).Field29
                        ' The Amount move keeps the pairing the filter loop set up between a row's
                        ' serial and its amount.
                        AppStartup.HistoryItems(outer).Amount = AppStartup.HistoryItems(inner).Amount
                        AppStartup.HistoryItems(outer).Field9 = AppStartup.HistoryItems(inner).Field9
                        AppStartup.HistoryItems(outer).Field10 = AppStartup.HistoryItems(inner).Field10
                        AppStartup.HistoryItems(outer).Field11 = AppStartup.HistoryItems(inner).Field11
                        AppStartup.HistoryItems(outer).Field12 = AppStartup.HistoryItems(inner).Field12
                        AppStartup.HistoryItems(outer).Field13 = AppStartup.HistoryItems(inner).Field13
                        AppStartup.HistoryItems(outer).Field14 = AppStartup.HistoryItems(inner).Field14
                        AppStartup.HistoryItems(outer).Field15 = AppStartup.HistoryItems(inner).Field15
                        AppStartup.HistoryItems(outer).Field30 = AppStartup.HistoryItems(inner).Field30
                        AppStartup.HistoryItems(outer).Field16 = AppStartup.HistoryItems(inner).Field16
                        AppStartup.HistoryItems(outer).Field17 = AppStartup.HistoryItems(inner).Field17
                        AppStartup.HistoryItems(outer).Field18 = AppStartup.HistoryItems(inner).Field18
                        AppStartup.HistoryItems(outer).Field19 = AppStartup.HistoryItems(inner).Field19
                        AppStartup.HistoryItems(outer).Field20 = AppStartup.HistoryItems(inner).Field20
                        AppStartup.HistoryItems(outer).Field21 = AppStartup.HistoryItems(inner).Field21
                        ' Field32 and Field33 move from inner to outer here, matching their
                        ' entries in the scratch block above.
                        AppStartup.HistoryItems(outer).Field32 = AppStartup.HistoryItems(inner).Field32
                        AppStartup.HistoryItems(outer).Field33 = AppStartup.HistoryItems(inner).Field33
                        AppStartup.HistoryItems(outer).Field22 = AppStartup.HistoryItems(inner).Field22
                        AppStartup.HistoryItems(outer).Field23 = AppStartup.HistoryItems(inner).Field23
                        AppStartup.HistoryItems(outer).Field24 = AppStartup.HistoryItems(inner).Field24
                        AppStartup.HistoryItems(outer).Field25 = AppStartup.HistoryItems(inner).Field25
                        AppStartup.HistoryItems(outer).Field26 = AppStartup.HistoryItems(inner).Field26
                        AppStartup.HistoryItems(outer).Field27 = AppStartup.HistoryItems(inner).Field27
                        AppStartup.HistoryItems(outer).Code = AppStartup.HistoryItems(inner).Code
                        ' At this point outer and inner hold the same values. The original outer
                        ' now exists only in BatchRows(0).
                        AppStartup.HistoryItems(outer).Field31 = AppStartup.HistoryItems(inner).Field31
                        ' Entry inner is restored from the scratch copy, which completes the swap.
                        ' BatchRows(0) still holds that same copy afterward, and that is what the
                        ' method leaves in BatchRows if no later swap happens.
                        AppStartup.HistoryItems(inner).SerialNo = AppStartup.BatchRows(0).SerialNo
                        AppStartup.HistoryItems(inner).Field2 = AppStartup.BatchRows(0).Field2
                        AppStartup.HistoryItems(inner).Field3 = AppStartup.BatchRows(0).Field3
                        AppStartup.HistoryItems(inner).Field4 = AppStartup.BatchRows(0).Field4
                        AppStartup.HistoryItems(inner).Field5 = AppStartup.BatchRows(0).Field5
                        AppStartup.HistoryItems(inner).Field6 = AppStartup.BatchRows(0).Field6
                        AppStartup.HistoryItems(inner).Field7 = AppStartup.BatchRows(0).Field7
                        AppStartup.HistoryItems(inner).Field29 = AppStartup.BatchRows(0).Field29
                        ' Amount is put back from scratch like every other field, so the swapped
                        ' entry keeps its own amount.
                        AppStartup.HistoryItems(inner).Amount = AppStartup.BatchRows(0).Amount
                        AppStartup.HistoryItems(inner).Field9 = AppStartup.BatchRows(0).Field9
                        AppStartup.HistoryItems(inner).Field10 = AppStartup.BatchRows(0).Field10
                        AppStartup.HistoryItems(inner).Field11 = AppStartup.BatchRows(0).Field11
                        AppStartup.HistoryItems(inner).Field12 = AppStartup.BatchRows(0).Field12
                        AppStartup.HistoryItems(inner).Field13 = AppStartup.BatchRows(0).Field13
                        AppStartup.HistoryItems(inner).Field14 = AppStartup.BatchRows(0).Field14
                        AppStartup.HistoryItems(inner).Field15 = AppStartup.BatchRows(0).Field15
                        AppStartup.HistoryItems(inner).Field30 = AppStartup.BatchRows(0).Field30
                        AppStartup.HistoryItems(inner).Field16 = AppStartup.BatchRows(0).Field16
                        AppStartup.HistoryItems(inner).Field17 = AppStartup.BatchRows(0).Field17
                        AppStartup.HistoryItems(inner).Field18 = AppStartup.BatchRows(0).Field18
                        AppStartup.HistoryItems(inner).Field19 = AppStartup.BatchRows(0).Field19
                        AppStartup.HistoryItems(inner).Field20 = AppStartup.BatchRows(0).Field20
                        AppStartup.HistoryItems(inner).Field21 = AppStartup.BatchRows(0).Field21
                        AppStartup.HistoryItems(inner).Field32 = AppStartup.BatchRows(0).Field32
                        AppStartup.HistoryItems(inner).Field33 = AppStartup.BatchRows(0).Field33
                        AppStartup.HistoryItems(inner).Field22 = AppStartup.BatchRows(0).Field22
                        AppStartup.HistoryItems(inner).Field23 = AppStartup.BatchRows(0).Field23
                        AppStartup.HistoryItems(inner).Field24 = AppStartup.BatchRows(0).Field24
                        AppStartup.HistoryItems(inner).Field25 = AppStartup.BatchRows(0).Field25
                        AppStartup.HistoryItems(inner).Field26 = AppStartup.BatchRows(0).Field26
                        AppStartup.HistoryItems(inner).Field27 = AppStartup.BatchRows(0).Field27
                        AppStartup.HistoryItems(inner).Code = AppStartup.BatchRows(0).Code
                        ' Field31 ends the restore. All three blocks touch the same fields, so no
                        ' value is split between two entries after a swap.
                        AppStartup.HistoryItems(inner).Field31 = AppStartup.BatchRows(0).Field31
                    End If
                Next
            Next

            ' This clears the scratch slot again before the second pass.
            ReDim AppStartup.BatchRows(0)

            ' This pass does nothing unless HistoryItems has at least three entries. With two
            ' (UBound 1) the outer loop runs for 0, but the inner loop goes from 1 to 0 and never
            ' runs. With one entry the outer loop itself runs from 0 to -1 and is skipped.
            For outer = 0 To UBound(AppStartup.HistoryItems) - 1
                ' Both bounds stop at UBound - 1, so the last slot is never compared here. The
                ' first pass already leaves the list ascending by Val(SerialNo), and the test is
                ' >=, so the only swaps this pass makes are between entries with equal serial
                ' numbers.
                For inner = outer + 1 To UBound(AppStartup.HistoryItems) - 1
                    ' Traced with serials 5, 5, 7, 9 (UBound 3): outer 0 with inner 1 finds 5 >= 5
                    ' and swaps the two fives. Outer 0 with inner 2 finds 5 >= 7 false. Outer 1
                    ' with inner 2 also finds nothing to swap.
                    If Val(AppStartup.HistoryItems(outer).SerialNo) >= Val(AppStartup.HistoryItems(inner).SerialNo) Then
                        ' The scratch copy in this pass lists the same fields as in the first
                        ' pass, so equal-serial entries are exchanged whole.
                        AppStartup.BatchRows(0).SerialNo = AppStartup.HistoryItems(outer).SerialNo
                        AppStartup.BatchRows(0).Field2 = AppStartup.HistoryItems(outer).Field2
                        AppStartup.BatchRows(0).Field3 = AppStartup.HistoryItems(outer).Field3
                        AppStartup.BatchRows(0).Field4 = AppStartup.HistoryItems(outer).Field4
                        AppStartup.BatchRows(0).Field5 = AppStartup.HistoryItems(outer).Field5
                        AppStartup.BatchRows(0).Field6 = AppStartup.HistoryItems(outer).Field6
                        AppStartup.BatchRows(0).Field7 = AppStartup.HistoryItems(outer).Field7
                        AppStartup.BatchRows(0).Field29 = AppStartup.HistoryItems(outer).Field29
                        AppStartup.BatchRows(0).Amount = AppStartup.HistoryItems(outer).Amount
                        AppStartup.BatchRows(0).Field9 = AppStartup.HistoryItems(outer).Field9
                        AppStartup.BatchRows(0).Field10 = AppStartup.HistoryItems(outer).Field10
                        AppStartup.BatchRows(0).Field11 = AppStartup.HistoryItems(outer).Field11
                        AppStartup.BatchRows(0).Field12 = AppStartup.HistoryItems(outer).Field12
                        AppStartup.BatchRows(0).Field13 = AppStartup.HistoryItems(outer).Field13
                        AppStartup.BatchRows(0).Field14 = AppStartup.HistoryItems(outer).Field14
                        AppStartup.BatchRows(0).Field15 = AppStartup.HistoryItems(outer).Field15
                        AppStartup.BatchRows(0).Field30 = AppStartup.HistoryItems(outer).Field30
                        AppStartup.BatchRows(0).Field16 = AppStartup.HistoryItems(outer).Field16
                        AppStartup.BatchRows(0).Field17 = AppStartup.HistoryItems(outer).Field17
                        AppStartup.BatchRows(0).Field18 = AppStartup.HistoryItems(outer).Field18
                        AppStartup.BatchRows(0).Field19 = AppStartup.HistoryItems(outer).Field19
                        AppStartup.BatchRows(0).Field20 = AppStartup.HistoryItems(outer).Field20
                        AppStartup.BatchRows(0).Field21 = AppStartup.HistoryItems(outer).Field21
                        AppStartup.BatchRows(0).Field32 = AppStartup.HistoryItems(outer).Field32
                        AppStartup.BatchRows(0).Field33 = AppStartup.HistoryItems(outer).Field33
                        AppStartup.BatchRows(0).Field22 = AppStartup.HistoryItems(outer).Field22
                        AppStartup.BatchRows(0).Field23 = AppStartup.HistoryItems(outer).Field23
                        AppStartup.BatchRows(0).Field24 = AppStartup.HistoryItems(outer).Field24
                        AppStartup.BatchRows(0).Field25 = AppStartup.HistoryItems(outer).Field25
                        AppStartup.BatchRows(0).Field26 = AppStartup.HistoryItems(outer).Field26
                        AppStartup.BatchRows(0).Field27 = AppStartup.HistoryItems(outer).Field27
                        AppStartup.BatchRows(0).Code = AppStartup.HistoryItems(outer).Code
                        AppStartup.BatchRows(0).Field31 = AppStartup.HistoryItems(outer).Field31
                        ' Entry outer takes inner's values, which here can only be an entry with
                        ' the same serial.
                        AppStartup.HistoryItems(outer).SerialNo = AppStartup.HistoryItems(inner).SerialNo
                        AppStartup.HistoryItems(outer).Field2 = AppStartup.HistoryItems(inner).Field2
                        AppStartup.HistoryItems(outer).Field3 = AppStartup.HistoryItems(inner).Field3
                        AppStartup.HistoryItems(outer).Field4 = AppStartup.HistoryItems(inner).Field4
                        AppStartup.HistoryItems(outer).Field5 = AppStartup.HistoryItems(inner).Field5
                        AppStartup.HistoryItems(outer).Field6 = AppStartup.HistoryItems(inner).Field6
                        AppStartup.HistoryItems(outer).Field7 = AppStartup.HistoryItems(inner).Field7
                        AppStartup.HistoryItems(outer).Field29 = AppStartup.HistoryItems(inner).Field29
                        AppStartup.HistoryItems(outer).Amount = AppStartup.HistoryItems(inner).Amount
                        AppStartup.HistoryItems(outer).Field9 = AppStartup.HistoryItems(inner).Field9
                        AppStartup.HistoryItems(outer).Field10 = AppStartup.HistoryItems(inner).Field10
                        AppStartup.HistoryItems(outer).Field11 = AppStartup.HistoryItems(inner).Field11
                        AppStartup.HistoryItems(outer).Field12 = AppStartup.HistoryItems(inner).Field12
                        AppStartup.HistoryItems(outer).Field13 = AppStartup.HistoryItems(inner).Field13
                        AppStartup.HistoryItems(outer).Field14 = AppStartup.HistoryItems(inner).Field14
                        AppStartup.HistoryItems(outer).Field15 = AppStartup.HistoryItems(inner).Field15
                        AppStartup.HistoryItems(outer).Field30 = AppStartup.HistoryItems(inner).Field30
                        AppStartup.HistoryItems(outer).Field16 = AppStartup.HistoryItems(inner).Field16
                        AppStartup.HistoryItems(outer).Field17 = AppStartup.HistoryItems(inner).Field17
                        AppStartup.HistoryItems(outer).Field18 = AppStartup.HistoryItems(inner).Field18
                        AppStartup.HistoryItems(outer).Field19 = AppStartup.HistoryItems(inner).Field19
                        AppStartup.HistoryItems(outer).Field20 = AppStartup.HistoryItems(inner).Field20
                        AppStartup.HistoryItems(outer).Field21 = AppStartup.HistoryItems(inner).Field21
                        AppStartup.HistoryItems(outer).Field32 = AppStartup.HistoryItems(inner).Field32
                        AppStartup.HistoryItems(outer).Field33 = AppStartup.HistoryItems(inner).Field33
                        AppStartup.HistoryItems(outer).Field22 = AppStartup.HistoryItems(inner).Field22
                        AppStartup.HistoryItems(outer).Field23 = AppStartup.HistoryItems(inner).Field23
                        AppStartup.HistoryItems(outer).Field24 = AppStartup.HistoryItems(inner).Field24
                        AppStartup.HistoryItems(outer).Field25 = AppStartup.HistoryItems(inner).Field25
                        AppStartup.HistoryItems(outer).Field26 = AppStartup.HistoryItems(inner).Field26
                        AppStartup.HistoryItems(outer).Field27 = AppStartup.HistoryItems(inner).Field27
                        AppStartup.HistoryItems(outer).Code = AppStartup.HistoryItems(inner).Code
                        AppStartup.HistoryItems(outer).Field31 = AppStartup.HistoryItems(inner).Field31
                        ' Entry inner is restored from scratch. Afterward BatchRows(0) again holds
                        ' the last entry moved through it.
                        AppStartup.HistoryItems(inner).SerialNo = AppStartup.BatchRows(0).SerialNo
                        AppStartup.HistoryItems(inner).Field2 = AppStartup.BatchRows(0).Field2
                        AppStartup.HistoryItems(inner).Field3 = AppStartup.BatchRows(0).Field3
                        AppStartup.HistoryItems(inner).Field4 = AppStartup.BatchRows(0).Field4
                        AppStartup.HistoryItems(inner).Field5 = AppStartup.BatchRows(0).Field5
                        AppStartup.HistoryItems(inner).Field6 = AppStartup.BatchRows(0).Field6
                        AppStartup.HistoryItems(inner).Field7 = AppStartup.BatchRows(0).Field7
                        AppStartup.HistoryItems(inner).Field29 = AppStartup.BatchRows(0).Field29
                        AppStartup.HistoryItems(inner).Amount = AppStartup.BatchRows(0).Amount
                        AppStartup.HistoryItems(inner).Field9 = AppStartup.BatchRows(0).Field9
                        AppStartup.HistoryItems(inner).Field10 = AppStartup.BatchRows(0).Field10
                        AppStartup.HistoryItems(inner).Field11 = AppStartup.BatchRows(0).Field11
                        AppStartup.HistoryItems(inner).Field12 = AppStartup.BatchRows(0).Field12
                        AppStartup.HistoryItems(inner).Field13 = AppStartup.BatchRows(0).Field13
                        AppStartup.HistoryItems(inner).Field14 = AppStartup.BatchRows(0).Field14
                        AppStartup.HistoryItems(inner).Field15 = AppStartup.BatchRows(0).Field15
                        AppStartup.HistoryItems(inner).Field30 = AppStartup.BatchRows(0).Field30
                        AppStartup.HistoryItems(inner).Field16 = AppStartup.BatchRows(0).Field16
                        AppStartup.HistoryItems(inner).Field17 = AppStartup.BatchRows(0).Field17
                        AppStartup.HistoryItems(inner).Field18 = AppStartup.BatchRows(0).Field18
                        AppStartup.HistoryItems(inner).Field19 = AppStartup.BatchRows(0).Field19
                        AppStartup.HistoryItems(inner).Field20 = AppStartup.BatchRows(0).Field20
                        AppStartup.HistoryItems(inner).Field21 = AppStartup.BatchRows(0).Field21
                        AppStartup.HistoryItems(inner).Field32 = AppStartup.BatchRows(0).Field32
                        AppStartup.HistoryItems(inner).Field33 = AppStartup.BatchRows(0).Field33
                        AppStartup.HistoryItems(inner).Field22 = AppStartup.BatchRows(0).Field22
                        AppStartup.HistoryItems(inner).Field23 = AppStartup.BatchRows(0).Field23
                        AppStartup.HistoryItems(inner).Field24 = AppStartup.BatchRows(0).Field24
                        AppStartup.HistoryItems(inner).Field25 = AppStartup.BatchRows(0).Field25
                        AppStartup.HistoryItems(inner).Field26 = AppStartup.BatchRows(0).Field26
                        AppStartup.HistoryItems(inner).Field27 = AppStartup.BatchRows(0).Field27
                        AppStartup.HistoryItems(inner).Code = AppStartup.BatchRows(0).Code
                        ' Field31 closes the last block. After this the method returns with
                        ' HistoryItems sorted by Val(SerialNo) and BatchRows left at one element.
                        AppStartup.HistoryItems(inner).Field31 = AppStartup.BatchRows(0).Field31
                    End If
                Next
            Next
        Catch ex As Exception
            ' A bare Throw passes on the same exception object with its original stack trace, so
            ' the caller sees where inside the method it was raised.
            Throw
        End Try

    End Sub

End Class
