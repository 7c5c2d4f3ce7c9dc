' Builds a delimited text report from the rows in AppStartup.HistoryRows, using the financial year
' passed in as text. Each row that passes the filter fills the shared _currentDeductee column by
' column, and each value is appended to one record line followed by TextHelper.FieldSeparator.
' That line goes through xplaceHidetxt and is followed by detail lines from one of four builders,
' picked by AppStartup.DownloadUrl. Most column values depend on the year, the row's StatusCode,
' the RecordFlag worked out early in the row, and AppStartup.ActiveWorkItem.Code. The loop also
' advances RowCounter.RecordNumber and updates _recordCounter and AppStartup.LicenseKey, so calls
' are not independent.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Returns every record line and its detail lines as one string. If any step throws, the catch
    ''' block runs and the return value is never assigned, so the caller gets Nothing and the lines
    ''' built so far are dropped.
    ''' </summary>
    Private Function BuildTextReport(ByVal fVFinYear As String) As String
        Try
            Dim fso As New Scripting.FileSystemObject
            ' Holds the current row's raw ChallanDate text. Only BuildReport2 receives it.
            Dim Dt As String
            Dim StrRecord As String

            ' Collects the record and detail lines for all rows, in row order.
            Dim sb1 As New Text.StringBuilder()

            ' Val reads only the leading numeric part, so "2013-14" gives 2013. A non-numeric year
            ' gives 0, which sends every year test below into its lowest-year branch.
            Dim fYear As Integer = Val(fVFinYear)

            Dim i As Double

            ' With an empty HistoryRows array UBound is -1, so the loop body never runs and the
            ' result is an empty string.
            For i = 0 To UBound(AppStartup.HistoryRows) Step 1

                ' Rows whose Pan equals the decoded value, or whose Rate does not read as a
                ' positive number, are skipped. For example, a blank or non-numeric Rate gives Val
                ' 0, so the row is left out and takes no serial number.
                If AppStartup.HistoryRows(i).Pan <> StringDecoder.ReadString(28087) And Val(AppStartup.HistoryRows(i).Rate) > 0 Then

                    ' The record text is rebuilt from empty for each row, while _currentDeductee
                    ' carries over from the previous row.
                    StrRecord = ""
                    Dt = ""

                    ' The counter is not reset here, so serial numbers continue from the value
                    ' RowCounter.RecordNumber holds on entry, and skipped rows take no number. For
                    ' example, entering at 0 with rows 2 and 5 skipped out of 6 gives serials 1 to
                    ' 4.
                    RowCounter.RecordNumber = RowCounter.RecordNumber + 1
                    _currentDeductee.SerialNo = RowCounter.RecordNumber

                    ' Each field is followed by a separator, the last one included, so a record
                    ' with N fields carries N separators.
                    StrRecord = StrRecord & _currentDeductee.SerialNo & TextHelper.FieldSeparator()

                    ' The same decoded value is written to this column on every record.
                    _currentDeductee.DeductorTan = StringDecoder.ReadString(927)
                    StrRecord = StrRecord & _currentDeductee.DeductorTan & TextHelper.FieldSeparator()

                    ' _totalAmount is not row data, so every record repeats the same total.
                    _currentDeductee.TotalAmount = _totalAmount
                    StrRecord = StrRecord & _currentDeductee.TotalAmount & TextHelper.FieldSeparator()

                    _currentDeductee.Rate = AppStartup.HistoryRows(i).Rate

                    If _currentDeductee.Rate = 19 Then
                        _currentDeductee.Rate = AppStartup.HistoryRows(i).Rate
                    End If

                    StrRecord = StrRecord & _currentDeductee.Rate & TextHelper.FieldSeparator()

                    ' The nil-record count is used only after 2012, and only for rows whose Rate
                    ' equals the Rate of the last row in HistoryRows. If it reads as zero or less,
                    ' the plain count is used instead. For example, with year 2013, a last-row
                    ' Rate of "5" and a current Rate of "5", a nil-record result of "0" falls back
                    ' to CountDeducteeRows(5). Because And does not short-circuit, both sides of
                    ' the condition are always evaluated.
                    If fYear > 2012 And (_currentDeductee.Rate = AppStartup.HistoryRows(AppStartup.HistoryRows.Length - 1).Rate) Then
                        _currentDeductee.DeducteeCount = GetTotalDeducteeWithNilRecord(AppStartup.HistoryRows(i).Rate)
                        If Val(_currentDeductee.DeducteeCount) <= 0 Then
                            _currentDeductee.DeducteeCount = CountDeducteeRows(Val(AppStartup.HistoryRows(i).Rate))
                        End If
                    Else
                        _currentDeductee.DeducteeCount = CountDeducteeRows(Val(AppStartup.HistoryRows(i).Rate))
                    End If

                    StrRecord = StrRecord & _currentDeductee.DeducteeCount & TextHelper.FieldSeparator()

                    ' The flag is one decoded value when the row's Interest is positive and
                    ' another when it is zero, blank or non-numeric.
                    If Val(AppStartup.HistoryRows(i).Interest) > 0 Then
                        _currentDeductee.InterestFlag = StringDecoder.ReadString(955)
                    Else
                        _currentDeductee.InterestFlag = StringDecoder.ReadString(958)
                    End If
                    StrRecord = StrRecord & _currentDeductee.InterestFlag & TextHelper.FieldSeparator()

                    ' RecordFlag is 1 only when three things hold: the detail value or offset is
                    ' positive, the balance for this Rate is positive, and MatchRowByKey finds the
                    ' key. In every other case it is 1 only if the row's Pan equals the decoded
                    ' value 28448. Many later columns are filled or left blank depending on this
                    ' flag, so it must be set before them.
                    If (Val(LookupDetailValue(AppStartup.HistoryRows(i).Rate)) > 0 Or Val(LookupDetailOffset(AppStartup.HistoryRows(i).Rate)) > 0) And Val(ComputeBalance(AppStartup.HistoryRows(i).Rate)) > 0 Then
                        If MatchRowByKey(AppStartup.HistoryRows(i).Rate) Then
                            _currentDeductee.RecordFlag = 1
                        Else
                            _currentDeductee.RecordFlag = IIf(AppStartup.HistoryRows(i).Pan = StringDecoder.ReadString(28448), 1, 0)
                        End If
                    Else
                        _currentDeductee.RecordFlag = IIf(AppStartup.HistoryRows(i).Pan = StringDecoder.ReadString(28448), 1, 0)
                    End If

                    StrRecord = StrRecord & _currentDeductee.RecordFlag & TextHelper.FieldSeparator()

                    ' Three reserved columns are always empty. They keep every later field in a
                    ' fixed position.
                    _currentDeductee.Reserved1 = ""
                    StrRecord = StrRecord & _currentDeductee.Reserved1 & TextHelper.FieldSeparator()

                    _currentDeductee.Reserved2 = ""
                    StrRecord = StrRecord & _currentDeductee.Reserved2 & TextHelper.FieldSeparator()

                    _currentDeductee.Reserved3 = ""
                    StrRecord = StrRecord & _currentDeductee.Reserved3 & TextHelper.FieldSeparator()

                    ' Nothing here is written to the record. A row whose StatusCode matches gives
                    ' LicenseKey False when _recordCounter is 1 and True otherwise. Any other
                    ' StatusCode sets _recordCounter to 1, so matching rows after it, in this call
                    ' or a later one, give False.
                    If AppStartup.HistoryRows(i).StatusCode = StringDecoder.ReadString(958) Then
                        If _recordCounter = 1 Then
                            AppStartup.LicenseKey = False
                        Else
                            AppStartup.LicenseKey = True
                        End If
                    Else
                        _recordCounter = 1
                        AppStartup.LicenseKey = False
                    End If

                    ' This column is filled from DeducteeType, not from ResidentStatus.
                    ' ResidentStatus only decides whether the column is empty. For blank or 955
                    ' status the value is passed through FormatAmountToWidth with width 5. For the
                    ' two listed work-item codes both columns are empty. Otherwise the raw
                    ' DeducteeType is used.
                    If AppStartup.HistoryRows(i).StatusCode = StringDecoder.ReadString(955) Or Trim(AppStartup.HistoryRows(i).StatusCode) = "" Then
                        ' IIf evaluates both arms, so FormatAmountToWidth runs even when
                        ' ResidentStatus is empty and its result is discarded.
                        _currentDeductee.ResidentCode = IIf(Len(AppStartup.HistoryRows(i).ResidentStatus) > 0, AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).DeducteeType, 5), "")
                        StrRecord = StrRecord & _currentDeductee.ResidentCode & TextHelper.FieldSeparator()

                        _currentDeductee.ResidentStatus = AppStartup.HistoryRows(i).ResidentStatus
                        StrRecord = StrRecord & _currentDeductee.ResidentStatus & TextHelper.FieldSeparator()

                    ElseIf (AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677)) Then
                        _currentDeductee.ResidentCode = ""
                        StrRecord = StrRecord & _currentDeductee.ResidentCode & TextHelper.FieldSeparator()

                        _currentDeductee.ResidentStatus = ""
                        StrRecord = StrRecord & _currentDeductee.ResidentStatus & TextHelper.FieldSeparator()

                    Else
                        _currentDeductee.ResidentCode = IIf(Len(AppStartup.HistoryRows(i).ResidentStatus) > 0, AppStartup.HistoryRows(i).DeducteeType, "")
                        StrRecord = StrRecord & _currentDeductee.ResidentCode & TextHelper.FieldSeparator()

                        _currentDeductee.ResidentStatus = AppStartup.HistoryRows(i).ResidentStatus
                        StrRecord = StrRecord & _currentDeductee.ResidentStatus & TextHelper.FieldSeparator()

                    End If

                    ' DeducteeType is empty for status 955 and, under the two listed work-item
                    ' codes, empty in every year: both inner branches yield an empty string. For
                    ' other codes it is filled only when BuyerPan is non-blank, using width 9
                    ' before 2010 and width 5 from 2010 on.
                    If AppStartup.HistoryRows(i).StatusCode = StringDecoder.ReadString(955) Then

                        _currentDeductee.DeducteeType = ""

                    ElseIf (fYear < 2010) Then
                        If (AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677)) Then

                            If Trim(AppStartup.HistoryRows(i).DeducteeType) <> "" Then

                                _currentDeductee.DeducteeType = ""

                            ElseIf Trim(AppStartup.HistoryRows(i).DeducteeType) = "" Then

                                _currentDeductee.DeducteeType = Trim(AppStartup.HistoryRows(i).DeducteeType)

                            End If
                        Else
                            _currentDeductee.DeducteeType = IIf(Len(Trim(AppStartup.HistoryRows(i).BuyerPan)) > 0, AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).DeducteeType, 9), "")
                        End If
                    ElseIf (AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677)) Then

                        If Trim(AppStartup.HistoryRows(i).DeducteeType) = "" Then

                            _currentDeductee.DeducteeType = Trim(AppStartup.HistoryRows(i).DeducteeType)

                        Else

                            _currentDeductee.DeducteeType = ""

                        End If
                    Else
                        _currentDeductee.DeducteeType = IIf(Len(Trim(AppStartup.HistoryRows(i).BuyerPan)) > 0, AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).DeducteeType, 5), "")
                    End If

                    ' BuyerPan below tests this column's value, so DeducteeType must be worked out
                    ' first.
                    StrRecord = StrRecord & _currentDeductee.DeducteeType & TextHelper.FieldSeparator()

                    ' For status 958 the column depends on the year, the work-item code and
                    ' RecordFlag. For other statuses the raw BuyerPan is copied only when the
                    ' DeducteeType just built reads as a positive number, and is empty otherwise.
                    If AppStartup.HistoryRows(i).StatusCode = StringDecoder.ReadString(958) Then

                        ' When BuyerPan is blank, ResidentStatus is used in its place, with width
                        ' 9, but only from 2010 on and only when it is neither blank nor the
                        ' decoded value 21330.
                        If Trim(AppStartup.HistoryRows(i).BuyerPan) = "" Then
                            If Trim(AppStartup.HistoryRows(i).ResidentStatus) = "" Or Trim(AppStartup.HistoryRows(i).ResidentStatus) = StringDecoder.ReadString(21330) Then
                                _currentDeductee.BuyerPan = ""
                            ElseIf fYear > 2009 Then
                                _currentDeductee.BuyerPan = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).ResidentStatus, 9)
                            Else
                                _currentDeductee.BuyerPan = ""
                            End If
                        ElseIf (AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677)) Then
                            ' Under the two listed work-item codes, BuyerPan is written with width
                            ' 9 only on rows flagged 1.
                            If _currentDeductee.RecordFlag = 1 Then
                                _currentDeductee.BuyerPan = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).BuyerPan, 9)
                            Else
                                _currentDeductee.BuyerPan = ""
                            End If
                        ElseIf fYear > 2009 Then
                            ' From 2010 on the width is 5. Before 2010 it is 9 for flagged rows
                            ' and 5 for the rest.
                            _currentDeductee.BuyerPan = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).BuyerPan, 5)
                        ElseIf _currentDeductee.RecordFlag = 1 Then
                            _currentDeductee.BuyerPan = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).BuyerPan, 9)
                        Else
                            _currentDeductee.BuyerPan = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).BuyerPan, 5)
                        End If

                    ElseIf Val(_currentDeductee.DeducteeType) > 0 Then
                        _currentDeductee.BuyerPan = AppStartup.HistoryRows(i).BuyerPan
                    Else
                        _currentDeductee.BuyerPan = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.BuyerPan & TextHelper.FieldSeparator()

                    ' _currentDeductee is a single field reused for every row, so a column not
                    ' assigned on this row's path keeps the previous row's value. State and Remarks
                    ' are cleared up front for that reason.
                    _currentDeductee.State = ""
                    _currentDeductee.Remarks = ""

                    ' For status 958 from 2010 on, State and Remarks come from Location and
                    ' Remarks2 with width 7, but only when Location is non-empty. For other
                    ' statuses a non-empty ResidentStatus decides the same. In every other case
                    ' both columns stay empty.
                    If AppStartup.HistoryRows(i).StatusCode = StringDecoder.ReadString(958) Then

                        If fYear > 2009 Then
                            If Len(AppStartup.HistoryRows(i).Location) > 0 Then
                                _currentDeductee.State = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).Location, 7)
                                _currentDeductee.Remarks = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).Remarks2, 7)
                            End If
                        ElseIf Len(Trim(AppStartup.HistoryRows(i).Remarks2)) > 0 Then
                            _currentDeductee.State = ""
                            _currentDeductee.Remarks = ""
                        Else
                            _currentDeductee.State = ""
                            _currentDeductee.Remarks = ""
                        End If

                        StrRecord = StrRecord & _currentDeductee.State & TextHelper.FieldSeparator()
                        StrRecord = StrRecord & _currentDeductee.Remarks & TextHelper.FieldSeparator()

                    ElseIf Len(AppStartup.HistoryRows(i).ResidentStatus) > 0 Then
                        _currentDeductee.State = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).Location, 7)
                        StrRecord = StrRecord & _currentDeductee.State & TextHelper.FieldSeparator()

                        _currentDeductee.Remarks = AppStartup.FormatAmountToWidth(AppStartup.HistoryRows(i).Remarks2, 7)
                        StrRecord = StrRecord & _currentDeductee.Remarks & TextHelper.FieldSeparator()
                    Else
                        _currentDeductee.State = ""
                        StrRecord = StrRecord & _currentDeductee.State & TextHelper.FieldSeparator()

                        _currentDeductee.Remarks = ""
                        StrRecord = StrRecord & _currentDeductee.Remarks & TextHelper.FieldSeparator()
                    End If

                    ' DedDate may be blank. A non-blank value that CDate cannot parse throws, and
                    ' the catch ends the whole build.
                    If Trim(AppStartup.HistoryRows(i).DedDate) <> "" Then
                        _currentDeductee.DedDate = FormatDateKey(CDate(AppStartup.HistoryRows(i).DedDate))
                    Else
                        _currentDeductee.DedDate = ""
                    End If
                    StrRecord = StrRecord & _currentDeductee.DedDate & TextHelper.FieldSeparator()

                    ' ChallanDate has no blank check, so every included row needs a date CDate can
                    ' parse. Otherwise the whole report fails here.
                    _currentDeductee.ChallanDate = FormatDateKey(CDate(AppStartup.HistoryRows(i).ChallanDate))
                    Dt = AppStartup.HistoryRows(i).ChallanDate
                    StrRecord = StrRecord & _currentDeductee.ChallanDate & TextHelper.FieldSeparator()

                    ' Two more reserved columns, always empty.
                    _currentDeductee.Reserved4 = ""
                    StrRecord = StrRecord & _currentDeductee.Reserved4 & TextHelper.FieldSeparator()

                    _currentDeductee.Reserved5 = ""
                    StrRecord = StrRecord & _currentDeductee.Reserved5 & TextHelper.FieldSeparator()

                    ' RateClass is empty after 2012. From 2007 to 2012 DownloadUrl chooses how it
                    ' is mapped: the raw value, ResolveReportLabel, getSectionCode27, or the raw
                    ' value for flagged rows only. Before 2007 the same mapping applies only when
                    ' RecordFlag equals the decoded value 45674. If DownloadUrl matches none of
                    ' the listed values, no branch here assigns RateClass.
                    If fYear > 2012 Then
                        _currentDeductee.RateClass = ""
                    ElseIf fYear >= 2007 Then
                        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                            If (fYear < 2018 And fYear > 2010) Then
                                _currentDeductee.RateClass = AppStartup.HistoryRows(i).RateClass
                            Else
                                _currentDeductee.RateClass = AppStartup.HistoryRows(i).RateClass
                            End If
                        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                            If _currentDeductee.RecordFlag = 1 Then
                                _currentDeductee.RateClass = ResolveReportLabel(Trim(AppStartup.HistoryRows(i).RateClass))
                            Else
                                _currentDeductee.RateClass = ""
                            End If
                        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                            If _currentDeductee.RecordFlag = 1 Then
                                _currentDeductee.RateClass = getSectionCode27(Trim(AppStartup.HistoryRows(i).RateClass))
                            Else
                                _currentDeductee.RateClass = ""
                            End If
                        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                            If _currentDeductee.RecordFlag = 1 Then
                                _currentDeductee.RateClass = AppStartup.HistoryRows(i).RateClass
                            Else
                                _currentDeductee.RateClass = ""
                            End If
                        End If
                    ElseIf _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) Then
                        If AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                            _currentDeductee.RateClass = ResolveReportLabel(Trim(AppStartup.HistoryRows(i).RateClass))
                        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                            _currentDeductee.RateClass = getSectionCode27(Trim(AppStartup.HistoryRows(i).RateClass))
                        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                            _currentDeductee.RateClass = Trim(AppStartup.HistoryRows(i).RateClass)
                        End If
                    Else
                        _currentDeductee.RateClass = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.RateClass & TextHelper.FieldSeparator()

                    If _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) Then
                        ' The next five amounts are written only for flagged rows and left empty
                        ' otherwise. FormatNumber gives two decimals, a leading zero, a minus sign
                        ' instead of parentheses and no digit grouping. For example, Val("1234.5")
                        ' becomes "1234.50", ".5" becomes "0.50" and -3 becomes "-3.00".
                        _currentDeductee.Amount = FormatNumber(Val(AppStartup.HistoryRows(i).Amount), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        _currentDeductee.Amount = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.Amount & TextHelper.FieldSeparator()

                    If _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) Then
                        _currentDeductee.Amount2 = FormatNumber(Val(AppStartup.HistoryRows(i).Amount2), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        _currentDeductee.Amount2 = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.Amount2 & TextHelper.FieldSeparator()

                    If _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) Then
                        _currentDeductee.AmountOther = FormatNumber(Val(AppStartup.HistoryRows(i).AmountOther), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        _currentDeductee.AmountOther = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.AmountOther & TextHelper.FieldSeparator()

                    If _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) Then
                        _currentDeductee.Surcharge = FormatNumber(Val(AppStartup.HistoryRows(i).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        _currentDeductee.Surcharge = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.Surcharge & TextHelper.FieldSeparator()

                    If _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) Then
                        _currentDeductee.EduCess = FormatNumber(Val(AppStartup.HistoryRows(i).EduCess), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        _currentDeductee.EduCess = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.EduCess & TextHelper.FieldSeparator()

                    ' Interest and DupAmount are written on every row, whatever RecordFlag is.
                    _currentDeductee.Interest = FormatNumber(Val(AppStartup.HistoryRows(i).Interest), 2, TriState.True, TriState.False, TriState.False)
                    StrRecord = StrRecord & _currentDeductee.Interest & TextHelper.FieldSeparator()

                    _currentDeductee.DupAmount = FormatNumber(Val(AppStartup.HistoryRows(i).DupAmount), 2, TriState.True, TriState.False, TriState.False)
                    StrRecord = StrRecord & _currentDeductee.DupAmount & TextHelper.FieldSeparator()

                    ' Each of these totals comes from a helper keyed by the row's Rate and is
                    ' formatted the same way as the amounts above.
                    _currentDeductee.NetWithDeduction = FormatNumber(ComputeNetTotalWithDeduction(AppStartup.HistoryRows(i).Rate), 2, TriState.True, TriState.False, TriState.False)
                    StrRecord = StrRecord & _currentDeductee.NetWithDeduction & TextHelper.FieldSeparator()

                    _currentDeductee.NetTotal = FormatNumber(ComputeNetTotal(AppStartup.HistoryRows(i).Rate), 2, TriState.True, TriState.False, TriState.False)
                    StrRecord = StrRecord & _currentDeductee.NetTotal & TextHelper.FieldSeparator()

                    _currentDeductee.NetByCode = FormatNumber(ComputeNetTotalByCode(AppStartup.HistoryRows(i).Rate), 2, TriState.True, TriState.False, TriState.False)
                    StrRecord = StrRecord & _currentDeductee.NetByCode & TextHelper.FieldSeparator()

                    _currentDeductee.NetByRegion = FormatNumber(ComputeNetTotalByRegion(AppStartup.HistoryRows(i).Rate), 2, TriState.True, TriState.False, TriState.False)
                    StrRecord = StrRecord & _currentDeductee.NetByRegion & TextHelper.FieldSeparator()

                    ' ComputeBalance is called again here for the printed value. It was first
                    ' called in the RecordFlag test.
                    _currentDeductee.Balance = FormatNumber(ComputeBalance(AppStartup.HistoryRows(i).Rate), 2, TriState.True, TriState.False, TriState.False)
                    StrRecord = StrRecord & _currentDeductee.Balance & TextHelper.FieldSeparator()

                    If _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) Then
                        ' Flagged rows get the formatted first detail amount. Other rows get the
                        ' decoded value 1013 instead of an empty field.
                        _currentDeductee.FirstDetailAmount = FormatNumber(Val(ReadFirstDetailAmount(AppStartup.HistoryRows(i).Rate)), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        _currentDeductee.FirstDetailAmount = StringDecoder.ReadString(1013)
                    End If

                    StrRecord = StrRecord & _currentDeductee.FirstDetailAmount & TextHelper.FieldSeparator()

                    If MatchRowByKey(AppStartup.HistoryRows(i).Rate) And _challanNumberText = StringDecoder.ReadString(28448) Then
                        _currentDeductee.LowerRateReason = StringDecoder.ReadString(1013)
                    ElseIf Val(GetFirstDetailValue(AppStartup.HistoryRows(i).Rate)) > 0 Then
                        If Val(GetFirstDetailValue(AppStartup.HistoryRows(i).Rate)) > 0 Then
                            _currentDeductee.LowerRateReason = StringDecoder.ReadString(1013)
                        Else
                            _currentDeductee.LowerRateReason = StringDecoder.ReadString(1013)
                        End If
                    Else
                        _currentDeductee.LowerRateReason = StringDecoder.ReadString(1013)
                    End If

                    StrRecord = StrRecord & _currentDeductee.LowerRateReason & TextHelper.FieldSeparator()

                    ' ApprovalNo is empty after 2012 and for status 958. Otherwise, for a flagged
                    ' row with a ResidentStatus, it is ApprovalNo, or the decoded value 21330 when
                    ' that is blank. Before 2010 this also requires BuyerPan to be exactly empty.
                    ' That test does not trim, so a BuyerPan of spaces empties the column.
                    If fYear > 2012 Then
                        _currentDeductee.ApprovalNo = ""
                    ElseIf fYear > 2009 Then
                        If AppStartup.HistoryRows(i).StatusCode = StringDecoder.ReadString(958) Then
                            _currentDeductee.ApprovalNo = ""
                        ElseIf _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) And Len(AppStartup.HistoryRows(i).ResidentStatus) > 0 Then
                            If Trim(AppStartup.HistoryRows(i).ApprovalNo) = "" Then
                                _currentDeductee.ApprovalNo = StringDecoder.ReadString(21330)
                            Else
                                _currentDeductee.ApprovalNo = AppStartup.HistoryRows(i).ApprovalNo
                            End If
                        Else
                            _currentDeductee.ApprovalNo = ""
                        End If
                    ElseIf _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) And Len(AppStartup.HistoryRows(i).ResidentStatus) > 0 Then
                        If AppStartup.HistoryRows(i).BuyerPan = "" Then
                            If Trim(AppStartup.HistoryRows(i).ApprovalNo) = "" Then
                                _currentDeductee.ApprovalNo = StringDecoder.ReadString(21330)
                            Else
                                _currentDeductee.ApprovalNo = AppStartup.HistoryRows(i).ApprovalNo
                            End If
                        Else
                            _currentDeductee.ApprovalNo = ""
                        End If
                    Else
                        _currentDeductee.ApprovalNo = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.ApprovalNo & TextHelper.FieldSeparator()

                    If _currentDeductee.RecordFlag = StringDecoder.ReadString(45674) Then
                        _currentDeductee.StatusCode = AppStartup.HistoryRows(i).StatusCode
                    Else
                        _currentDeductee.StatusCode = AppStartup.HistoryRows(i).StatusCode
                    End If

                    ' The row's StatusCode is copied unchanged.
                    StrRecord = StrRecord & _currentDeductee.StatusCode & TextHelper.FieldSeparator()

                    _currentDeductee.Reserved6 = ""
                    StrRecord = StrRecord & _currentDeductee.Reserved6 & TextHelper.FieldSeparator()

                    ' TaxableAmount appears from 2012 on. Flagged rows get the formatted amount
                    ' and others the decoded value 1013. Before 2012 the column is empty.
                    If fYear > 2011 Then
                        If _currentDeductee.RecordFlag = 1 Then
                            _currentDeductee.TaxableAmount = FormatNumber(Val(AppStartup.HistoryRows(i).TaxableAmount), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.TaxableAmount = StringDecoder.ReadString(1013)
                        End If
                    Else
                        _currentDeductee.TaxableAmount = ""
                    End If

                    StrRecord = StrRecord & _currentDeductee.TaxableAmount & TextHelper.FieldSeparator()

                    ' CertificateNo is written only after 2012, only on rows flagged 1, and only
                    ' when the status is not 958.
                    If fYear > 2012 Then
                        If AppStartup.HistoryRows(i).StatusCode = StringDecoder.ReadString(958) Then
                            _currentDeductee.CertificateNo = ""
                        ElseIf _currentDeductee.RecordFlag = 1 Then
                            _currentDeductee.CertificateNo = AppStartup.HistoryRows(i).CertificateNo
                        Else
                            _currentDeductee.CertificateNo = ""
                        End If
                    Else
                        _currentDeductee.CertificateNo = ""
                    End If

                    ' The whole line, final separator included, goes through xplaceHidetxt. The
                    ' newline is appended after that call, so it is not passed through it.
                    StrRecord = xplaceHidetxt(StrRecord & _currentDeductee.CertificateNo & TextHelper.FieldSeparator()) & Environment.NewLine
                    sb1.Append(StrRecord)

                    ' Detail lines follow their record line. Each builder gets the row's Rate, the
                    ' Rate column, the year as text, and the full row count, which includes
                    ' skipped rows. Only BuildReport2 gets the challan date. If DownloadUrl
                    ' matches none of the four values, the record has no detail lines.
                    If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                        ' CDbl is stricter than the Val used in the row filter. A Rate such as
                        ' "5x" passes the filter but throws here, which ends the build.
                        sb1.Append(BuildReport2(CDbl(AppStartup.HistoryRows(i).Rate), CDbl(_currentDeductee.Rate), CStr(fYear), UBound(AppStartup.HistoryRows) + 1, Dt))

                    ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                        sb1.Append(BuildReportText(CDbl(AppStartup.HistoryRows(i).Rate), CDbl(_currentDeductee.Rate), CStr(fYear), UBound(AppStartup.HistoryRows) + 1))

                    ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                        sb1.Append(ExportRowsToText(AppStartup.HistoryRows(i).Rate, _currentDeductee.Rate, CStr(fYear), UBound(AppStartup.HistoryRows) + 1))

                    ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                        sb1.Append(BuildSectionDetailLines(AppStartup.HistoryRows(i).Rate, _currentDeductee.Rate, CStr(fYear), UBound(AppStartup.HistoryRows) + 1))

                    End If
                End If

            Next

            ' The result is assigned only after every row is done, so a failure on any row loses
            ' the whole report.
            BuildTextReport = sb1.ToString()
        Catch ex As Exception
            ' The counter has already moved past the failing row, so the message shows that row's
            ' serial number and Rate. The failed call leaves RowCounter.RecordNumber advanced.
            MsgBox(LicenseValidator.CharIndex & StringDecoder.ReadString(85393) & RowCounter.RecordNumber & StringDecoder.ReadString(85410) & _currentDeductee.Rate, MsgBoxStyle.OkOnly)
            ' The exception text is also logged together with the current DownloadUrl.
            AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(85437) & AppStartup.DownloadUrl, StringDecoder.ReadString(85450))
        End Try
    End Function

End Class
