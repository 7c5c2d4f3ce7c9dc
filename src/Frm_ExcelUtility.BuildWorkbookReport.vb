' Fills one of three year-specific worksheets in the form's spreadsheet with one row per record
' from _salaryRecordsBackup. The sheet is chosen from RowCounter.ReportYear, and only that sheet
' is made visible. It is stored in AppStartup.ArchiveSheet, and then the loop for that year range
' copies record fields into fixed column indexes. A few columns are computed from sums and
' differences of other fields. The record array and its count _roundedAmount must be filled before
' the call, since records are read from index 1 up to that count. All writes happen between
' BeginUpdate and EndUpdate, and any exception stops the fill and is reported in a message box
' instead of reaching the caller.
Imports System.Data.SqlClient
Imports System.IO.Path
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports DevExpress
Imports WatiN.Core
Imports DevExpress.Spreadsheet
Imports System.Security.Cryptography
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Special Sheet"
    ''' <summary>
    ''' Chooses the worksheet layout by report year and then writes every record as one row. The
    ''' three branches use different column maps, so a field's column in one layout says nothing
    ''' about its column in another. Rows already written stay in the sheet if a later record
    ''' throws, because the outer handler only shows the message and does not undo anything.
    ''' </summary>
    Private Sub BuildWorkbookReport()

        ' Catches any failure from sheet lookup, record access or cell writes and shows only the
        ' exception message. The caller gets no signal that the sheet is incomplete.
        Try
            ' Row index for the next record, starting at 2. Cells(row, column) is zero-based, so
            ' the first record lands on the third row and rows 0 and 1 are never touched here. K
            ' goes up by one per record in every branch, so record t always lands on row t + 1.
            Dim K As Double = 2
            ' Loop counter over the record array, running from 1 to _roundedAmount. Element 0 is
            ' never read, and when _roundedAmount is below 1 no rows are written at all.
            Dim t As Double
            ' Scratch value for the derived-amount steps in the two older layouts.
            Dim amt As Double
            ' Name of the worksheet that gets filled. It is set in each branch of the year test
            ' below, so it is always assigned before the lookup that follows.
            Dim ss As String
            ' Holds Cst_FeesSec for the current record in the newest layout. It is the minuend of
            ' the difference written to column 61.
            Dim CessChallan As Double
            ' Holds the sum of the three interest fields for the current record in the newest
            ' layout. It is subtracted from CessChallan to give column 61.
            Dim SHECessChallan As Double

            ' All sheet selection and cell writes go through the control's workbook, so the result
            ' shows up directly in the form's spreadsheet control.
            With SpreadsheetControl1.Document
                ' Suspends the control's updating while hundreds of cells are written. Without it
                ' the control may refresh after each SetValue. It must be paired with the
                ' EndUpdate below.
                .BeginUpdate()
                ' The Finally block guarantees EndUpdate even when a write throws. Without it the
                ' document could stay in update mode after an error, while the outer Catch still
                ' shows the message.
                Try

                ' Year thresholds pick the layout. 2018 or later uses the first sheet, 2013
                ' through 2017 uses the second, and anything earlier uses the third. For example,
                ' a ReportYear of 2015 fails the first test, passes the second, and shows only the
                ' second sheet. The same thresholds are tested again below to pick the fill loop,
                ' so both tests must be kept in step.
                If RowCounter.ReportYear >= 2018 Then
                    ' Every branch sets all three sheets' visibility, so exactly one of them is
                    ' visible afterwards whatever state the workbook was in before.
                    .Worksheets(StringDecoder.ReadString(29630)).Visible = True
                    .Worksheets(StringDecoder.ReadString(29663)).Visible = False
                    .Worksheets(StringDecoder.ReadString(29700)).Visible = False
                    ' The same decoded name used to show the sheet is kept in ss, so the sheet
                    ' that gets filled is the one that was made visible.
                    ss = StringDecoder.ReadString(29630)
                ElseIf RowCounter.ReportYear >= 2013 Then
                    .Worksheets(StringDecoder.ReadString(29663)).Visible = True
                    .Worksheets(StringDecoder.ReadString(29630)).Visible = False
                    .Worksheets(StringDecoder.ReadString(29700)).Visible = False
                    ss = StringDecoder.ReadString(29663)
                Else
                    ' In this branch the name is captured before the visibility changes, unlike
                    ' the other two. The order has no effect on the result.
                    ss = StringDecoder.ReadString(29700)
                    .Worksheets(StringDecoder.ReadString(29630)).Visible = False
                    .Worksheets(StringDecoder.ReadString(29663)).Visible = False
                    .Worksheets(StringDecoder.ReadString(29700)).Visible = True
                End If
                ' The chosen sheet is stored in a shared AppStartup field rather than a local. The
                ' fill loops below write through it, and it stays set after the method returns. A
                ' sheet name that does not exist in the workbook throws here and ends the method
                ' through the outer Catch.
                AppStartup.ArchiveSheet = .Worksheets(ss)

                ' Newest layout. It has about ninety-six columns, with several derived columns and
                ' the PAN field in column 94.
                If RowCounter.ReportYear >= 2018 Then
                    With AppStartup.ArchiveSheet
                        ' One row per record. Every iteration writes the same fixed column set, so
                        ' reruns overwrite earlier values in place for rows 2 through
                        ' _roundedAmount + 1. Rows beyond that are left untouched.
                        For t = 1 To _roundedAmount
                            ' The PAN goes to column 94 in this layout, far from the identity
                            ' fields in columns 0 to 5.
                            .Cells(K, 94).SetValue(_salaryRecordsBackup(t).sPAN)
                            ' Fields written without Val go to the cell unchanged, keeping their
                            ' own type. Fields wrapped in Val are parsed to a Double, and Val
                            ' yields 0 for empty or non-numeric text.
                            .Cells(K, 0).SetValue(_salaryRecordsBackup(t).Cst_IT1)
                            .Cells(K, 1).SetValue(_salaryRecordsBackup(t).Cst_IT2)
                            .Cells(K, 2).SetValue(_salaryRecordsBackup(t).Cst_IT3)
                            .Cells(K, 3).SetValue(_salaryRecordsBackup(t).Cst_IT4)
                            .Cells(K, 4).SetValue(_salaryRecordsBackup(t).Cst_IT5)
                            .Cells(K, 5).SetValue(_salaryRecordsBackup(t).Cst_IT6)
                            .Cells(K, 6).SetValue(_salaryRecordsBackup(t).Cst_QuaterIncome1)
                            ' Val reads only the leading numeric part of the text, so "1200abc"
                            ' becomes 1200 and a blank field becomes 0 in this and the following
                            ' numeric columns.
                            .Cells(K, 7).SetValue(Val(_salaryRecordsBackup(t).Cst_QuaterIncome2))
                            .Cells(K, 8).SetValue(Val(_salaryRecordsBackup(t).Cst_QuaterIncome3))
                            .Cells(K, 9).SetValue(Val(_salaryRecordsBackup(t).Cst_QuaterIncome4))
                            .Cells(K, 10).SetValue(Val(_salaryRecordsBackup(t).RcvdOthEmp))
                            .Cells(K, 11).SetValue(Val(_salaryRecordsBackup(t).IPFromHP))
                            .Cells(K, 12).SetValue(Val(_salaryRecordsBackup(t).NetAmtSac))
                            .Cells(K, 13).SetValue(Val(_salaryRecordsBackup(t).NetAmtNonSac))
                            .Cells(K, 14).SetValue(Val(_salaryRecordsBackup(t).NetAmtOthSources))
                            .Cells(K, 15).SetValue(Val(_salaryRecordsBackup(t).Cst_SecAmt))
                            .Cells(K, 16).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80C))
                            .Cells(K, 17).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCD))
                            .Cells(K, 18).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCCC))
                            .Cells(K, 19).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCDEmployer))
                            .Cells(K, 20).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCG))
                            .Cells(K, 21).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DDB))
                            .Cells(K, 22).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80D))
                            ' Column 23 is RcvdOthEmp plus IPFromHP, minus the sum of
                            ' Cst_Sec80CCDEmployer, Cst_Sec80CCG, Cst_Sec80DDB and Cst_Sec80D. For
                            ' example, 1000 + 200 − (50 + 0 + 30 + 20) gives 1100. The outer Val
                            ' only re-parses a number that is already computed.
                            .Cells(K, 23).SetValue(Val(Val(_salaryRecordsBackup(t).RcvdOthEmp) + Val(_salaryRecordsBackup(t).IPFromHP) - (Val(_salaryRecordsBackup(t).Cst_Sec80CCDEmployer) + Val(_salaryRecordsBackup(t).Cst_Sec80CCG) + Val(_salaryRecordsBackup(t).Cst_Sec80DDB) + Val(_salaryRecordsBackup(t).Cst_Sec80D))))
                            .Cells(K, 24).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80U))
                            .Cells(K, 25).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DDBI))
                            .Cells(K, 26).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DA))
                            ' Column 27 takes one of three fields. When Cst_Sec80GCS is zero,
                            ' Sec80GGA is used if it is positive and Cst_Sec80GGA otherwise. When
                            ' Cst_Sec80GCS is positive, it is used itself. When Cst_Sec80GCS is
                            ' negative, Cst_Sec80GGA is used. For example, Cst_Sec80GCS "0" with
                            ' Sec80GGA "500" writes 500, while Cst_Sec80GCS "-10" writes
                            ' Cst_Sec80GGA.
                            If Val(_salaryRecordsBackup(t).Cst_Sec80GCS) = 0 Then
                                If Val(_salaryRecordsBackup(t).Sec80GGA) > 0 Then
                                    .Cells(K, 27).SetValue(Val(_salaryRecordsBackup(t).Sec80GGA))
                                Else
                                    .Cells(K, 27).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80GGA))
                                End If
                            Else
                                If Val(_salaryRecordsBackup(t).Cst_Sec80GCS) > 0 Then
                                    .Cells(K, 27).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80GCS))
                                Else
                                    .Cells(K, 27).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80GGA))
                                End If
                            End If

                            ' Column 28 always carries Cst_Sec80GGA, whichever value column 27
                            ' took above.
                            .Cells(K, 28).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80GGA))
                            ' Column 29 prefers Cst_Sec80E when it is positive and otherwise falls
                            ' back to Sec80ETTAP. Column 30 always holds Sec80ETTAP, so both
                            ' values stay visible side by side.
                            If Val(_salaryRecordsBackup(t).Cst_Sec80E) > 0 Then
                                .Cells(K, 29).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80E))
                            Else
                                .Cells(K, 29).SetValue(Val(_salaryRecordsBackup(t).Sec80ETTAP))
                            End If
                            .Cells(K, 30).SetValue(Val(_salaryRecordsBackup(t).Sec80ETTAP))
                            .Cells(K, 31).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80EE))
                            .Cells(K, 32).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80EEA))
                            .Cells(K, 33).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80TTA))
                            .Cells(K, 34).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80G))
                            .Cells(K, 35).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80QQB))
                            .Cells(K, 36).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80RRB))
                            .Cells(K, 37).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80C4))
                            .Cells(K, 38).SetValue(Val(_salaryRecordsBackup(t).Cst_SecOthers))
                            .Cells(K, 39).SetValue(Val(_salaryRecordsBackup(t).Cst_FromOth))
                            .Cells(K, 40).SetValue(Val(_salaryRecordsBackup(t).Cst_SecTot))
                            .Cells(K, 41).SetValue(Val(_salaryRecordsBackup(t).Cst_GrnTotIncome))
                            .Cells(K, 42).SetValue(Val(_salaryRecordsBackup(t).Cst_TDSDed))
                            .Cells(K, 43).SetValue(Val(_salaryRecordsBackup(t).Cst_TDSCol))
                            .Cells(K, 44).SetValue(Val(_salaryRecordsBackup(t).Cst_AdvTaxPaid))
                            .Cells(K, 45).SetValue(Val(_salaryRecordsBackup(t).Cst_BankITNS))
                            .Cells(K, 46).SetValue(Val(_salaryRecordsBackup(t).SelfAsstTax))
                            .Cells(K, 47).SetValue(Val(_salaryRecordsBackup(t).Cst_RegFees))
                            .Cells(K, 48).SetValue(Val(_salaryRecordsBackup(t).Cst_TotTaxPaid))
                            .Cells(K, 49).SetValue(Val(_salaryRecordsBackup(t).Cst_TTaxPayable))
                            ' Column 50 sums ten fields. The branch depends on Cst_Sec80GCS, not
                            ' on the column 29 choice. When Cst_Sec80GCS is zero the sum includes
                            ' Sec80ETTAP, and otherwise it includes Cst_Sec80E in that position.
                            ' The other nine terms are the same in both branches.
                            If Val(_salaryRecordsBackup(t).Cst_Sec80GCS) = 0 Then
                                .Cells(K, 50).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80GGA) + Val(_salaryRecordsBackup(t).Sec80ETTAP) + Val(_salaryRecordsBackup(t).Cst_Sec80EEA) + Val(_salaryRecordsBackup(t).Cst_Sec80G) + Val(_salaryRecordsBackup(t).Cst_Sec80RRB) + Val(_salaryRecordsBackup(t).Cst_SecOthers) + Val(_salaryRecordsBackup(t).Cst_FromOth) + Val(_salaryRecordsBackup(t).Cst_TDSCol) + Val(_salaryRecordsBackup(t).SelfAsstTax) + Val(_salaryRecordsBackup(t).Cst_TTaxPayable))
                            Else
                                .Cells(K, 50).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80GGA) + Val(_salaryRecordsBackup(t).Cst_Sec80E) + Val(_salaryRecordsBackup(t).Cst_Sec80EEA) + Val(_salaryRecordsBackup(t).Cst_Sec80G) + Val(_salaryRecordsBackup(t).Cst_Sec80RRB) + Val(_salaryRecordsBackup(t).Cst_SecOthers) + Val(_salaryRecordsBackup(t).Cst_FromOth) + Val(_salaryRecordsBackup(t).Cst_TDSCol) + Val(_salaryRecordsBackup(t).SelfAsstTax) + Val(_salaryRecordsBackup(t).Cst_TTaxPayable))
                            End If
                            .Cells(K, 51).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec16b))
                            .Cells(K, 52).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec16c))
                            .Cells(K, 53).SetValue(Val(_salaryRecordsBackup(t).Cst_EduCess))
                            .Cells(K, 54).SetValue(Val(_salaryRecordsBackup(t).Cst_AmtTaxPay))
                            .Cells(K, 55).SetValue(Val(_salaryRecordsBackup(t).IntCh))
                            .Cells(K, 56).SetValue(Val(_salaryRecordsBackup(t).OthInt))
                            .Cells(K, 57).SetValue(Val(_salaryRecordsBackup(t).Cst_FeesSec))
                            ' CessChallan is reset for each record, so no value carries over from
                            ' the previous row.
                            CessChallan = 0
                            CessChallan = Val(_salaryRecordsBackup(t).Cst_FeesSec)
                            .Cells(K, 58).SetValue(Val(_salaryRecordsBackup(t).Cst_INTROthA))
                            .Cells(K, 59).SetValue(Val(_salaryRecordsBackup(t).IntUnearnedIncome8A))
                            ' Column 60 is the sum of Cst_INTROthA, IntUnearnedIncome8A and
                            ' IntInterestPerLitigation. The same sum is kept in SHECessChallan for
                            ' the next column.
                            .Cells(K, 60).SetValue(Val(_salaryRecordsBackup(t).Cst_INTROthA) + Val(_salaryRecordsBackup(t).IntUnearnedIncome8A) + Val(_salaryRecordsBackup(t).IntInterestPerLitigation))

                            SHECessChallan = 0
                            SHECessChallan = Val(_salaryRecordsBackup(t).Cst_INTROthA) + Val(_salaryRecordsBackup(t).IntUnearnedIncome8A) + Val(_salaryRecordsBackup(t).IntInterestPerLitigation)
                            ' Column 61 is Cst_FeesSec minus the column 60 sum. For example, fees
                            ' of 900 with interest parts 100, 50 and 25 give 175 in column 60 and
                            ' 725 here. The result is negative when the interest parts exceed the
                            ' fees.
                            .Cells(K, 61).SetValue(Val(CessChallan - SHECessChallan))
                            .Cells(K, 62).SetValue(_salaryRecordsBackup(t).Cst_AnnualPayAadhaar)
                            ' Inside this branch ReportYear is already 2018 or later, so this
                            ' block runs for every record and columns 63 to 90 are always written.
                            If RowCounter.ReportYear >= 2016 Then
                                .Cells(K, 63).SetValue(_salaryRecordsBackup(t).AadharNo)
                                .Cells(K, 64).SetValue(_salaryRecordsBackup(t).Cst_contri)
                                .Cells(K, 65).SetValue(_salaryRecordsBackup(t).IdDeprtProvidentFund)
                                .Cells(K, 66).SetValue(_salaryRecordsBackup(t).HkPrdAdDonationPolGov)
                                .Cells(K, 67).SetValue(_salaryRecordsBackup(t).HlthFmlyTaxPay)
                                .Cells(K, 68).SetValue(_salaryRecordsBackup(t).HouseLoanIntType)
                                .Cells(K, 69).SetValue(_salaryRecordsBackup(t).OthPrtHouseLnIntType)
                                .Cells(K, 70).SetValue(_salaryRecordsBackup(t).HouseLoanPrincipalAmt)
                                .Cells(K, 71).SetValue(_salaryRecordsBackup(t).NABFID1)
                                .Cells(K, 72).SetValue(_salaryRecordsBackup(t).NABFID2)
                                .Cells(K, 73).SetValue(_salaryRecordsBackup(t).NABFID3)
                                .Cells(K, 74).SetValue(_salaryRecordsBackup(t).NABFID4)
                                .Cells(K, 75).SetValue(_salaryRecordsBackup(t).NABFIT1)
                                .Cells(K, 76).SetValue(_salaryRecordsBackup(t).NABFIT2)
                                .Cells(K, 77).SetValue(_salaryRecordsBackup(t).NABFIT3)
                                .Cells(K, 78).SetValue(_salaryRecordsBackup(t).NABFIT4)
                                .Cells(K, 79).SetValue(_salaryRecordsBackup(t).NABFIT5)
                                .Cells(K, 80).SetValue(_salaryRecordsBackup(t).NABFIT6)
                                .Cells(K, 81).SetValue(_salaryRecordsBackup(t).NABFIT7)
                                .Cells(K, 82).SetValue(_salaryRecordsBackup(t).Cst_SecT)
                                .Cells(K, 83).SetValue(_salaryRecordsBackup(t).TotIncmUndChapVIA)
                                .Cells(K, 84).SetValue(_salaryRecordsBackup(t).ICCPnsRlf)
                                .Cells(K, 85).SetValue(_salaryRecordsBackup(t).Cst_DiffAmt)
                                .Cells(K, 86).SetValue(_salaryRecordsBackup(t).Cst_DefaultAmt)
                                .Cells(K, 87).SetValue(_salaryRecordsBackup(t).TotAmtTaxPayable)
                                .Cells(K, 88).SetValue(_salaryRecordsBackup(t).Cst_IT6Amt)
                                .Cells(K, 89).SetValue(_salaryRecordsBackup(t).IntInterestPerLitigation)
                                .Cells(K, 90).SetValue(_salaryRecordsBackup(t).BalanceTaxPayable)
                            End If
                            ' Records whose Is_SecondHouseProp parses to more than 1 get a marker
                            ' text in column 95 and a red font in column 1. Other records get an
                            ' empty string there, so a marker from an earlier fill of the same row
                            ' is cleared. The red font is not reset in the Else path.
                            If Val(_salaryRecordsBackup(t).Is_SecondHouseProp) > 1 Then
                                .Cells(K, 95).SetValue(StringDecoder.ReadString(21832))
                                .Cells(K, 1).Font.Color = Color.Red
                            Else
                                .Cells(K, 95).SetValue("")
                            End If
                            ' Advances to the next sheet row. This keeps the row at t + 1 for the
                            ' next record.
                            K = K + 1
                        Next t
                    End With
                ElseIf RowCounter.ReportYear >= 2013 Then
                    With AppStartup.ArchiveSheet
                        ' Same per-record walk as the newest layout. Record t goes to row t + 1,
                        ' and _roundedAmount limits the count.
                        For t = 1 To _roundedAmount
                            .Cells(K, 0).SetValue(_salaryRecordsBackup(t).Cst_IT1)
                            .Cells(K, 1).SetValue(_salaryRecordsBackup(t).Cst_IT2)
                            ' Column 2 holds Cst_IT4 in this layout. Cst_IT3 is not written
                            ' anywhere in this branch, so every later identity field sits one
                            ' column to the left compared with the other two layouts.
                            .Cells(K, 2).SetValue(_salaryRecordsBackup(t).Cst_IT4)
                            .Cells(K, 3).SetValue(_salaryRecordsBackup(t).Cst_IT5)
                            .Cells(K, 4).SetValue(_salaryRecordsBackup(t).Cst_IT6)
                            .Cells(K, 5).SetValue(_salaryRecordsBackup(t).Cst_QuaterIncome1)
                            .Cells(K, 6).SetValue(Val(_salaryRecordsBackup(t).RcvdOthEmp))
                            .Cells(K, 7).SetValue(Val(_salaryRecordsBackup(t).IPFromHP))
                            .Cells(K, 8).SetValue(Val(_salaryRecordsBackup(t).NetAmtSac))
                            .Cells(K, 9).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DDB))
                            .Cells(K, 10).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80D))
                            ' This branch only runs for years below 2018, so this test never
                            ' passes here and column 11 is not written by this loop.
                            If RowCounter.ReportYear >= 2018 Then
                                .Cells(K, 11).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCG))
                            End If
                            ' Column 12 is NetAmtSac minus the sum of Cst_Sec80DDB and Cst_Sec80D,
                            ' computed straight from the record fields. For example, 5000 − (300 +
                            ' 200) gives 4500.
                            .Cells(K, 12).SetValue(Val(_salaryRecordsBackup(t).NetAmtSac) - (Val(_salaryRecordsBackup(t).Cst_Sec80DDB) + Val(_salaryRecordsBackup(t).Cst_Sec80D)))
                            .Cells(K, 13).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80U))
                            .Cells(K, 14).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DA))
                            ' amt adds Cst_Sec80U to the number parsed from column 11's displayed
                            ' text. It therefore depends on whatever that cell shows at this
                            ' moment.
                            amt = Val(Val(.Cells(K, 11).DisplayText)) + Val(_salaryRecordsBackup(t).Cst_Sec80U)
                            .Cells(K, 15).SetValue(amt)
                            .Cells(K, 15).SetValue(Val(_salaryRecordsBackup(t).Sec80GGA))
                            .Cells(K, 16).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCC))
                            .Cells(K, 17).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCD1B))
                            .Cells(K, 18).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCD2))
                            .Cells(K, 19).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec16b))
                            .Cells(K, 20).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec16c))
                            .Cells(K, 21).SetValue(Val(_salaryRecordsBackup(t).Cst_AmtTaxPay))
                            .Cells(K, 22).SetValue(Val(_salaryRecordsBackup(t).IntCh))
                            .Cells(K, 23).SetValue(Val(_salaryRecordsBackup(t).OthInt))
                            .Cells(K, 24).SetValue(Val(_salaryRecordsBackup(t).Cst_FeesSec))
                            .Cells(K, 25).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80EEB))
                            .Cells(K, 26).SetValue(Val(_salaryRecordsBackup(t).IntUnearnedIncome8A))
                            .Cells(K, 27).SetValue(Val(_salaryRecordsBackup(t).Cst_INTROthA))
                            .Cells(K, 28).SetValue(Val(_salaryRecordsBackup(t).Cst_SecOthDed))
                            .Cells(K, 29).SetValue(_salaryRecordsBackup(t).Cst_AnnualPayAadhaar)
                            .Cells(K, 30).SetValue(_salaryRecordsBackup(t).Cst_Sec80DA)
                            ' For 2013 through 2015 this block is skipped, leaving columns 31 to
                            ' 58 as they were. From 2016 the extra fields fill those columns.
                            If RowCounter.ReportYear >= 2016 Then
                                .Cells(K, 31).SetValue(_salaryRecordsBackup(t).AadharNo)
                                .Cells(K, 32).SetValue(_salaryRecordsBackup(t).Cst_contri)
                                .Cells(K, 33).SetValue(_salaryRecordsBackup(t).IdDeprtProvidentFund)
                                .Cells(K, 34).SetValue(_salaryRecordsBackup(t).HkPrdAdDonationPolGov)
                                .Cells(K, 35).SetValue(_salaryRecordsBackup(t).HlthFmlyTaxPay)
                                .Cells(K, 36).SetValue(_salaryRecordsBackup(t).HouseLoanIntType)
                                .Cells(K, 37).SetValue(_salaryRecordsBackup(t).OthPrtHouseLnIntType)
                                .Cells(K, 38).SetValue(_salaryRecordsBackup(t).HouseLoanPrincipalAmt)
                                .Cells(K, 39).SetValue(_salaryRecordsBackup(t).NABFID1)
                                .Cells(K, 40).SetValue(_salaryRecordsBackup(t).NABFID2)
                                .Cells(K, 41).SetValue(_salaryRecordsBackup(t).NABFID3)
                                .Cells(K, 42).SetValue(_salaryRecordsBackup(t).NABFID4)
                                .Cells(K, 43).SetValue(_salaryRecordsBackup(t).NABFIT1)
                                .Cells(K, 44).SetValue(_salaryRecordsBackup(t).NABFIT2)
                                .Cells(K, 45).SetValue(_salaryRecordsBackup(t).NABFIT3)
                                .Cells(K, 46).SetValue(_salaryRecordsBackup(t).NABFIT4)
                                .Cells(K, 47).SetValue(_salaryRecordsBackup(t).NABFIT5)
                                .Cells(K, 48).SetValue(_salaryRecordsBackup(t).NABFIT6)
                                .Cells(K, 49).SetValue(_salaryRecordsBackup(t).NABFIT7)
                                .Cells(K, 50).SetValue(_salaryRecordsBackup(t).Cst_SecT)
                                .Cells(K, 51).SetValue(_salaryRecordsBackup(t).TotIncmUndChapVIA)
                                .Cells(K, 52).SetValue(_salaryRecordsBackup(t).ICCPnsRlf)
                                .Cells(K, 53).SetValue(_salaryRecordsBackup(t).Cst_DiffAmt)
                                .Cells(K, 54).SetValue(_salaryRecordsBackup(t).Cst_DefaultAmt)
                                .Cells(K, 55).SetValue(_salaryRecordsBackup(t).TotAmtTaxPayable)
                                .Cells(K, 56).SetValue(_salaryRecordsBackup(t).Cst_IT6Amt)
                                .Cells(K, 57).SetValue(_salaryRecordsBackup(t).IntInterestPerLitigation)
                                .Cells(K, 58).SetValue(_salaryRecordsBackup(t).BalanceTaxPayable)
                            End If

                            ' PAN and the raw second-house value go to columns 80 and 81 for every
                            ' record, whatever the year within this range.
                            .Cells(K, 80).SetValue(_salaryRecordsBackup(t).sPAN)
                            .Cells(K, 81).SetValue(_salaryRecordsBackup(t).Is_SecondHouseProp)
                            ' There is no Else here, so the marker text in column 61 and the red
                            ' font on column 2 are only written for flagged records. Cells of
                            ' unflagged records keep whatever they held before.
                            If Val(_salaryRecordsBackup(t).Is_SecondHouseProp) > 1 Then
                                .Cells(K, 61).SetValue(StringDecoder.ReadString(21832))
                                .Cells(K, 2).Font.Color = Color.Red
                            End If
                            ' Next record goes to the next row.
                            K = K + 1
                        Next t

                    End With
                Else

                    ' Oldest layout, for years before 2013. The PAN and the second-house value are
                    ' in columns 49 and 50, and the marker is in column 29.
                    With AppStartup.ArchiveSheet
                        ' Same record walk as the other layouts, starting at row 2.
                        For t = 1 To _roundedAmount
                            .Cells(K, 0).SetValue(_salaryRecordsBackup(t).Cst_IT1)
                            .Cells(K, 1).SetValue(_salaryRecordsBackup(t).Cst_IT2)
                            .Cells(K, 2).SetValue(_salaryRecordsBackup(t).Cst_IT3)
                            .Cells(K, 3).SetValue(_salaryRecordsBackup(t).Cst_IT4)
                            .Cells(K, 4).SetValue(_salaryRecordsBackup(t).Cst_IT5)
                            .Cells(K, 5).SetValue(_salaryRecordsBackup(t).Cst_IT6)
                            .Cells(K, 6).SetValue(_salaryRecordsBackup(t).Cst_QuaterIncome1)
                            .Cells(K, 7).SetValue(Val(_salaryRecordsBackup(t).NetAmtSac))
                            .Cells(K, 8).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DDB))
                            .Cells(K, 9).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80D))
                            ' Column 10 is the sum of Cst_Sec80DDB and Cst_Sec80D. Column 11 is
                            ' then derived from it.
                            .Cells(K, 10).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DDB) + Val(_salaryRecordsBackup(t).Cst_Sec80D))
                            ' Column 11 is NetAmtSac minus column 10, read back through the cell's
                            ' DisplayText. It relies on the cell showing a plain number that Val
                            ' can parse. Val stops at the first character it cannot read, such as
                            ' a thousands separator. For example, NetAmtSac 5000 with deductions
                            ' 300 and 200 gives 500 in column 10 and 4500 here.
                            .Cells(K, 11).SetValue(Val(_salaryRecordsBackup(t).NetAmtSac) - Val(.Cells(K, 10).DisplayText))
                            .Cells(K, 12).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80U))
                            .Cells(K, 13).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DA))
                            ' amt adds Cst_Sec80U to the displayed value of column 11 that was
                            ' just written.
                            amt = Val(.Cells(K, 11).DisplayText) + Val(_salaryRecordsBackup(t).Cst_Sec80U)
                            .Cells(K, 14).SetValue(Val(amt))
                            .Cells(K, 14).SetValue(Val(_salaryRecordsBackup(t).Sec80GGA))
                            .Cells(K, 15).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCC))
                            .Cells(K, 16).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCD1B))
                            .Cells(K, 17).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80CCD2))
                            .Cells(K, 18).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec16b))
                            .Cells(K, 19).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec16c))
                            .Cells(K, 20).SetValue(Val(_salaryRecordsBackup(t).Cst_AmtTaxPay))
                            .Cells(K, 21).SetValue(Val(_salaryRecordsBackup(t).IntCh))
                            .Cells(K, 22).SetValue(Val(_salaryRecordsBackup(t).OthInt))
                            .Cells(K, 23).SetValue(Val(_salaryRecordsBackup(t).Cst_FeesSec))
                            .Cells(K, 24).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80EEB))
                            .Cells(K, 25).SetValue(Val(_salaryRecordsBackup(t).Cst_SecOthDed))
                            .Cells(K, 26).SetValue(Val(_salaryRecordsBackup(t).Cst_Sec80DA))
                            ' PAN and the raw second-house value are written for every record in
                            ' this layout.
                            .Cells(K, 49).SetValue(_salaryRecordsBackup(t).sPAN)
                            .Cells(K, 50).SetValue(_salaryRecordsBackup(t).Is_SecondHouseProp)

                            ' Flagged records get the marker text in red in column 29, and
                            ' unflagged records get an empty string there. The red font set for an
                            ' earlier flagged row is not reset by the Else path.
                            If Val(_salaryRecordsBackup(t).Is_SecondHouseProp) > 1 Then
                                .Cells(K, 29).SetValue(StringDecoder.ReadString(21832))
                                .Cells(K, 29).Font.Color = Color.Red
                            Else
                                .Cells(K, 29).SetValue("")
                            End If
                            ' Next record goes to the next row.
                            K = K + 1
                        Next t
                    End With
                End If
                Finally
                ' Resumes the control's updating once all writes are done or one has failed. The
                ' outer Catch then handles any exception.
                .EndUpdate()
                End Try

            End With

        Catch ex As Exception
            ' Only the message text is shown. There is no rethrow, so the method returns normally
            ' even when the sheet is partly filled.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

#End Region

End Class
