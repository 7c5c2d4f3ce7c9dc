' Handles the form's deductee search, filter and error-navigation controls. The search handlers
' read the checked radio option and its input box, trim the text where needed, and pass it to
' SearchDeducteebyFilter. The clear controls all route to ClearDeducteeFilter, and a menu item
' routes to DeducteeFilter. Double-clicking a row of LVErrorList takes a sheet name from subitem 1
' and a cell address from subitem 5, activates that worksheet in SpreadsheetControl1, paints the
' cell red on a matching AppStartup sheet and scrolls to it. Leaving the spreadsheet then closes
' the cell editor that this navigation opens with F2.
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans _records from index 0 through Start_Row inclusive and returns ObjectType, converted
    ''' with CDbl, of the first record whose SheetName equals object_name. With no match the
    ''' function's default of 0 is returned. For example, Start_Row 2 checks indices 0, 1 and 2, so
    ''' Start_Row must be below the record count or indexing fails. A non-numeric ObjectType on the
    ''' matching record makes CDbl throw.
    ''' </summary>
    Private Function LookupRate(ByVal object_name As String, ByVal Start_Row As Double) As Double
        For i As Double = 0 To Start_Row
            If _records(CInt(i)).SheetName = object_name Then
                LookupRate = CDbl(_records(CInt(i)).ObjectType)
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' One of three clear controls, with ClearFilterMenuItem and BtnClearSearchEmp, that all reset
    ''' the filter through ClearDeducteeFilter.
    ''' </summary>
    Private Sub OnClearFilterClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClearSearch.Click
        ClearDeducteeFilter()
    End Sub


    Private Sub OnSearchClick(ByVal sender As Object, ByVal e As EventArgs) Handles _
        BtnSearch.Click

        ' Any exception, such as a PAN shorter than five characters, ends the handler and shows
        ' its message.
        Try
            ' The radio buttons are tested in the order name, PAN, challan number, and the first
            ' checked one wins; if none is checked the click does nothing.
            If rdoNameofParty.Checked = True Then
                If cboDeductee.Text = "" Then
                    MsgBox("Kindly Select Deductee Name !!!", MsgBoxStyle.OkOnly)
                    Exit Sub
                Else
                    ' Substring(0, Len(text)) yields the whole text, so the full deductee name is
                    ' searched.
                    SearchDeducteebyFilter(cboDeductee.Text.Substring(0, Len(cboDeductee.Text)), SearchBy.DeducteeName)
                End If
            ElseIf rdoPAN.Checked = True Then
                If txtPAN.Text = "" Then
                    MsgBox("Kindly Enter Deductee PAN !!!", MsgBoxStyle.OkOnly)
                    Exit Sub
                Else
                    ' Only the first five characters, upper-cased, are searched, so an entry of
                    ' abcde1234f searches ABCDE.
                    SearchDeducteebyFilter(txtPAN.Text.ToUpper.Substring(0, 5), SearchBy.Pan)
                End If
            ElseIf rbochallanno.Checked = True Then
                If cboChallanNo.Text = "" Then
                    MsgBox("Kindly Select Challan No !!!", MsgBoxStyle.OkOnly)
                    Exit Sub
                Else
                    ' As with the name, Substring over the full length passes the whole challan
                    ' number unchanged.
                    SearchDeducteebyFilter(cboChallanNo.Text.Substring(0, Len(cboChallanNo.Text)), SearchBy.ChallanNo)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    ''' <summary>
    ''' Checking rdoPAN switches the search mode, so the next search takes the PAN branch and its
    ''' five-character rule.
    ''' </summary>
    Private Sub SelectPanOption(ByVal sender As Object, ByVal e As EventArgs)
        rdoPAN.Checked = True
    End Sub

    Private Sub OnDeducteeSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDeductee.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Same dispatch as OnSearchClick but with no Try, so a failing Substring raises its exception
    ''' to the caller. The name branch takes only the first four characters, so a three-character
    ''' name throws, and it passes the string Party rather than a SearchBy value.
    ''' </summary>
    Private Sub OnFilterSearchClick(ByVal sender As Object, ByVal e As EventArgs)
        If rdoNameofParty.Checked = True Then
            If cboDeductee.Text = "" Then
                MsgBox(StringDecoder.ReadString(32924), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            SearchDeducteebyFilter(cboDeductee.Text.Substring(0, 4), "Party")
        ElseIf rdoPAN.Checked = True Then
            If txtPAN.Text = "" Then
                MsgBox("Kindly Enter Deductee PAN !!!", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' Same five-character, upper-cased PAN prefix as OnSearchClick.
            SearchDeducteebyFilter(txtPAN.Text.ToUpper.Substring(0, 5), SearchBy.Pan)
        ElseIf rbochallanno.Checked = True Then
            If cboChallanNo.Text = "" Then
                MsgBox("Kindly Select Challan No !!!", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            SearchDeducteebyFilter(cboChallanNo.Text.Substring(0, Len(cboChallanNo.Text)), SearchBy.ChallanNo)
        End If
    End Sub

    Private Sub OnSearchDeducteeMenuClick(ByVal sender As Object, ByVal e As EventArgs) Handles SearchDeducteeToolStripMenuItem.Click

    End Sub

    Private Sub OnShowRecentFilesClick(ByVal sender As Object, ByVal e As EventArgs) Handles RecentFilesToolStripMenuItem1.Click

        ' ShowDialog blocks this handler until the recent-files window is closed.
        Dim frm As New RecentFileList
        frm.ShowDialog()

    End Sub

    ''' <summary>
    ''' Expects a focused row with at least six subitems. Subitem 1 must match a sheet name and
    ''' subitem 5 must be a cell address on that sheet. With no focused item, FocusedItem is Nothing
    ''' and the handler throws, as no Try surrounds it.
    ''' </summary>
    Private Sub NavigateToErrorCell(ByVal sender As Object, ByVal e As EventArgs) Handles LVErrorList.DoubleClick

        Dim celladdress As String
        celladdress = ""
        ' Focusing the spreadsheet first makes it the control that receives the keystrokes sent
        ' below.
        Dim strYES As Boolean = SpreadsheetControl1.Focus
        ' The first two sheets depend on AppStartup.DownloadUrl. The quarter-detail sheet is
        ' handled only when DownloadUrl equals rng_AnnexureIIDeducteeDetail. The challan sheet is
        ' handled only when it does not, because its test is the ElseIf of this comparison.
        If AppStartup.DownloadUrl = rng_AnnexureIIDeducteeDetail Then

            If LVErrorList.FocusedItem.SubItems(1).Text = "Qtr. Detail (Sum.VI)" Then

                AppStartup.SourceWorkbook = SpreadsheetControl1.Document
                AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets("Qtr. Detail (Sum.VI)")
                celladdress = LVErrorList.FocusedItem.SubItems(5).Text()
                ' The red highlight goes on the cell at the same address in AppStartup.DataSheet,
                ' selected here and filled two lines down.
                AppStartup.DataSheet.SelectedCell = AppStartup.DataSheet.Range(celladdress)
                AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.SelectedCell = AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Cells(celladdress)
                AppStartup.DataSheet.SelectedCell.FillColor = Color.Red
                ' SendKeys.Send returns without waiting for the keys to be handled. ENTER and then
                ' F2 are therefore processed after this handler finishes, following the reselect
                ' and scroll below.
                System.Windows.Forms.SendKeys.Send("{ENTER}")
                System.Windows.Forms.SendKeys.Send("{F2}")
                ' Reselects the cell on the control's own active worksheet and scrolls it into
                ' view, so the target is visible whichever sheet object was highlighted.
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(celladdress)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ' Each handled branch exits here, so only the first matching sheet name is acted
                ' on.
                Exit Sub

            End If
        ElseIf LVErrorList.FocusedItem.SubItems(1).Text = "Challan Details (Sum.I)" Then

            ' Same steps as the quarter branch, for the sheet named by rng_SumAnnexureIChallan.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets(rng_SumAnnexureIChallan)
            celladdress = LVErrorList.FocusedItem.SubItems(5).Text()
            AppStartup.DataSheet.SelectedCell = AppStartup.DataSheet.Range(celladdress)
            AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.SelectedCell = AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Cells(celladdress)
            AppStartup.DataSheet.SelectedCell.FillColor = Color.Red
            System.Windows.Forms.SendKeys.Send("{ENTER}")
            System.Windows.Forms.SendKeys.Send("{F2}")
            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(celladdress)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            Exit Sub

        End If

        ' Tested regardless of DownloadUrl. The highlight goes on AppStartup.ReportSheet.
        If LVErrorList.FocusedItem.SubItems(1).Text = rng_deducteeinformation Then

            Dim sttstatus As Boolean = SpreadsheetControl1.Focus
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets(rng_deducteeinformation)
            celladdress = LVErrorList.FocusedItem.SubItems(5).Text()
            AppStartup.ReportSheet.SelectedCell = AppStartup.ReportSheet.Range(celladdress)
            AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.SelectedCell = AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Cells(celladdress)
            AppStartup.ReportSheet.SelectedCell.FillColor = Color.Red
            System.Windows.Forms.SendKeys.Send("{ENTER}")
            System.Windows.Forms.SendKeys.Send("{F2}")
            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(celladdress)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            Exit Sub

        End If

        ' This pair repeats the DownloadUrl split. The deductee-detail report is handled only when
        ' DownloadUrl matches, and the tax-deposited sheet only when it does not. Both highlight
        ' on AppStartup.SummarySheet.
        If AppStartup.DownloadUrl = rng_AnnexureIIDeducteeDetail Then
            If LVErrorList.FocusedItem.SubItems(1).Text = rng_DeducteeDetailRpt Then
                Dim sttstatus As Boolean = SpreadsheetControl1.Focus
                celladdress = LVErrorList.FocusedItem.SubItems(5).Text()
                ' Inside the With block, the leading-dot calls act on
                ' SpreadsheetControl1.Document, so the sheet is activated in the displayed
                ' workbook.
                With SpreadsheetControl1.Document
                    .Worksheets.ActiveWorksheet = .Worksheets(rng_DeducteeDetailRpt)
                    AppStartup.SummarySheet.SelectedCell = AppStartup.SummarySheet.Range(celladdress)
                    .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(celladdress)
                    AppStartup.SummarySheet.SelectedCell.FillColor = Color.Red
                    System.Windows.Forms.SendKeys.Send("{ENTER}")
                    System.Windows.Forms.SendKeys.Send("{F2}")
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(celladdress)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                End With
                Exit Sub

            End If
        ElseIf LVErrorList.FocusedItem.SubItems(1).Text = rng_deducteeDtlandTaxDeposited Then

            SpreadsheetControl1.Focus()
            celladdress = LVErrorList.FocusedItem.SubItems(5).Text()
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets(rng_deducteeDtlandTaxDeposited)
                AppStartup.SummarySheet.SelectedCell = AppStartup.SummarySheet.Range(celladdress)
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(celladdress)
                AppStartup.SummarySheet.SelectedCell.FillColor = Color.Red
                System.Windows.Forms.SendKeys.Send("{ENTER}")
                System.Windows.Forms.SendKeys.Send("{F2}")
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(celladdress)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            End With
            Exit Sub

        End If

        ' This branch and the two after it highlight on AppStartup.ArchiveSheet. They set the
        ' active sheet's selection both before and after selecting the ArchiveSheet cell.
        If LVErrorList.FocusedItem.SubItems(1).Text = rng_TDSReconciliation Then
            Dim sttstatus As Boolean = SpreadsheetControl1.Focus
            celladdress = LVErrorList.FocusedItem.SubItems(5).Text()
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets(rng_TDSReconciliation)
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(celladdress)
                AppStartup.ArchiveSheet.SelectedCell = AppStartup.ArchiveSheet.Range(celladdress)
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(celladdress)
                AppStartup.ArchiveSheet.SelectedCell.FillColor = Color.Red
                System.Windows.Forms.SendKeys.Send("{ENTER}")
                System.Windows.Forms.SendKeys.Send("{F2}")
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(celladdress)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            End With
            Exit Sub

        End If

        ' The sheet name is read through StringDecoder and used both for the comparison and to
        ' pick the worksheet.
        If LVErrorList.FocusedItem.SubItems(1).Text = StringDecoder.ReadString(29663) Then
            Dim sttstatus As Boolean = SpreadsheetControl1.Focus
            celladdress = LVErrorList.FocusedItem.SubItems(5).Text()
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets(StringDecoder.ReadString(29663))
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(celladdress)
                AppStartup.ArchiveSheet.SelectedCell = AppStartup.ArchiveSheet.Range(celladdress)
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(celladdress)
                AppStartup.ArchiveSheet.SelectedCell.FillColor = Color.Red
                System.Windows.Forms.SendKeys.Send("{ENTER}")
                System.Windows.Forms.SendKeys.Send("{F2}")
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(celladdress)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            End With
            Exit Sub

        End If

        ' The final branch needs no Exit Sub because the method ends after it. A row whose sheet
        ' name matches none of the branches leaves the spreadsheet focused but otherwise
        ' unchanged.
        If LVErrorList.FocusedItem.SubItems(1).Text = StringDecoder.ReadString(29700) Then
            Dim sttstatus As Boolean = SpreadsheetControl1.Focus
            celladdress = LVErrorList.FocusedItem.SubItems(5).Text()
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets(StringDecoder.ReadString(29700))
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(celladdress)
                AppStartup.ArchiveSheet.SelectedCell = AppStartup.ArchiveSheet.Range(celladdress)
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(celladdress)
                AppStartup.ArchiveSheet.SelectedCell.FillColor = Color.Red
                System.Windows.Forms.SendKeys.Send("{ENTER}")
                System.Windows.Forms.SendKeys.Send("{F2}")
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(celladdress)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            End With

        End If

    End Sub

    Private Sub OnSpreadsheetLeave(ByVal sender As Object, ByVal e As EventArgs) Handles SpreadsheetControl1.Leave
        ' Closes any open cell editor with the Default enter mode whenever focus leaves the
        ' spreadsheet. This covers an edit opened by the F2 sent in NavigateToErrorCell.
        Dim strstatus As Boolean = SpreadsheetControl1.CloseCellEditor(DevExpress.XtraSpreadsheet.CellEditorEnterValueMode.Default)

    End Sub

    Private Sub OnDeducteeFilterClick(ByVal sender As Object, ByVal e As EventArgs) Handles FilterMenuItem1.Click
        ' Applies the deductee filter, which any of the three clear controls undoes through
        ' ClearDeducteeFilter.
        DeducteeFilter()

    End Sub

    Private Sub OnClearDeducteeClick(ByVal sender As Object, ByVal e As EventArgs) Handles ClearFilterMenuItem.Click
        ' Menu counterpart of the clear buttons, with the same ClearDeducteeFilter reset.
        ClearDeducteeFilter()
    End Sub

    Private Sub OnResetFilterClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClearSearchEmp.Click
        ' Same reset as OnClearFilterClick, bound to the BtnClearSearchEmp button.
        ClearDeducteeFilter()
    End Sub
End Class
