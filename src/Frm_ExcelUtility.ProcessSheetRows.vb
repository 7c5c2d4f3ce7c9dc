' Copies selected TaxSections rows into HistorySections, keeps running totals, may relabel source
' rows, and then sorts HistoryRows by numeric SerialNo. ProcessSheetRows filters TaxSections by
' section code and by HasMatchingEntry. It appends a field-by-field copy of each accepted row and
' passes that row's key to CopyRecordByKey. If no copied row had a positive key, every
' HistorySections row gets ErrorCount as its key. The sort swaps rows through BatchRows(0), and
' the unqualified RowsAdded, QuantityTotal and DetailValue are added to here without being reset.
Imports System.Threading
Imports Activation

Partial Public Class Frm_ExcelUtility
  Inherits System.Windows.Forms.Form

  Private Sub ProcessSheetRows()
    ' This runs before the Try, so TempWorkItem takes ActiveWorkItem's value even when the method
    ' leaves early because the source is empty.
    AppStartup.TempWorkItem = AppStartup.ActiveWorkItem
    ' The event is created unsignalled, and nothing in this method sets it, so each wait call
    ' below finds its handle not signalled.
    Dim waitEvent As New ManualResetEvent(False)
    Dim waitHandles(0) As IntPtr
    ' DangerousGetHandle gives out the raw handle without holding a reference on it. The handle is
    ' usable only until waitEvent.Close in the Finally block, which is why every wait call sits
    ' inside the Try.
    waitHandles(0) = waitEvent.SafeWaitHandle.DangerousGetHandle()
    Dim handleIndex As Integer = 0
    ' Both are Double, but they only ever hold whole numbers here. i also serves as the loop
    ' counter of both HistorySections loops.
    Dim destIndex, i As Double
    ' This becomes True once any row copied in this run has a LinkKey whose numeric value is above
    ' 0. It decides whether the key rewrite after the first loop runs.
    Dim hasKey As Boolean = False
    ' Any exception ends the method with its message shown. HistorySections, the totals and
    ' HistoryRows stay in whatever state they had reached.
    Try
      ' Keeps element 0 of HistoryRows and discards any later elements. Apart from this line, the
      ' method never resizes HistoryRows.
      ReDim Preserve AppStartup.HistoryRows(0)
      ' destIndex is the next free slot in HistorySections. After the loop it is also the number
      ' of rows copied in this run.
      destIndex = 0
      ' The early Exit Sub still runs the Finally block, so the event is closed. No totals,
      ' HistorySections rows or TaxSections codes are touched on this path.
      If IsSourceEmpty() Then
        Exit Sub
      End If
      ' k and l index HistoryRows in the two sorting passes. startIndex is where the inner loop of
      ' the first pass begins.
      Dim k, l, startIndex As Integer

      ' Visits every TaxSections row, but destIndex advances only for copied rows, so
      ' HistorySections is filled without gaps. For example, if source rows 0 and 2 are accepted,
      ' they land in HistorySections(0) and HistorySections(1).
      For i = 0 To UBound(AppStartup.TaxSections)
        ' A row is considered only when its SectionCode exactly equals one of three fixed codes.
        ' Rows failing this test are not copied, totalled or relabelled.
        If AppStartup.TaxSections(i).SectionCode = StringDecoder.ReadString(28448) Or AppStartup.TaxSections(i).SectionCode = StringDecoder.ReadString(28199) Or AppStartup.TaxSections(i).SectionCode = StringDecoder.ReadString(28087) Then
          ' Val gives 0 for an empty or non-numeric LinkKey, where CDbl would throw. Such a row
          ' is checked with key 0 and does not end the run.
          If Not HasMatchingEntry(Val(AppStartup.TaxSections(i).LinkKey)) Then
            ' Grows HistorySections by one element per accepted row and keeps the earlier entries.
            ' On the first accepted row destIndex is 0, which cuts any array left from an earlier
            ' run down to one element. Fields this block does not assign keep what that element
            ' already held; elements added by later growth start at default values.
            ReDim Preserve AppStartup.HistorySections(destIndex)
            ' RowsAdded is incremented here and not reset anywhere in this method, so the test
            ' after the loop also sees any count it carried in.
            RowsAdded += 1
            ' Fields are copied one at a time. A field added to the row type is not carried into
            ' HistorySections unless a matching line is added here and in the rewrite loop below.
            AppStartup.HistorySections(destIndex).SerialNo = AppStartup.TaxSections(i).SerialNo
            AppStartup.HistorySections(destIndex).RowRef = AppStartup.TaxSections(i).RowRef
            AppStartup.HistorySections(destIndex).Column03 = AppStartup.TaxSections(i).Column03
            AppStartup.HistorySections(destIndex).DeducteeName = AppStartup.TaxSections(i).DeducteeName
            AppStartup.HistorySections(destIndex).Column05 = AppStartup.TaxSections(i).Column05
            AppStartup.HistorySections(destIndex).Column06 = AppStartup.TaxSections(i).Column06
            AppStartup.HistorySections(destIndex).Column07 = AppStartup.TaxSections(i).Column07
            AppStartup.HistorySections(destIndex).PaidAmount = AppStartup.TaxSections(i).PaidAmount
            AppStartup.HistorySections(destIndex).Column09 = AppStartup.TaxSections(i).Column09
            AppStartup.HistorySections(destIndex).Column10 = AppStartup.TaxSections(i).Column10
            AppStartup.HistorySections(destIndex).Column11 = AppStartup.TaxSections(i).Column11
            AppStartup.HistorySections(destIndex).Column12 = AppStartup.TaxSections(i).Column12
            AppStartup.HistorySections(destIndex).Column13 = AppStartup.TaxSections(i).Column13
            AppStartup.HistorySections(destIndex).ItemCode = AppStartup.TaxSections(i).ItemCode
            AppStartup.HistorySections(destIndex).ItemText = AppStartup.TaxSections(i).ItemText
            AppStartup.HistorySections(destIndex).TaxAmount = AppStartup.TaxSections(i).TaxAmount
            AppStartup.HistorySections(destIndex).Column17 = AppStartup.TaxSections(i).Column17
            AppStartup.HistorySections(destIndex).Column18 = AppStartup.TaxSections(i).Column18
            AppStartup.HistorySections(destIndex).Column19 = AppStartup.TaxSections(i).Column19
            AppStartup.HistorySections(destIndex).Column20 = AppStartup.TaxSections(i).Column20
            AppStartup.HistorySections(destIndex).LinkKey = AppStartup.TaxSections(i).LinkKey
            AppStartup.HistorySections(destIndex).Column22 = AppStartup.TaxSections(i).Column22
            AppStartup.HistorySections(destIndex).Column23 = AppStartup.TaxSections(i).Column23
            AppStartup.HistorySections(destIndex).Column24 = AppStartup.TaxSections(i).Column24
            AppStartup.HistorySections(destIndex).Column25 = AppStartup.TaxSections(i).Column25
            AppStartup.HistorySections(destIndex).OtherName = AppStartup.TaxSections(i).OtherName
            AppStartup.HistorySections(destIndex).Column27 = AppStartup.TaxSections(i).Column27
            AppStartup.HistorySections(destIndex).GroupCode = AppStartup.TaxSections(i).GroupCode
            ' SectionCode is copied before the relabel step further down, so the copy keeps the
            ' code that passed the filter.
            AppStartup.HistorySections(destIndex).SectionCode = AppStartup.TaxSections(i).SectionCode
            AppStartup.HistorySections(destIndex).Column30 = AppStartup.TaxSections(i).Column30
            AppStartup.HistorySections(destIndex).Column31 = AppStartup.TaxSections(i).Column31
            AppStartup.HistorySections(destIndex).Column32 = AppStartup.TaxSections(i).Column32
            AppStartup.HistorySections(destIndex).Column33 = AppStartup.TaxSections(i).Column33
            AppStartup.HistorySections(destIndex).Column34 = AppStartup.TaxSections(i).Column34
            ' Which extra columns are copied depends on DownloadUrl: 35 through 47 for one fixed
            ' value, 48 through 50 for another, and none otherwise.
            If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
              AppStartup.HistorySections(destIndex).Column35 = AppStartup.TaxSections(i).Column35
              AppStartup.HistorySections(destIndex).Column36 = AppStartup.TaxSections(i).Column36
              AppStartup.HistorySections(destIndex).Column37 = AppStartup.TaxSections(i).Column37
              AppStartup.HistorySections(destIndex).Column38 = AppStartup.TaxSections(i).Column38
              AppStartup.HistorySections(destIndex).Column39 = AppStartup.TaxSections(i).Column39
              AppStartup.HistorySections(destIndex).Column40 = AppStartup.TaxSections(i).Column40
              AppStartup.HistorySections(destIndex).Column41 = AppStartup.TaxSections(i).Column41
              AppStartup.HistorySections(destIndex).Column42 = AppStartup.TaxSections(i).Column42
              AppStartup.HistorySections(destIndex).Column43 = AppStartup.TaxSections(i).Column43
              AppStartup.HistorySections(destIndex).Column44 = AppStartup.TaxSections(i).Column44
              AppStartup.HistorySections(destIndex).Column45 = AppStartup.TaxSections(i).Column45
              AppStartup.HistorySections(destIndex).Column46 = AppStartup.TaxSections(i).Column46
              AppStartup.HistorySections(destIndex).Column47 = AppStartup.TaxSections(i).Column47
            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
              AppStartup.HistorySections(destIndex).Column48 = AppStartup.TaxSections(i).Column48
              AppStartup.HistorySections(destIndex).Column49 = AppStartup.TaxSections(i).Column49
              ' Column50 is stored as the number Val reads from it, turned back into text. "007"
              ' becomes "7", "12.50" becomes "12.5", and a blank or non-numeric value becomes "0".
              AppStartup.HistorySections(destIndex).Column50 = CStr(Val(AppStartup.TaxSections(i).Column50))
            End If
            ' PaidAmount is left out of QuantityTotal for one of the three accepted codes, while
            ' TaxAmount goes into DetailValue for all three. The test reads the source SectionCode
            ' before the relabel below can change it.
            If AppStartup.TaxSections(i).SectionCode <> StringDecoder.ReadString(28199) Then
              ' Val reads digits up to the first character it cannot use. So "150.75" adds 150.75,
              ' "1,500" adds only 1, and a blank amount adds 0.
              QuantityTotal += Val(AppStartup.TaxSections(i).PaidAmount)
            End If
            ' DetailValue is added to, not reset, in this method, so it keeps growing across calls
            ' unless something else clears it.
            DetailValue += Val(AppStartup.TaxSections(i).TaxAmount)
            ' Only a key greater than 0 counts. Blank, zero, negative or non-numeric keys leave
            ' hasKey False.
            If Val(AppStartup.HistorySections(destIndex).LinkKey) > 0 Then
              hasKey = True
            End If
            ' This LinkKey is read with Val, as in the HasMatchingEntry call, so a blank or
            ' non-numeric key gives 0.
            CopyRecordByKey(Val(AppStartup.HistorySections(destIndex).LinkKey))
            ' The relabel is the last step for this row. It applies when OtherName is non-empty
            ' and differs from DeducteeName once both are trimmed, so "Ann " and "Ann" count as
            ' equal. Neither name may equal any of three fixed values.
            If Len(AppStartup.TaxSections(i).OtherName) > 0 Then
              If Trim(AppStartup.TaxSections(i).OtherName) <> Trim(AppStartup.TaxSections(i).DeducteeName) Then
                If AppStartup.TaxSections(i).OtherName <> StringDecoder.ReadString(34466) And AppStartup.TaxSections(i).OtherName <> StringDecoder.ReadString(34487) And AppStartup.TaxSections(i).OtherName <> StringDecoder.ReadString(34445) Then
                  If AppStartup.TaxSections(i).DeducteeName <> StringDecoder.ReadString(34466) And AppStartup.TaxSections(i).DeducteeName <> StringDecoder.ReadString(34487) And AppStartup.TaxSections(i).DeducteeName <> StringDecoder.ReadString(34445) Then
                    ' Only the TaxSections row changes; its HistorySections copy keeps the earlier
                    ' code. This row has already passed the test at the top of the loop, so the
                    ' new code matters only to later readers of TaxSections.
                    AppStartup.TaxSections(i).SectionCode = StringDecoder.ReadString(25585)
                  End If
                End If
              End If
            End If
            ' Advances only after a row is copied. Rows rejected by either test leave it
            ' unchanged.
            destIndex += 1
          End If
        End If
        ' Called once per TaxSections row, accepted or not, with a zero timeout and the single
        ' handle of waitEvent. waitResult is not read.
        Dim waitResult As Integer = CoWaitForMultipleHandles(0, 0, waitHandles.Length, waitHandles, handleIndex)
      Next

      ' The key rewrite runs only when at least one row has been counted and no row copied in this
      ' run had a positive key.
      If Not hasKey And RowsAdded >= 1 Then
        ' The same ErrorCount is then written into every HistorySections row's LinkKey. So the key
        ' passed here matches them all: an ErrorCount of 5 gives every row the LinkKey "5".
        CopyRecordByKey(AppStartup.ErrorCount)
        ' Restarting at 0 lines destIndex up with i, so the rewrite walks HistorySections from its
        ' first element.
        destIndex = 0
        ' i and destIndex both start at 0 and advance together, so each row is copied onto itself
        ' and only LinkKey changes. The DownloadUrl branch copies Column50 as it stands, since it
        ' was already normalised when first copied.
        For i = 0 To UBound(AppStartup.HistorySections)
          AppStartup.HistorySections(destIndex).SerialNo = AppStartup.HistorySections(i).SerialNo
          AppStartup.HistorySections(destIndex).RowRef = AppStartup.HistorySections(i).RowRef
          AppStartup.HistorySections(destIndex).Column03 = AppStartup.HistorySections(i).Column03
          AppStartup.HistorySections(destIndex).DeducteeName = AppStartup.HistorySections(i).DeducteeName
          AppStartup.HistorySections(destIndex).Column05 = AppStartup.HistorySections(i).Column05
          AppStartup.HistorySections(destIndex).Column06 = AppStartup.HistorySections(i).Column06
          AppStartup.HistorySections(destIndex).Column07 = AppStartup.HistorySections(i).Column07
          AppStartup.HistorySections(destIndex).PaidAmount = AppStartup.HistorySections(i).PaidAmount
          AppStartup.HistorySections(destIndex).Column09 = AppStartup.HistorySections(i).Column09
          AppStartup.HistorySections(destIndex).Column10 = AppStartup.HistorySections(i).Column10
          AppStartup.HistorySections(destIndex).Column11 = AppStartup.HistorySections(i).Column11
          AppStartup.HistorySections(destIndex).Column12 = AppStartup.HistorySections(i).Column12
          AppStartup.HistorySections(destIndex).Column13 = AppStartup.HistorySections(i).Column13
          AppStartup.HistorySections(destIndex).ItemCode = AppStartup.HistorySections(i).ItemCode
          AppStartup.HistorySections(destIndex).ItemText = AppStartup.HistorySections(i).ItemText
          AppStartup.HistorySections(destIndex).TaxAmount = AppStartup.HistorySections(i).TaxAmount
          AppStartup.HistorySections(destIndex).Column17 = AppStartup.HistorySections(i).Column17
          AppStartup.HistorySections(destIndex).Column18 = AppStartup.HistorySections(i).Column18
          AppStartup.HistorySections(destIndex).Column19 = AppStartup.HistorySections(i).Column19
          AppStartup.HistorySections(destIndex).Column20 = AppStartup.HistorySections(i).Column20
          ' Every row receives the same key text, which is the ErrorCount passed to
          ' CopyRecordByKey just before this loop.
          AppStartup.HistorySections(destIndex).LinkKey = CStr(AppStartup.ErrorCount)
          AppStartup.HistorySections(destIndex).Column22 = AppStartup.HistorySections(i).Column22
          AppStartup.HistorySections(destIndex).Column23 = AppStartup.HistorySections(i).Column23
          AppStartup.HistorySections(destIndex).Column24 = AppStartup.HistorySections(i).Column24
          AppStartup.HistorySections(destIndex).Column25 = AppStartup.HistorySections(i).Column25
          AppStartup.HistorySections(destIndex).OtherName = AppStartup.HistorySections(i).OtherName
          AppStartup.HistorySections(destIndex).Column27 = AppStartup.HistorySections(i).Column27
          AppStartup.HistorySections(destIndex).GroupCode = AppStartup.HistorySections(i).GroupCode
          AppStartup.HistorySections(destIndex).SectionCode = AppStartup.HistorySections(i).SectionCode
          AppStartup.HistorySections(destIndex).Column30 = AppStartup.HistorySections(i).Column30
          AppStartup.HistorySections(destIndex).Column31 = AppStartup.HistorySections(i).Column31
          AppStartup.HistorySections(destIndex).Column32 = AppStartup.HistorySections(i).Column32
          AppStartup.HistorySections(destIndex).Column33 = AppStartup.HistorySections(i).Column33
          AppStartup.HistorySections(destIndex).Column34 = AppStartup.HistorySections(i).Column34
          ' This is the same DownloadUrl choice as in the first copy, so the rewrite covers the
          ' same columns that copy filled.
          If AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
            AppStartup.HistorySections(destIndex).Column35 = AppStartup.HistorySections(i).Column35
            AppStartup.HistorySections(destIndex).Column36 = AppStartup.HistorySections(i).Column36
            AppStartup.HistorySections(destIndex).Column37 = AppStartup.HistorySections(i).Column37
            AppStartup.HistorySections(destIndex).Column38 = AppStartup.HistorySections(i).Column38
            AppStartup.HistorySections(destIndex).Column39 = AppStartup.HistorySections(i).Column39
            AppStartup.HistorySections(destIndex).Column40 = AppStartup.HistorySections(i).Column40
            AppStartup.HistorySections(destIndex).Column41 = AppStartup.HistorySections(i).Column41
            AppStartup.HistorySections(destIndex).Column42 = AppStartup.HistorySections(i).Column42
            AppStartup.HistorySections(destIndex).Column43 = AppStartup.HistorySections(i).Column43
            AppStartup.HistorySections(destIndex).Column44 = AppStartup.HistorySections(i).Column44
            AppStartup.HistorySections(destIndex).Column45 = AppStartup.HistorySections(i).Column45
            AppStartup.HistorySections(destIndex).Column46 = AppStartup.HistorySections(i).Column46
            AppStartup.HistorySections(destIndex).Column47 = AppStartup.HistorySections(i).Column47
          ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            AppStartup.HistorySections(destIndex).Column48 = AppStartup.HistorySections(i).Column48
            AppStartup.HistorySections(destIndex).Column49 = AppStartup.HistorySections(i).Column49
            AppStartup.HistorySections(destIndex).Column50 = AppStartup.HistorySections(i).Column50
          End If
          destIndex += 1
          ' As in the first loop, there is one zero-timeout wait call per row, and it must come
          ' before waitEvent.Close in the Finally block.
          Dim waitResult As Integer = CoWaitForMultipleHandles(0, 0, waitHandles.Length, waitHandles, handleIndex)
        Next
      End If

      startIndex = 0
      ' Without Preserve, BatchRows becomes one fresh element and any earlier contents are lost.
      ' It is used only to hold one row during each swap.
      ReDim AppStartup.BatchRows(0)
      ' Exchange sort into ascending numeric SerialNo: row k is swapped with any later row whose
      ' SerialNo is not larger. Traced with "3","1","2": at k=0, 3>=1 gives 1,3,2; at k=1, 3>=2
      ' gives 1,2,3.
      For k = 0 To UBound(AppStartup.HistoryRows)
        ' For the last index there is no later row, so l starts at k itself. The >= test is then
        ' true and the row is swapped with itself, leaving it unchanged. With a single row this is
        ' the only comparison made.
        If k = UBound(AppStartup.HistoryRows) Then
          startIndex = k
        Else
          startIndex = k + 1
        End If
        ' For any k below the last index, l runs over every later row.
        For l = startIndex To UBound(AppStartup.HistoryRows)
          ' Val compares numbers, so "9" sorts before "10", and a blank or non-numeric SerialNo
          ' counts as 0 and moves to the front. Because the test uses >=, rows with equal values
          ' are swapped too, so their relative order is not kept.
          If Val(AppStartup.HistoryRows(k).SerialNo) >= Val(AppStartup.HistoryRows(l).SerialNo) Then
            ' The swap has three steps: row k is saved into BatchRows(0), row l is copied over row
            ' k, then the saved values go into row l. All three blocks list the same 33 fields,
            ' and a field missing from any one of them would be lost or duplicated.
            AppStartup.BatchRows(0).SerialNo = AppStartup.HistoryRows(k).SerialNo
            AppStartup.BatchRows(0).RowRef = AppStartup.HistoryRows(k).RowRef
            AppStartup.BatchRows(0).Field03 = AppStartup.HistoryRows(k).Field03
            AppStartup.BatchRows(0).ItemCode = AppStartup.HistoryRows(k).ItemCode
            AppStartup.BatchRows(0).ItemText = AppStartup.HistoryRows(k).ItemText
            AppStartup.BatchRows(0).Field06 = AppStartup.HistoryRows(k).Field06
            AppStartup.BatchRows(0).Field07 = AppStartup.HistoryRows(k).Field07
            AppStartup.BatchRows(0).Field08 = AppStartup.HistoryRows(k).Field08
            AppStartup.BatchRows(0).Field09 = AppStartup.HistoryRows(k).Field09
            AppStartup.BatchRows(0).Field10 = AppStartup.HistoryRows(k).Field10
            AppStartup.BatchRows(0).Field11 = AppStartup.HistoryRows(k).Field11
            AppStartup.BatchRows(0).Field12 = AppStartup.HistoryRows(k).Field12
            AppStartup.BatchRows(0).Field13 = AppStartup.HistoryRows(k).Field13
            AppStartup.BatchRows(0).Field14 = AppStartup.HistoryRows(k).Field14
            AppStartup.BatchRows(0).Field15 = AppStartup.HistoryRows(k).Field15
            AppStartup.BatchRows(0).Field16 = AppStartup.HistoryRows(k).Field16
            AppStartup.BatchRows(0).Field17 = AppStartup.HistoryRows(k).Field17
            AppStartup.BatchRows(0).Field18 = AppStartup.HistoryRows(k).Field18
            AppStartup.BatchRows(0).Field19 = AppStartup.HistoryRows(k).Field19
            AppStartup.BatchRows(0).Field20 = AppStartup.HistoryRows(k).Field20
            AppStartup.BatchRows(0).Field21 = AppStartup.HistoryRows(k).Field21
            AppStartup.BatchRows(0).Field22 = AppStartup.HistoryRows(k).Field22
            AppStartup.BatchRows(0).Field23 = AppStartup.HistoryRows(k).Field23
            AppStartup.BatchRows(0).Field24 = AppStartup.HistoryRows(k).Field24
            AppStartup.BatchRows(0).Field25 = AppStartup.HistoryRows(k).Field25
            AppStartup.BatchRows(0).Field26 = AppStartup.HistoryRows(k).Field26
            AppStartup.BatchRows(0).Field27 = AppStartup.HistoryRows(k).Field27
            AppStartup.BatchRows(0).GroupCode = AppStartup.HistoryRows(k).GroupCode
            AppStartup.BatchRows(0).Field29 = AppStartup.HistoryRows(k).Field29
            AppStartup.BatchRows(0).Field30 = AppStartup.HistoryRows(k).Field30
            AppStartup.BatchRows(0).Field31 = AppStartup.HistoryRows(k).Field31
            AppStartup.BatchRows(0).SectionCode = AppStartup.HistoryRows(k).SectionCode
            AppStartup.BatchRows(0).Field33 = AppStartup.HistoryRows(k).Field33

            ' Row k now takes row l's values; row k's own values survive only in BatchRows(0).
            AppStartup.HistoryRows(k).SerialNo = AppStartup.HistoryRows(l).SerialNo
            AppStartup.HistoryRows(k).RowRef = AppStartup.HistoryRows(l).RowRef
            AppStartup.HistoryRows(k).Field03 = AppStartup.HistoryRows(l).Field03
            AppStartup.HistoryRows(k).ItemCode = AppStartup.HistoryRows(l).ItemCode
            AppStartup.HistoryRows(k).ItemText = AppStartup.HistoryRows(l).ItemText
            AppStartup.HistoryRows(k).Field06 = AppStartup.HistoryRows(l).Field06
            AppStartup.HistoryRows(k).Field07 = AppStartup.HistoryRows(l).Field07
            AppStartup.HistoryRows(k).Field08 = AppStartup.HistoryRows(l).Field08
            AppStartup.HistoryRows(k).Field09 = AppStartup.HistoryRows(l).Field09
            AppStartup.HistoryRows(k).Field10 = AppStartup.HistoryRows(l).Field10
            AppStartup.HistoryRows(k).Field11 = AppStartup.HistoryRows(l).Field11
            AppStartup.HistoryRows(k).Field12 = AppStartup.HistoryRows(l).Field12
            AppStartup.HistoryRows(k).Field13 = AppStartup.HistoryRows(l).Field13
            AppStartup.HistoryRows(k).Field14 = AppStartup.HistoryRows(l).Field14
            AppStartup.HistoryRows(k).Field15 = AppStartup.HistoryRows(l).Field15
            AppStartup.HistoryRows(k).Field16 = AppStartup.HistoryRows(l).Field16
            AppStartup.HistoryRows(k).Field17 = AppStartup.HistoryRows(l).Field17
            AppStartup.HistoryRows(k).Field18 = AppStartup.HistoryRows(l).Field18
            AppStartup.HistoryRows(k).Field19 = AppStartup.HistoryRows(l).Field19
            AppStartup.HistoryRows(k).Field20 = AppStartup.HistoryRows(l).Field20
            AppStartup.HistoryRows(k).Field21 = AppStartup.HistoryRows(l).Field21
            AppStartup.HistoryRows(k).Field22 = AppStartup.HistoryRows(l).Field22
            AppStartup.HistoryRows(k).Field23 = AppStartup.HistoryRows(l).Field23
            AppStartup.HistoryRows(k).Field24 = AppStartup.HistoryRows(l).Field24
            AppStartup.HistoryRows(k).Field25 = AppStartup.HistoryRows(l).Field25
            AppStartup.HistoryRows(k).Field26 = AppStartup.HistoryRows(l).Field26
            AppStartup.HistoryRows(k).Field27 = AppStartup.HistoryRows(l).Field27
            AppStartup.HistoryRows(k).GroupCode = AppStartup.HistoryRows(l).GroupCode
            AppStartup.HistoryRows(k).Field29 = AppStartup.HistoryRows(l).Field29
            AppStartup.HistoryRows(k).Field30 = AppStartup.HistoryRows(l).Field30
            AppStartup.HistoryRows(k).Field31 = AppStartup.HistoryRows(l).Field31
            AppStartup.HistoryRows(k).SectionCode = AppStartup.HistoryRows(l).SectionCode
            AppStartup.HistoryRows(k).Field33 = AppStartup.HistoryRows(l).Field33

            ' Writes the saved row k into position l, which completes the swap.
            AppStartup.HistoryRows(l).SerialNo = AppStartup.BatchRows(0).SerialNo
            AppStartup.HistoryRows(l).RowRef = AppStartup.BatchRows(0).RowRef
            AppStartup.HistoryRows(l).Field03 = AppStartup.BatchRows(0).Field03
            AppStartup.HistoryRows(l).ItemCode = AppStartup.BatchRows(0).ItemCode
            AppStartup.HistoryRows(l).ItemText = AppStartup.BatchRows(0).ItemText
            AppStartup.HistoryRows(l).Field06 = AppStartup.BatchRows(0).Field06
            AppStartup.HistoryRows(l).Field07 = AppStartup.BatchRows(0).Field07
            AppStartup.HistoryRows(l).Field08 = AppStartup.BatchRows(0).Field08
            AppStartup.HistoryRows(l).Field09 = AppStartup.BatchRows(0).Field09
            AppStartup.HistoryRows(l).Field10 = AppStartup.BatchRows(0).Field10
            AppStartup.HistoryRows(l).Field11 = AppStartup.BatchRows(0).Field11
            AppStartup.HistoryRows(l).Field12 = AppStartup.BatchRows(0).Field12
            AppStartup.HistoryRows(l).Field13 = AppStartup.BatchRows(0).Field13
            AppStartup.HistoryRows(l).Field14 = AppStartup.BatchRows(0).Field14
            AppStartup.HistoryRows(l).Field15 = AppStartup.BatchRows(0).Field15
            AppStartup.HistoryRows(l).Field16 = AppStartup.BatchRows(0).Field16
            AppStartup.HistoryRows(l).Field17 = AppStartup.BatchRows(0).Field17
            AppStartup.HistoryRows(l).Field18 = AppStartup.BatchRows(0).Field18
            AppStartup.HistoryRows(l).Field19 = AppStartup.BatchRows(0).Field19
            AppStartup.HistoryRows(l).Field20 = AppStartup.BatchRows(0).Field20
            AppStartup.HistoryRows(l).Field21 = AppStartup.BatchRows(0).Field21
            AppStartup.HistoryRows(l).Field22 = AppStartup.BatchRows(0).Field22
            AppStartup.HistoryRows(l).Field23 = AppStartup.BatchRows(0).Field23
            AppStartup.HistoryRows(l).Field24 = AppStartup.BatchRows(0).Field24
            AppStartup.HistoryRows(l).Field25 = AppStartup.BatchRows(0).Field25
            AppStartup.HistoryRows(l).Field26 = AppStartup.BatchRows(0).Field26
            AppStartup.HistoryRows(l).Field27 = AppStartup.BatchRows(0).Field27
            AppStartup.HistoryRows(l).GroupCode = AppStartup.BatchRows(0).GroupCode
            AppStartup.HistoryRows(l).Field29 = AppStartup.BatchRows(0).Field29
            AppStartup.HistoryRows(l).Field30 = AppStartup.BatchRows(0).Field30
            AppStartup.HistoryRows(l).Field31 = AppStartup.BatchRows(0).Field31
            AppStartup.HistoryRows(l).SectionCode = AppStartup.BatchRows(0).SectionCode
            AppStartup.HistoryRows(l).Field33 = AppStartup.BatchRows(0).Field33
          End If
        Next
      Next

      ' The swap space is cleared again before the second pass.
      ReDim AppStartup.BatchRows(0)
      ' A second pass uses the same compare and swap, but both bounds stop one short of UBound, so
      ' the last row is never compared or moved. With UBound 0 or 1 neither loop runs. With UBound
      ' 3 only indices 0 to 2 take part.
      For k = 0 To UBound(AppStartup.HistoryRows) - 1
        For l = k + 1 To UBound(AppStartup.HistoryRows) - 1
          ' The first pass has already put these rows in ascending order, so this test is true
          ' only for equal SerialNo values. The swaps here can therefore reorder rows that share a
          ' number.
          If Val(AppStartup.HistoryRows(k).SerialNo) >= Val(AppStartup.HistoryRows(l).SerialNo) Then
            ' This is the same three-step swap through BatchRows(0) as in the first pass, with the
            ' same 33 fields in each block.
            AppStartup.BatchRows(0).SerialNo = AppStartup.HistoryRows(k).SerialNo
            AppStartup.BatchRows(0).RowRef = AppStartup.HistoryRows(k).RowRef
            AppStartup.BatchRows(0).Field03 = AppStartup.HistoryRows(k).Field03
            AppStartup.BatchRows(0).ItemCode = AppStartup.HistoryRows(k).ItemCode
            AppStartup.BatchRows(0).ItemText = AppStartup.HistoryRows(k).ItemText
            AppStartup.BatchRows(0).Field06 = AppStartup.HistoryRows(k).Field06
            AppStartup.BatchRows(0).Field07 = AppStartup.HistoryRows(k).Field07
            AppStartup.BatchRows(0).Field08 = AppStartup.HistoryRows(k).Field08
            AppStartup.BatchRows(0).Field09 = AppStartup.HistoryRows(k).Field09
            AppStartup.BatchRows(0).Field10 = AppStartup.HistoryRows(k).Field10
            AppStartup.BatchRows(0).Field11 = AppStartup.HistoryRows(k).Field11
            AppStartup.BatchRows(0).Field12 = AppStartup.HistoryRows(k).Field12
            AppStartup.BatchRows(0).Field13 = AppStartup.HistoryRows(k).Field13
            AppStartup.BatchRows(0).Field14 = AppStartup.HistoryRows(k).Field14
            AppStartup.BatchRows(0).Field15 = AppStartup.HistoryRows(k).Field15
            AppStartup.BatchRows(0).Field16 = AppStartup.HistoryRows(k).Field16
            AppStartup.BatchRows(0).Field17 = AppStartup.HistoryRows(k).Field17
            AppStartup.BatchRows(0).Field18 = AppStartup.HistoryRows(k).Field18
            AppStartup.BatchRows(0).Field19 = AppStartup.HistoryRows(k).Field19
            AppStartup.BatchRows(0).Field20 = AppStartup.HistoryRows(k).Field20
            AppStartup.BatchRows(0).Field21 = AppStartup.HistoryRows(k).Field21
            AppStartup.BatchRows(0).Field22 = AppStartup.HistoryRows(k).Field22
            AppStartup.BatchRows(0).Field23 = AppStartup.HistoryRows(k).Field23
            AppStartup.BatchRows(0).Field24 = AppStartup.HistoryRows(k).Field24
            AppStartup.BatchRows(0).Field25 = AppStartup.HistoryRows(k).Field25
            AppStartup.BatchRows(0).Field26 = AppStartup.HistoryRows(k).Field26
            AppStartup.BatchRows(0).Field27 = AppStartup.HistoryRows(k).Field27
            AppStartup.BatchRows(0).GroupCode = AppStartup.HistoryRows(k).GroupCode
            AppStartup.BatchRows(0).Field29 = AppStartup.HistoryRows(k).Field29
            AppStartup.BatchRows(0).Field30 = AppStartup.HistoryRows(k).Field30
            AppStartup.BatchRows(0).Field31 = AppStartup.HistoryRows(k).Field31
            AppStartup.BatchRows(0).SectionCode = AppStartup.HistoryRows(k).SectionCode
            AppStartup.BatchRows(0).Field33 = AppStartup.HistoryRows(k).Field33

            AppStartup.HistoryRows(k).SerialNo = AppStartup.HistoryRows(l).SerialNo
            AppStartup.HistoryRows(k).RowRef = AppStartup.HistoryRows(l).RowRef
            AppStartup.HistoryRows(k).Field03 = AppStartup.HistoryRows(l).Field03
            AppStartup.HistoryRows(k).ItemCode = AppStartup.HistoryRows(l).ItemCode
            AppStartup.HistoryRows(k).ItemText = AppStartup.HistoryRows(l).ItemText
            AppStartup.HistoryRows(k).Field06 = AppStartup.HistoryRows(l).Field06
            AppStartup.HistoryRows(k).Field07 = AppStartup.HistoryRows(l).Field07
            AppStartup.HistoryRows(k).Field08 = AppStartup.HistoryRows(l).Field08
            AppStartup.HistoryRows(k).Field09 = AppStartup.HistoryRows(l).Field09
            AppStartup.HistoryRows(k).Field10 = AppStartup.HistoryRows(l).Field10
            AppStartup.HistoryRows(k).Field11 = AppStartup.HistoryRows(l).Field11
            AppStartup.HistoryRows(k).Field12 = AppStartup.HistoryRows(l).Field12
            AppStartup.HistoryRows(k).Field13 = AppStartup.HistoryRows(l).Field13
            AppStartup.HistoryRows(k).Field14 = AppStartup.HistoryRows(l).Field14
            AppStartup.HistoryRows(k).Field15 = AppStartup.HistoryRows(l).Field15
            AppStartup.HistoryRows(k).Field16 = AppStartup.HistoryRows(l).Field16
            AppStartup.HistoryRows(k).Field17 = AppStartup.HistoryRows(l).Field17
            AppStartup.HistoryRows(k).Field18 = AppStartup.HistoryRows(l).Field18
            AppStartup.HistoryRows(k).Field19 = AppStartup.HistoryRows(l).Field19
            AppStartup.HistoryRows(k).Field20 = AppStartup.HistoryRows(l).Field20
            AppStartup.HistoryRows(k).Field21 = AppStartup.HistoryRows(l).Field21
            AppStartup.HistoryRows(k).Field22 = AppStartup.HistoryRows(l).Field22
            AppStartup.HistoryRows(k).Field23 = AppStartup.HistoryRows(l).Field23
            AppStartup.HistoryRows(k).Field24 = AppStartup.HistoryRows(l).Field24
            AppStartup.HistoryRows(k).Field25 = AppStartup.HistoryRows(l).Field25
            AppStartup.HistoryRows(k).Field26 = AppStartup.HistoryRows(l).Field26
            AppStartup.HistoryRows(k).Field27 = AppStartup.HistoryRows(l).Field27
            AppStartup.HistoryRows(k).GroupCode = AppStartup.HistoryRows(l).GroupCode
            AppStartup.HistoryRows(k).Field29 = AppStartup.HistoryRows(l).Field29
            AppStartup.HistoryRows(k).Field30 = AppStartup.HistoryRows(l).Field30
            AppStartup.HistoryRows(k).Field31 = AppStartup.HistoryRows(l).Field31
            AppStartup.HistoryRows(k).SectionCode = AppStartup.HistoryRows(l).SectionCode
            AppStartup.HistoryRows(k).Field33 = AppStartup.HistoryRows(l).Field33

            AppStartup.HistoryRows(l).SerialNo = AppStartup.BatchRows(0).SerialNo
            AppStartup.HistoryRows(l).RowRef = AppStartup.BatchRows(0).RowRef
            AppStartup.HistoryRows(l).Field03 = AppStartup.BatchRows(0).Field03
            AppStartup.HistoryRows(l).ItemCode = AppStartup.BatchRows(0).ItemCode
            AppStartup.HistoryRows(l).ItemText = AppStartup.BatchRows(0).ItemText
            AppStartup.HistoryRows(l).Field06 = AppStartup.BatchRows(0).Field06
            AppStartup.HistoryRows(l).Field07 = AppStartup.BatchRows(0).Field07
            AppStartup.HistoryRows(l).Field08 = AppStartup.BatchRows(0).Field08
            AppStartup.HistoryRows(l).Field09 = AppStartup.BatchRows(0).Field09
            AppStartup.HistoryRows(l).Field10 = AppStartup.BatchRows(0).Field10
            AppStartup.HistoryRows(l).Field11 = AppStartup.BatchRows(0).Field11
            AppStartup.HistoryRows(l).Field12 = AppStartup.BatchRows(0).Field12
            AppStartup.HistoryRows(l).Field13 = AppStartup.BatchRows(0).Field13
            AppStartup.HistoryRows(l).Field14 = AppStartup.BatchRows(0).Field14
            AppStartup.HistoryRows(l).Field15 = AppStartup.BatchRows(0).Field15
            AppStartup.HistoryRows(l).Field16 = AppStartup.BatchRows(0).Field16
            AppStartup.HistoryRows(l).Field17 = AppStartup.BatchRows(0).Field17
            AppStartup.HistoryRows(l).Field18 = AppStartup.BatchRows(0).Field18
            AppStartup.HistoryRows(l).Field19 = AppStartup.BatchRows(0).Field19
            AppStartup.HistoryRows(l).Field20 = AppStartup.BatchRows(0).Field20
            AppStartup.HistoryRows(l).Field21 = AppStartup.BatchRows(0).Field21
            AppStartup.HistoryRows(l).Field22 = AppStartup.BatchRows(0).Field22
            AppStartup.HistoryRows(l).Field23 = AppStartup.BatchRows(0).Field23
            AppStartup.HistoryRows(l).Field24 = AppStartup.BatchRows(0).Field24
            AppStartup.HistoryRows(l).Field25 = AppStartup.BatchRows(0).Field25
            AppStartup.HistoryRows(l).Field26 = AppStartup.BatchRows(0).Field26
            AppStartup.HistoryRows(l).Field27 = AppStartup.BatchRows(0).Field27
            AppStartup.HistoryRows(l).GroupCode = AppStartup.BatchRows(0).GroupCode
            AppStartup.HistoryRows(l).Field29 = AppStartup.BatchRows(0).Field29
            AppStartup.HistoryRows(l).Field30 = AppStartup.BatchRows(0).Field30
            AppStartup.HistoryRows(l).Field31 = AppStartup.BatchRows(0).Field31
            AppStartup.HistoryRows(l).SectionCode = AppStartup.BatchRows(0).SectionCode
            AppStartup.HistoryRows(l).Field33 = AppStartup.BatchRows(0).Field33
          End If
        Next
      Next

    Catch ex As Exception
      ' The exception is not rethrown, so the caller carries on as after a normal return.
      MsgBox(ex.Message)
    Finally
      ' Runs on every exit, including the early Exit Sub and the exception path, and releases the
      ' event. The raw handle in waitHandles must not be used after this point.
      waitEvent.Close()
    End Try
  End Sub

End Class
