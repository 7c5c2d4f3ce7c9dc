' Builds a delimited text report from two in-memory tables. Rows of `_sourceTable` are grouped by
' the distinct values of one column, and the matching rows of `_dataTable` are selected for each
' group. Each qualifying row fills the shared `_currentDeductee` field by field, and those values
' are joined into one line. That line is passed to `LicenseValidator.LogWriter`, and a follow-on
' block is then appended from one of four builders, chosen by `AppStartup.DownloadUrl`. The
' running serial number lives in `RowCounter.RecordNumber` and is shared state, and
' `_recordCounter` steers `AppStartup.LicenseKey`, so the results depend on what earlier calls
' left in them.
Imports System.Data.OleDb
Imports System.Text
Imports RegistrationCommn
Imports System.Data.SqlClient

Imports System.Runtime.InteropServices
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.Office
Imports DevExpress.Office.History
Imports DevExpress.Utils
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Modal"

#End Region

#Region "Funtion"

    ''' <summary>
    ''' Produces the report text for the year passed in `pYear`, which must convert with `CDbl`,
    ''' because it is compared numerically against 2007, 2009, 2010, 2011 and 2012 to pick field
    ''' formats. Any exception in the loops goes to the `Catch` at the end. When that happens, the
    ''' function result is never assigned and the caller receives `Nothing`.
    ''' </summary>
    Private Function BuildReportText(ByVal pYear As String) As String
        Try
            Dim fso As Scripting.FileSystemObject
            fso = New Scripting.FileSystemObject
            Dim strBuilder As New System.Text.StringBuilder()
            ' Two views are used. `dv` supplies the grouping keys from `_sourceTable`, and `dvTds`
            ' is re-filtered once per key to pull the matching rows from `_dataTable`.
            Dim dv As New DataView(_sourceTable)
            Dim dvTds As New DataView(_dataTable)
            Dim sinittaxamt As String, sTR As String

            dv.RowFilter = StringDecoder.ReadString(59536)
            dv.Sort = StringDecoder.ReadString(59623)

            ' This starting filter only takes effect if the group loop below never runs, because
            ' every pass replaces it before reading `dvTds`.
            dvTds.RowFilter = StringDecoder.ReadString(84626)

            Dim dtStedGrouptds As DataTable
            ' `ToTable(True, column)` keeps one row per distinct value of that single column. For
            ' example, if the column holds 4, 4 and 7, the table has two rows and the outer loop
            ' runs twice. Its row count plus one is later passed to each follow-on builder.
            dtStedGrouptds = dv.ToTable(True, StringDecoder.ReadString(58298))
            For Each ROWCOL0 As DataRow In dtStedGrouptds.Rows()
                ' The filter is the decoded prefix with the group value appended as raw text. A
                ' value containing characters that are special in a `DataView` filter expression
                ' would therefore change the expression itself.
                dvTds.RowFilter = StringDecoder.ReadString(36481) & ROWCOL0.Item(StringDecoder.ReadString(58298))
                Dim dtStedGroupTan As DataTable
                ' `ToTable(True)` with no column list removes rows that are identical in every
                ' column. Exact duplicates in `_dataTable` yield only one line.
                dtStedGroupTan = dvTds.ToTable(True)
                For Each drow As DataRow In dtStedGroupTan.Rows()
                    ' A row is written only when the column read here differs from the decoded
                    ' value and its key column is positive under `Val`. Blank or non-numeric keys
                    ' give 0 and are skipped. VB `And` does not short-circuit, so both tests are
                    ' evaluated on every row.
                    If drow.Item(StringDecoder.ReadString(67032)) <> StringDecoder.ReadString(50190) And Val(drow.Item(StringDecoder.ReadString(24119))) > 0 Then
                        sTR = ""
                        sinittaxamt = ""
                        ' The serial number is a counter outside this method that this method
                        ' never resets. Numbering therefore continues from whatever the last call
                        ' left. For example, 3 rows written before plus 2 now gives serials 4 and
                        ' 5.
                        RowCounter.RecordNumber += 1

                        _currentDeductee.SerialNo = CStr(RowCounter.RecordNumber)
                        sTR = sTR & _currentDeductee.SerialNo & TextHelper.Rval()

                        _currentDeductee.RecordType = StringDecoder.ReadString(927)
                        sTR = sTR & _currentDeductee.RecordType & TextHelper.Rval()

                        ' Every line in one call carries the same `_totalAmount`, which is read
                        ' from the form field and not from the row.
                        _currentDeductee.TotalAmount = CStr(_totalAmount)
                        sTR = sTR & _currentDeductee.TotalAmount & TextHelper.Rval()

                        _currentDeductee.Amount = CStr(drow.Item(StringDecoder.ReadString(24119)))
                        If CDbl(_currentDeductee.Amount) = 19 Then
                            _currentDeductee.Amount = CStr(drow.Item(StringDecoder.ReadString(24119)))
                        End If
                        sTR = sTR & _currentDeductee.Amount & TextHelper.Rval()

                        ' The nil-record count is tried only for years after 2012, and only when
                        ' this row's amount text equals the last grouping value as rendered by
                        ' `Val(...).ToString`. For example, "7" matches a last group value of 7.
                        ' If that count comes back zero or negative, the plain row count from
                        ' `CountDeducteeRows` is used instead.
                        If CDbl(pYear) > 2012 And _currentDeductee.Amount = Val(dtStedGrouptds.Rows(dtStedGrouptds.Rows.Count - 1).Item(StringDecoder.ReadString(58298))).ToString Then
                            _currentDeductee.DeducteeCount = CStr(GetTotalDeducteeWithNilRecord(CDbl(drow.Item(StringDecoder.ReadString(24119)))))
                            If Val(_currentDeductee.DeducteeCount) <= 0 Then
                                _currentDeductee.DeducteeCount = CStr(CountDeducteeRows(Val(drow.Item(StringDecoder.ReadString(24119)))))
                            End If
                        Else
                            _currentDeductee.DeducteeCount = CStr(CountDeducteeRows(Val(drow.Item(StringDecoder.ReadString(24119)))))
                        End If
                        sTR = sTR & _currentDeductee.DeducteeCount & TextHelper.Rval()

                        ' `Val` on the column prefixed with "" treats a null or blank value as 0,
                        ' which selects the second flag. The same column is written again later as
                        ' `Amount6`.
                        If Val("" & drow.Item(StringDecoder.ReadString(52835))) > 0 Then
                            _currentDeductee.AmountFlag = StringDecoder.ReadString(955)
                        Else
                            _currentDeductee.AmountFlag = StringDecoder.ReadString(958)
                        End If
                        sTR = sTR & _currentDeductee.AmountFlag & TextHelper.Rval()

                        ' The flag becomes 1 when the key has a detail value or offset, a positive
                        ' balance, and a match in `MatchRowByKey`. Every other case falls back to
                        ' comparing the row's column with the decoded value. `Or` and `And` do not
                        ' short-circuit here, so all four lookups run for each row.
                        If (Val(LookupDetailValue(CDbl(drow.Item(StringDecoder.ReadString(24119))))) > 0 Or Val(LookupDetailOffset(CDbl(drow.Item(StringDecoder.ReadString(24119))))) > 0) And Val(ComputeBalance(CDbl(drow.Item(StringDecoder.ReadString(24119))))) > 0 Then
                            If MatchRowByKey(CDbl(drow.Item(StringDecoder.ReadString(24119)))) Then
                                _currentDeductee.MatchFlag = CStr(1)
                            Else
                                _currentDeductee.MatchFlag = CStr(IIf(drow.Item(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(52093), 1, 0))
                            End If
                        Else
                            _currentDeductee.MatchFlag = CStr(IIf(drow.Item(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(52093), 1, 0))
                        End If
                        ' Many later fields test `MatchFlag`, so it must be set before them. Some
                        ' tests use `CDbl(MatchFlag) = 1` and others compare it with a decoded
                        ' string, so it has to stay numeric text.
                        sTR = sTR & _currentDeductee.MatchFlag & TextHelper.Rval()

                        _currentDeductee.Blank1 = ""
                        sTR = sTR & _currentDeductee.Blank1 & TextHelper.Rval()
                        _currentDeductee.Blank2 = ""
                        sTR = sTR & _currentDeductee.Blank2 & TextHelper.Rval()
                        _currentDeductee.Blank3 = ""
                        sTR = sTR & _currentDeductee.Blank3 & TextHelper.Rval()

                        ' `_recordCounter` is only ever set to 1 in this method. A row whose
                        ' status column differs from the tested value resets it, and a row equal
                        ' to that value then gets `LicenseKey` "False" while the counter is 1.
                        If drow.Item(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                            If _recordCounter = 1 Then
                                AppStartup.LicenseKey = CStr(False)
                            Else
                                AppStartup.LicenseKey = CStr(True)
                            End If
                        Else
                            _recordCounter = 1
                            AppStartup.LicenseKey = CStr(False)
                        End If

                        ' Which pair of code and reference fields is written depends on two
                        ' things: whether the status is the first tested value or blank, and
                        ' whether the active work item code is one of two decoded values. In the
                        ' first case, the code field (width argument 5) is written only when the
                        ' reference column has text.
                        If drow.Item(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(955) Or Trim(drow.Item(StringDecoder.ReadString(52973))) = "" Then
                            _currentDeductee.CodeText = CStr(IIf(Len("" & drow.Item(StringDecoder.ReadString(53034))) > 0, AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53578)), 5), ""))
                            sTR = sTR & _currentDeductee.CodeText & TextHelper.Rval()
                            _currentDeductee.ReferenceText = "" & drow.Item(StringDecoder.ReadString(53034))
                            sTR = sTR & _currentDeductee.ReferenceText & TextHelper.Rval()
                        ElseIf AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                            _currentDeductee.CodeText = ""
                            sTR = sTR & _currentDeductee.CodeText & TextHelper.Rval()
                            _currentDeductee.ReferenceText = ""
                            sTR = sTR & _currentDeductee.ReferenceText & TextHelper.Rval()
                        Else
                            _currentDeductee.CodeText = CStr(IIf(Len("" & drow.Item(StringDecoder.ReadString(53034))) > 0, drow.Item(StringDecoder.ReadString(53578)), ""))
                            sTR = sTR & _currentDeductee.CodeText & TextHelper.Rval()
                            _currentDeductee.ReferenceText = "" & drow.Item(StringDecoder.ReadString(53034))
                            sTR = sTR & _currentDeductee.ReferenceText & TextHelper.Rval()
                        End If

                        ' The challan code is empty for the tested status. For years before 2010
                        ' it depends on the work item code and the presence of a value in the
                        ' column checked at `Len(Trim(...))`. Later years use width 5 instead of 9
                        ' in the final branch.
                        If drow.Item(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(955) Then
                            _currentDeductee.ChallanCode = ""
                        ElseIf CDbl(pYear) < 2010 Then
                            If AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                                If Trim(drow.Item(StringDecoder.ReadString(53578))) <> "" Then
                                    _currentDeductee.ChallanCode = ""
                                ElseIf Trim(drow.Item(StringDecoder.ReadString(53578))) = "" Then
                                    _currentDeductee.ChallanCode = Trim(drow.Item(StringDecoder.ReadString(53578)))
                                Else
                                    _currentDeductee.ChallanCode = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53578)), 9)
                                End If
                            Else
                                _currentDeductee.ChallanCode = CStr(IIf(Len(Trim(drow.Item(StringDecoder.ReadString(53061)))) > 0, AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53578)), 9), ""))
                            End If
                        ElseIf AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                            If Trim(drow.Item(StringDecoder.ReadString(53578))) = "" Then
                                _currentDeductee.ChallanCode = Trim(drow.Item(StringDecoder.ReadString(53578)))
                            Else
                                _currentDeductee.ChallanCode = ""
                            End If
                        Else
                            _currentDeductee.ChallanCode = CStr(IIf(Len(Trim(drow.Item(StringDecoder.ReadString(53061)))) > 0, AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53578)), 5), ""))
                        End If
                        sTR = sTR & _currentDeductee.ChallanCode & TextHelper.Rval()

                        ' `ChallanRef` follows four paths. For the other status value, the code
                        ' looks at whether its own column is blank, then at the work item code,
                        ' then at the year and `MatchFlag`, which together choose width 5 or 9. In
                        ' every other case, the raw column value is used only when `ChallanCode`
                        ' is positive under `Val`.
                        If drow.Item(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                            If Trim(drow.Item(StringDecoder.ReadString(53061))) = "" Then
                                If Trim("" & drow.Item(StringDecoder.ReadString(53034))) = "" Or Trim("" & drow.Item(StringDecoder.ReadString(53034))) = StringDecoder.ReadString(21330) Then
                                    _currentDeductee.ChallanRef = ""
                                ElseIf CDbl(pYear) > 2009 Then
                                    _currentDeductee.ChallanRef = AppStartup.FormatAmountToWidth("" & drow.Item(StringDecoder.ReadString(53034)), 9)
                                Else
                                    _currentDeductee.ChallanRef = ""
                                End If
                            ElseIf AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34644) Or AppStartup.ActiveWorkItem.Code = StringDecoder.ReadString(34677) Then
                                If CDbl(_currentDeductee.MatchFlag) = 1 Then
                                    _currentDeductee.ChallanRef = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53061)), 9)
                                Else
                                    _currentDeductee.ChallanRef = ""
                                End If
                            ElseIf CDbl(pYear) > 2009 Then
                                _currentDeductee.ChallanRef = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53061)), 5)
                            ElseIf CDbl(_currentDeductee.MatchFlag) = 1 Then
                                _currentDeductee.ChallanRef = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53061)), 9)
                            Else
                                _currentDeductee.ChallanRef = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53061)), 5)
                            End If
                        ElseIf Val(_currentDeductee.ChallanCode) > 0 Then
                            _currentDeductee.ChallanRef = CStr(drow.Item(StringDecoder.ReadString(53061)))
                        Else
                            _currentDeductee.ChallanRef = ""
                        End If
                        sTR = sTR & _currentDeductee.ChallanRef & TextHelper.Rval()

                        ' `TransferNo` is cleared before the branches, so the first status branch
                        ' still writes an empty field when nothing below assigns it. Each branch
                        ' writes both transfer fields, keeping the column count the same on every
                        ' line.
                        _currentDeductee.TransferNo = ""
                        If drow.Item(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                            If CDbl(pYear) > 2009 Then
                                If Len(drow.Item(StringDecoder.ReadString(53500))) > 0 Then
                                    _currentDeductee.TransferNo = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53500)), 7)
                                    _currentDeductee.TransferNo2 = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(52911)), 7)
                                End If
                            ElseIf Len(Trim(drow.Item(StringDecoder.ReadString(52911)))) > 0 Then
                                _currentDeductee.TransferNo = ""
                                _currentDeductee.TransferNo2 = ""
                            Else
                                _currentDeductee.TransferNo = ""
                                _currentDeductee.TransferNo2 = ""
                            End If
                            sTR = sTR & _currentDeductee.TransferNo & TextHelper.Rval()
                            sTR = sTR & _currentDeductee.TransferNo2 & TextHelper.Rval()
                        ElseIf Len("" & drow.Item(StringDecoder.ReadString(53034))) > 0 Then
                            _currentDeductee.TransferNo = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(53500)), 7)
                            sTR = sTR & _currentDeductee.TransferNo & TextHelper.Rval()
                            _currentDeductee.TransferNo2 = AppStartup.FormatAmountToWidth(drow.Item(StringDecoder.ReadString(52911)), 7)
                            sTR = sTR & _currentDeductee.TransferNo2 & TextHelper.Rval()
                        Else
                            _currentDeductee.TransferNo = ""
                            sTR = sTR & _currentDeductee.TransferNo & TextHelper.Rval()
                            _currentDeductee.TransferNo2 = ""
                            sTR = sTR & _currentDeductee.TransferNo2 & TextHelper.Rval()
                        End If

                        ' The deposit date goes through `FormatDateKey` only when the column has
                        ' non-blank text. A blank column gives an empty field rather than a
                        ' `CDate` failure.
                        If Trim(drow.Item(StringDecoder.ReadString(53523))) <> "" Then
                            _currentDeductee.DepositDate = FormatDateKey(CDate(drow.Item(StringDecoder.ReadString(53523))))
                        Else
                            _currentDeductee.DepositDate = ""
                        End If
                        sTR = sTR & _currentDeductee.DepositDate & TextHelper.Rval()

                        ' This date has no blank check, so `CDate` throws on an empty or
                        ' unparseable value. That exception aborts the whole build through the
                        ' `Catch` block. The unformatted value is kept in `sinittaxamt` for
                        ' `BuildReport2`.
                        _currentDeductee.ChallanDate = FormatDateKey(CDate(drow.Item(StringDecoder.ReadString(52926))))
                        sinittaxamt = CStr(drow.Item(StringDecoder.ReadString(52926)))
                        sTR = sTR & _currentDeductee.ChallanDate & TextHelper.Rval()

                        _currentDeductee.Blank4 = ""
                        sTR = sTR & _currentDeductee.Blank4 & TextHelper.Rval()
                        _currentDeductee.Blank5 = ""
                        sTR = sTR & _currentDeductee.Blank5 & TextHelper.Rval()

                        ' The section code is empty for years after 2012. From 2007 to 2012, the
                        ' code uses one of four `DownloadUrl` values to choose between the raw
                        ' column, `ResolveReportLabel`, and `getSectionCode27`, some of them only
                        ' when `MatchFlag` is 1. A `DownloadUrl` that matches none of the four
                        ' leaves the previous row's `SectionCode` in place.
                        If CDbl(pYear) > 2012 Then
                            _currentDeductee.SectionCode = ""
                        ElseIf CDbl(pYear) >= 2007 Then
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                                If CDbl(pYear) >= 2010 Then
                                    _currentDeductee.SectionCode = CStr(drow.Item(StringDecoder.ReadString(52677)))
                                ElseIf CDbl(_currentDeductee.MatchFlag) = 1 Then
                                    _currentDeductee.SectionCode = CStr(drow.Item(StringDecoder.ReadString(52677)))
                                Else
                                    _currentDeductee.SectionCode = ""
                                End If
                            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                                _currentDeductee.SectionCode = ResolveReportLabel(Trim(drow.Item(StringDecoder.ReadString(52677))))
                            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                If CDbl(_currentDeductee.MatchFlag) = 1 Then
                                    _currentDeductee.SectionCode = getSectionCode27(Trim(drow.Item(StringDecoder.ReadString(52677))))
                                Else
                                    _currentDeductee.SectionCode = ""
                                End If
                            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                                If CDbl(_currentDeductee.MatchFlag) = 1 Then
                                    _currentDeductee.SectionCode = CStr(drow.Item(StringDecoder.ReadString(52677)))
                                Else
                                    _currentDeductee.SectionCode = ""
                                End If
                            End If
                        ElseIf _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) Then
                            If AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                                _currentDeductee.SectionCode = ResolveReportLabel(Trim(drow.Item(StringDecoder.ReadString(52677))))
                            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                                _currentDeductee.SectionCode = getSectionCode27(Trim(drow.Item(StringDecoder.ReadString(52677))))
                            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                                _currentDeductee.SectionCode = Trim(drow.Item(StringDecoder.ReadString(52677)))
                            End If
                        Else
                            _currentDeductee.SectionCode = ""
                        End If
                        sTR = sTR & _currentDeductee.SectionCode & TextHelper.Rval()

                        ' The five amounts below are written only when `MatchFlag` equals the
                        ' decoded value, and are otherwise empty. `FormatNumber` with two
                        ' decimals, a leading zero and no grouping turns `Val` "1234.5" into
                        ' "1234.50" and "0.5" into "0.50".
                        If _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.Amount1 = FormatNumber(Val(drow.Item(StringDecoder.ReadString(52692))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.Amount1 = ""
                        End If
                        sTR = sTR & _currentDeductee.Amount1 & TextHelper.Rval()

                        If _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.Amount2 = FormatNumber(Val(drow.Item(StringDecoder.ReadString(23733))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.Amount2 = ""
                        End If
                        sTR = sTR & _currentDeductee.Amount2 & TextHelper.Rval()

                        If _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.Amount3 = FormatNumber(Val(drow.Item(StringDecoder.ReadString(52717))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.Amount3 = ""
                        End If
                        sTR = sTR & _currentDeductee.Amount3 & TextHelper.Rval()

                        If _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.Amount4 = FormatNumber(Val(drow.Item(StringDecoder.ReadString(52744))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.Amount4 = ""
                        End If
                        sTR = sTR & _currentDeductee.Amount4 & TextHelper.Rval()

                        If _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.Amount5 = FormatNumber(Val(drow.Item(StringDecoder.ReadString(52779))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.Amount5 = ""
                        End If
                        sTR = sTR & _currentDeductee.Amount5 & TextHelper.Rval()

                        ' `Amount6` and `Amount7` are written for every row regardless of
                        ' `MatchFlag`. `Val` turns a blank column into "0.00".
                        _currentDeductee.Amount6 = FormatNumber(Val("" & drow.Item(StringDecoder.ReadString(52835))), 2, TriState.True, TriState.False, TriState.False)
                        sTR = sTR & _currentDeductee.Amount6 & TextHelper.Rval()

                        _currentDeductee.Amount7 = FormatNumber(Val(drow.Item(StringDecoder.ReadString(53457))), 2, TriState.True, TriState.False, TriState.False)
                        sTR = sTR & _currentDeductee.Amount7 & TextHelper.Rval()

                        ' The next five totals are each computed from the row's key column by a
                        ' separate helper. They are formatted the same way as the amounts above,
                        ' so a null result from a helper would fail in `FormatNumber` and go to
                        ' the `Catch`.
                        _currentDeductee.NetTotalWithDeduction = FormatNumber(ComputeNetTotalWithDeduction(CDbl(drow.Item(StringDecoder.ReadString(24119)))), 2, TriState.True, TriState.False, TriState.False)
                        sTR = sTR & _currentDeductee.NetTotalWithDeduction & TextHelper.Rval()

                        _currentDeductee.NetTotal = FormatNumber(ComputeNetTotal(CDbl(drow.Item(StringDecoder.ReadString(24119)))), 2, TriState.True, TriState.False, TriState.False)
                        sTR = sTR & _currentDeductee.NetTotal & TextHelper.Rval()

                        _currentDeductee.NetTotalByCode = FormatNumber(ComputeNetTotalByCode(CDbl(drow.Item(StringDecoder.ReadString(24119)))), 2, TriState.True, TriState.False, TriState.False)
                        sTR = sTR & _currentDeductee.NetTotalByCode & TextHelper.Rval()

                        _currentDeductee.NetTotalByRegion = FormatNumber(ComputeNetTotalByRegion(CDbl(drow.Item(StringDecoder.ReadString(24119)))), 2, TriState.True, TriState.False, TriState.False)
                        sTR = sTR & _currentDeductee.NetTotalByRegion & TextHelper.Rval()

                        _currentDeductee.Balance = FormatNumber(ComputeBalance(CDbl(drow.Item(StringDecoder.ReadString(24119)))), 2, TriState.True, TriState.False, TriState.False)
                        sTR = sTR & _currentDeductee.Balance & TextHelper.Rval()

                        ' When the flag does not match, a fixed decoded text stands in for the
                        ' first detail amount, so the field position is never empty.
                        If _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.FirstDetailAmount = FormatNumber(Val(ReadFirstDetailAmount(CDbl(drow.Item(StringDecoder.ReadString(24119))))), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            _currentDeductee.FirstDetailAmount = StringDecoder.ReadString(1013)
                        End If
                        sTR = sTR & _currentDeductee.FirstDetailAmount & TextHelper.Rval()

                        ' `MatchRowByKey` and `GetFirstDetailValue` are still called here for each
                        ' row, even though every branch assigns the same decoded text.
                        If MatchRowByKey(CDbl(drow.Item(StringDecoder.ReadString(24119)))) And _challanNumberText = StringDecoder.ReadString(52093) Then
                            _currentDeductee.DetailValue = StringDecoder.ReadString(1013)
                        ElseIf Val(GetFirstDetailValue(CDbl(drow.Item(StringDecoder.ReadString(24119))))) > 0 Then
                            If Val(GetFirstDetailValue(CDbl(drow.Item(StringDecoder.ReadString(24119))))) > 0 Then
                                _currentDeductee.DetailValue = StringDecoder.ReadString(1013)
                            Else
                                _currentDeductee.DetailValue = StringDecoder.ReadString(1013)
                            End If
                        Else
                            _currentDeductee.DetailValue = StringDecoder.ReadString(1013)
                        End If
                        sTR = sTR & _currentDeductee.DetailValue & TextHelper.Rval()

                        ' `ExtraCode` is empty after 2012. For earlier years, it is filled only
                        ' when `MatchFlag` matches and the reference column has text. A blank
                        ' source column is then replaced by a decoded default. From 2010 to 2012,
                        ' rows with the tested status are also excluded.
                        If CDbl(pYear) > 2012 Then
                            _currentDeductee.ExtraCode = ""
                        ElseIf CDbl(pYear) > 2009 Then
                            If drow.Item(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.ExtraCode = ""
                            ElseIf _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) And Len("" & drow.Item(StringDecoder.ReadString(53034))) > 0 Then
                                If Trim(drow.Item(StringDecoder.ReadString(52888))) = "" Then
                                    _currentDeductee.ExtraCode = StringDecoder.ReadString(21330)
                                Else
                                    _currentDeductee.ExtraCode = CStr(drow.Item(StringDecoder.ReadString(52888)))
                                End If
                            Else
                                _currentDeductee.ExtraCode = ""
                            End If
                        ElseIf _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) And Len("" & drow.Item(StringDecoder.ReadString(53034))) > 0 Then
                            If Trim(drow.Item(StringDecoder.ReadString(52888))) = "" Then
                                _currentDeductee.ExtraCode = StringDecoder.ReadString(21330)
                            Else
                                _currentDeductee.ExtraCode = CStr(drow.Item(StringDecoder.ReadString(52888)))
                            End If
                        Else
                            _currentDeductee.ExtraCode = ""
                        End If
                        sTR = sTR & _currentDeductee.ExtraCode & TextHelper.Rval()

                        If _currentDeductee.MatchFlag = StringDecoder.ReadString(45674) Then
                            _currentDeductee.StatusText = CStr(drow.Item(StringDecoder.ReadString(52973)))
                        Else
                            _currentDeductee.StatusText = CStr(drow.Item(StringDecoder.ReadString(52973)))
                        End If
                        sTR = sTR & _currentDeductee.StatusText & TextHelper.Rval()

                        _currentDeductee.Blank6 = ""
                        sTR = sTR & _currentDeductee.Blank6 & TextHelper.Rval()

                        ' The extra amount exists only for years after 2011. For example, `pYear`
                        ' "2012" with `MatchFlag` "1" gives the column value formatted to two
                        ' decimals. For "2011", the field is empty.
                        If CDbl(pYear) > 2011 Then
                            If CDbl(_currentDeductee.MatchFlag) = 1 Then
                                _currentDeductee.ExtraAmount = FormatNumber(Val(drow.Item(StringDecoder.ReadString(52820))), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                _currentDeductee.ExtraAmount = StringDecoder.ReadString(1013)
                            End If
                        Else
                            _currentDeductee.ExtraAmount = ""
                        End If
                        sTR = sTR & _currentDeductee.ExtraAmount & TextHelper.Rval()

                        ' The last field is filled only after 2012, only for a status other than
                        ' the tested value, and only when `MatchFlag` is 1.
                        If CDbl(pYear) > 2012 Then
                            If drow.Item(StringDecoder.ReadString(52973)) = StringDecoder.ReadString(958) Then
                                _currentDeductee.LastField = ""
                            ElseIf CDbl(_currentDeductee.MatchFlag) = 1 Then
                                _currentDeductee.LastField = CStr(drow.Item(StringDecoder.ReadString(53096)))
                            Else
                                _currentDeductee.LastField = ""
                            End If
                        Else
                            _currentDeductee.LastField = ""
                        End If

                        ' The complete line, including the last field's trailing `Rval` text, goes
                        ' through `xplaceHidetxt` before the line break is added. Any rewriting it
                        ' does therefore applies to every field at once.
                        sTR = xplaceHidetxt(sTR & _currentDeductee.LastField & TextHelper.Rval()) & Environment.NewLine
                        strBuilder.Append(sTR)
                        ' At this point the builder holds only this row's line, because it is
                        ' cleared at the end of each row. The writer receives one line per call.
                        LicenseValidator.LogWriter.Write(strBuilder)
                        ' The follow-on block comes from one of four builders chosen by
                        ' `DownloadUrl`, and none is added when nothing matches. Each receives the
                        ' row key, the amount as a number, the year and the group count plus one.
                        ' The second branch calls the four-argument `BuildReportText`, not this
                        ' one-argument overload.
                        If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                            strBuilder.Append(BuildReport2(CDbl(drow.Item(StringDecoder.ReadString(24119))), CDbl(_currentDeductee.Amount), pYear, dtStedGrouptds.Rows.Count + 1, sinittaxamt))
                        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
                            strBuilder.Append(Me.BuildReportText(CDbl(drow.Item(StringDecoder.ReadString(24119))), CDbl(_currentDeductee.Amount), pYear, dtStedGrouptds.Rows.Count + 1))
                        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                            strBuilder.Append(ExportRowsToText(CDbl(drow.Item(StringDecoder.ReadString(24119))), CDbl(_currentDeductee.Amount), pYear, dtStedGrouptds.Rows.Count + 1))
                        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                            strBuilder.Append(BuildSectionDetailLines(CDbl(drow.Item(StringDecoder.ReadString(24119))), CDbl(_currentDeductee.Amount), pYear, dtStedGrouptds.Rows.Count + 1))
                        End If
                        ' Clearing here discards the row's line and its follow-on block from the
                        ' builder after they were appended. The builder therefore starts empty for
                        ' the next qualifying row.
                        strBuilder.Clear()
                    End If
                Next
            Next
            ' The result is whatever text is in the builder when both loops finish.
            BuildReportText = strBuilder.ToString
        Catch ex As Exception
            ' The message includes the serial number and amount of the row being built when the
            ' failure occurred, which locates the bad row. The exception text is then passed to
            ' `WriteLog` together with the current `DownloadUrl`.
            MsgBox(LicenseValidator.CharIndex & StringDecoder.ReadString(85393) & RowCounter.RecordNumber & StringDecoder.ReadString(85410) & _currentDeductee.Amount)
            AppStartup.WriteLog(ex.Message, StringDecoder.ReadString(85437) & AppStartup.DownloadUrl, StringDecoder.ReadString(85450))
        End Try

    End Function

#End Region

End Class
