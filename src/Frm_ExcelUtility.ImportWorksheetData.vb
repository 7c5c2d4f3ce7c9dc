' Builds an in-memory table of deduction detail rows from the spreadsheet control's report
' worksheet and tags every row with one item type. The item type comes from a second worksheet
' before the rows are read. Each report row is copied column by column into a new row of
' _dataTable until the first row whose column 0 is blank. LookupCategory and LookupCategoryValue
' check whether a number appears among the distinct Tno values of _sourceTable under the form's
' filter. ImportWorksheetData calls LookupCategory to fill PodRefNumber when VersionText is below
' 2010 and the source cell is blank.
Imports System.Data.SqlClient
Imports BrasatiaDownload
Imports BrasatiaPostActivity
Imports DevExpress.Office.Model
Imports DevExpress.XtraSpreadsheet.Commands
Imports RegistrationCommn
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Services.Implementation
Imports DevExpress.Spreadsheet
Imports System.Text
Imports Activation
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads every report row into _dataTable. It also leaves RowCount equal to the number of rows
    ''' added.
    ''' </summary>
    Private Sub ImportWorksheetData()

        Dim Query As New System.Text.StringBuilder

        ' Runs before any row is created from _dataTable in the loop below.
        InitializeTable()

        Dim p_Iterator As Double = 2
        ' These are class-level counters, reset on each import so that repeated imports do not
        ' accumulate.
        RunningTotal = 0
        RowCount = 0

        AppStartup.SourceWorkbook = Me.SpreadsheetControl1.Document
        AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(ConstSheetNO2)
        ' Only the data range's BottomRowIndex is used, as the last row index the loop may visit.
        Dim dr As Range = AppStartup.ReportSheet.GetDataRange

        AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(ConstSheetNO110)

        Dim bottomrowindex As Integer
        Dim tempDR As DataRow

        ' A non-blank cell at row 15, column 11 of the data sheet sets ItemType directly.
        ' Otherwise ItemType is derived from the text at row 16, column 2.
        If Trim(AppStartup.DataSheet.Cells(15, 11).DisplayText) <> "" Then
            ItemType = AppStartup.DataSheet.Cells(15, 11).DisplayText
        Else
            Dim strHoAComp As String

            strHoAComp = Trim(UCase(AppStartup.DataSheet.Cells(16, 2).DisplayText))
            ' The text is trimmed and upper-cased before matching. Any listed component gives
            ' ConstConsolidateComp, and every other value, including blank, gives
            ' ConstEstimateComp.
            Select Case strHoAComp
                Case ConstCompProvision, ConstCompProvNR, ConstCompProvRent, ConstCompInterest, ReversalComp, ConstCompRent, ConstCompCorrectionBooking, ConstCompOthers
                    ItemType = ConstConsolidateComp
                Case Else
                    ItemType = ConstEstimateComp
            End Select
        End If

        ' BeginUpdate is called outside the Try block, so the Finally block's EndUpdate is always
        ' paired with it once the loop starts.
        AppStartup.SourceWorkbook.BeginUpdate()
        bottomrowindex = dr.BottomRowIndex
        Try
            AppStartup.WriteLog("Insertion of data in temp table is started.", "Info", "ImportWorksheetData")

            ' Cell indices are zero-based, so the loop starts at the fourth sheet row. With a
            ' BottomRowIndex of 10, at most rows 3 to 10 are read, which is eight rows.
            For p_Iterator = 3 To bottomrowindex
                ' Both checks end the import at the first row whose column 0 is blank. Any rows
                ' below that row are ignored even if they hold data.
                If ((Trim(AppStartup.ReportSheet.Cells(p_Iterator, 0).DisplayText.ToString) = "") And (Trim(AppStartup.ReportSheet.Cells(p_Iterator, 1).DisplayText.ToString) = "")) Then
                    Exit For
                End If
                If Trim(AppStartup.ReportSheet.Cells(p_Iterator, 0).DisplayText.ToString) = "" Then
                    Exit For
                End If

                ' Payment type is present in column 29
                Dim l_PaymentType As String
                l_PaymentType = AppStartup.ReportSheet.Cells(p_Iterator, 29).DisplayText.ToString()

                tempDR = _dataTable.NewRow
                ' Val turns the displayed text into a number; text with no leading digits gives 0.
                tempDR("Tno") = Val(AppStartup.ReportSheet.Cells(p_Iterator, 0).DisplayText)
                tempDR("CommentsBySO") = ItemType
                tempDR("VendorName") = AppStartup.ReportSheet.Cells(p_Iterator, 1).DisplayText
                tempDR("Reason") = AppStartup.ReportSheet.Cells(p_Iterator, 2).DisplayText
                tempDR("DeducteeResidentialStatus") = AppStartup.ReportSheet.Cells(p_Iterator, 3).DisplayText
                tempDR("CurrentMonthAmpunt") = AppStartup.ReportSheet.Cells(p_Iterator, 4).DisplayText
                tempDR("CurrentMonthBasicAmount") = AppStartup.ReportSheet.Cells(p_Iterator, 5).DisplayText
                tempDR("ApproxTdsAmtonCurrentMonth") = AppStartup.ReportSheet.Cells(p_Iterator, 6).DisplayText
                tempDR("AmtonCurrentMonthTobePaid") = AppStartup.ReportSheet.Cells(p_Iterator, 7).DisplayText
                tempDR("AmtFollowingMonthTobePaid") = AppStartup.ReportSheet.Cells(p_Iterator, 8).DisplayText
                tempDR("TDSPayableChargeableCurrentMonth") = AppStartup.ReportSheet.Cells(p_Iterator, 9).DisplayText
                tempDR("TDSPayableChargeableNextMonth") = AppStartup.ReportSheet.Cells(p_Iterator, 10).DisplayText
                tempDR("SectionUnderWhichDeduction") = AppStartup.ReportSheet.Cells(p_Iterator, 11).DisplayText
                tempDR("CircleName") = AppStartup.ReportSheet.Cells(p_Iterator, 12).DisplayText
                ' A Nothing display text becomes an empty string, so text columns get "" and the
                ' Val conversions below get 0.
                tempDR("FECName") = If(AppStartup.ReportSheet.Cells(p_Iterator, 13).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 13).DisplayText)
                tempDR("CostCenter") = If(AppStartup.ReportSheet.Cells(p_Iterator, 14).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 14).DisplayText)
                tempDR("InternalOrder") = If(AppStartup.ReportSheet.Cells(p_Iterator, 15).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 15).DisplayText)
                tempDR("Month") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 16).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 16).DisplayText))
                tempDR("PONumber") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 17).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 17).DisplayText))
                tempDR("MaterialCode") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 18).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 18).DisplayText))
                tempDR("ServiceNumber") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 19).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 19).DisplayText))
                tempDR("CurrentCumulativeAmountforPanAdhar") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 20).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 20).DisplayText))

                tempDR("TANNofromTracesreportforPanAdhar") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 21).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 21).DisplayText))
                tempDR("TanLinkedPanadharFromTRACESforPanAdhar") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 22).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 22).DisplayText))
                tempDR("IrrelevantPANcardorPANnumberDataforPanAdhar ") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 23).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 23).DisplayText))
                tempDR("DuplicateorRepetitionserviceproviderPanadharfiledCount") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 24).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 24).DisplayText))
                tempDR("PANcardorPANnumberofededucteeforwhichAadharnotappeared") = Val(If(AppStartup.ReportSheet.Cells(p_Iterator, 25).DisplayText Is Nothing, "", AppStartup.ReportSheet.Cells(p_Iterator, 25).DisplayText))
                tempDR("DelayedPaymentProperCode") = AppStartup.ReportSheet.Cells(p_Iterator, 26).DisplayText
                tempDR("FullorPartpaymentonCause") = AppStartup.ReportSheet.Cells(p_Iterator, 27).DisplayText
                ' CDbl throws if VersionText is not numeric; the Catch block then reports the
                ' current row index. When the version is below 2010 and column 29 has text,
                ' PodRefNumber is not assigned here.
                If CDbl(AppStartup.VersionText) >= 2010 Then
                    tempDR("PodRefNumber") = AppStartup.ReportSheet.Cells(p_Iterator, 29).DisplayText.Trim.ToUpper
                ElseIf AppStartup.ReportSheet.Cells(p_Iterator, 29).DisplayText.Trim.ToUpper = "" Then
                    ' For a blank column 29, PodRefNumber is "y" when this row's Tno is among the
                    ' filtered source Tno values, and "" otherwise.
                    tempDR("PodRefNumber") = LookupCategory(CInt(Val(AppStartup.ReportSheet.Cells(p_Iterator, 0).DisplayText)))
                End If

                tempDR("PodRefDocument") = Val(AppStartup.ReportSheet.Cells(p_Iterator, 49).DisplayText)
                tempDR("ConcatenationOfTwoColumnsPanadher") = Val(AppStartup.ReportSheet.Cells(p_Iterator, 46).DisplayText)
                tempDR("FullorPartpaymentonColumnCause") = AppStartup.ReportSheet.Cells(p_Iterator, 47).DisplayText
                ' The column 46 amount is raised to MinimumAmount when it falls below it. With a
                ' minimum of 500, a cell showing 150 is stored as 500.
                If Val(AppStartup.ReportSheet.Cells(p_Iterator, 46).DisplayText) < MinimumAmount Then
                    tempDR("ConcatenationOfTwoColumnsPanadher") = MinimumAmount
                End If
                _dataTable.Rows.Add(tempDR)
                RowCount += 1
            Next

            ' AcceptChanges marks the added rows as unchanged.
            If bottomrowindex > 0 Then
                _dataTable.AcceptChanges()
            End If

            AppStartup.WriteLog("Inserting query is executed in temp tds detail table.", "Info", "ImportWorksheetData")
        Catch ex As Exception
            Dim msgResult As MsgBoxResult
            MsgBox("Error in extraction. Row = " & p_Iterator)
            msgResult = MsgBox(ex.Message.ToString)
            AppStartup.CloseWaitMessage()
        Finally
            AppStartup.SourceWorkbook.EndUpdate()
        End Try


    End Sub

    ''' <summary>
    ''' Returns "y" when tno is among the distinct Tno values of _sourceTable that pass
    ''' FrmTdsDatabasefilterQuery, and "" otherwise.
    ''' </summary>
    Private Function LookupCategory(tno As Integer) As String

        Dim dr As DataRow
        Dim dc As DataView
        Dim dt As DataTable

        dc = New DataView(_sourceTable)
        ' The filter text is used as it stands; the concatenation with empty strings does not
        ' change it.
        dc.RowFilter = "" & FrmTdsDatabasefilterQuery & ""
        dc.Sort = "tno desc"

        ' ToTable with True keeps one row per distinct Tno, so duplicates in _sourceTable are
        ' checked once.
        dt = dc.ToTable(True, "Tno")

        Dim cmvalue As String = ""
        For Each dr In dt.Rows
            ' The loop does not stop at a match, so the sort order does not change the result.
            If dr("Tno") = tno Then
                cmvalue = "y"
            End If
        Next

        Return cmvalue

    End Function
    ''' <summary>
    ''' Performs the same filtered, distinct Tno check as LookupCategory and likewise returns "y" or
    ''' "".
    ''' </summary>
    Private Function LookupCategoryValue(tno As Integer) As String
        Dim dr As DataRow
        Dim dc As DataView
        Dim dt As DataTable

        dc = New DataView(_sourceTable)
        dc.RowFilter = "" & FrmTdsDatabasefilterQuery & ""
        dc.Sort = "tno desc"

        dt = dc.ToTable(True, "Tno")

        Dim nmvalue As String = ""
        For Each dr In dt.Rows
            If dr("Tno") = tno Then
                nmvalue = "y"
            End If
        Next


        Return nmvalue

    End Function

End Class
