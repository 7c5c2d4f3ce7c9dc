' Sets up the form's layout when it loads, runs the startup import steps, and checks cells on
' three worksheets, painting bad ones red. The amount checks share one pattern: a matching
' ifValueIsZero helper first writes "0" into a blank cell, the shared _cellText field then takes
' the cell's text, and text that is not a number or is negative gets a red fill. DeducteeFilter
' and ClearDeducteeFilter switch worksheets and turn header-row AutoFilters on or off, choosing
' ranges by the value of DownloadUrl. SummarySheet, ReportSheet and ArchiveSheet are form fields
' that these methods read, so they must already point at worksheets.
Imports DevExpress.Spreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        WriteLog(StringDecoder.ReadString(14116), Me.Name, StringDecoder.ReadString(51347))

        GroupBox4.Visible = False
        Label6.Text = ""
        Me.Text = ""
        Me.WindowState = FormWindowState.Maximized
        Me.KeyPreview = True
        pnlErrorList.Visible = False

        ' The panel follows the form's current size and leaves 60 pixels of height free at the
        ' bottom.
        Panel1.Width = Me.Width
        Panel1.Height = Me.Height - 60

        groupBox2.Height = 80
        LVErrorList.Width = groupBox2.Width - 20
        pnlErrorList.Width = groupBox2.Width - 20
        LblClose.Left = LVErrorList.Left + 1310

        ' The timer ticks every 100 ms from load onward. Import switches it off again as its first
        ' step.
        Timer1.Interval = 100
        Timer1.Enabled = True

        btnImportTemplate.Visible = False
        btnExportTemplate.Visible = False
        DeleteAllWithinchallanMainMenu.Visible = False
        AddMultipleRowMainMenu.Visible = False
        Label7.Visible = True
        Label15.Visible = False
        Label10.Visible = False
        Label11.Visible = False
        Label12.Visible = False
        Label13.Visible = False
        Label14.Visible = False
        Label19.Visible = False
        Label20.Visible = False

        ' Moves GroupBox3 right by groupBox1.Left plus 100. For example, with groupBox1.Left 12
        ' and GroupBox3.Left 300, the result is 412.
        GroupBox3.Left = (groupBox1.Left + GroupBox3.Left) + 100
        Me.BringToFront()       'this will bring form to front


    End Sub

    Public Sub Import()
        ' Turning the timer off first keeps a later tick from starting this sequence again while
        ' it runs.
        Timer1.Enabled = False
        _isExcelLoaded = False
        _isBusy = False
        ' The startup sequence, with its wait message, runs only when AppStartup.ErrorText is not
        ' empty.
        If AppStartup.ErrorText <> "" Then
            ShowWaitMessage("")
            RunStartupSequence()
        End If

        If _isExcelLoaded = False Then
            Excel_Load()
        End If

        ' The wait message is closed on both paths, even when it was never shown.
        CloseWaitMessage()
        WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(51390), StringDecoder.ReadString(30708))
        StartUpdateDownload()
        WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(51390), StringDecoder.ReadString(30708))

    End Sub

    Public Sub ifValueIsZero(ByVal r As Double, c As Double)
        ' Errors while reading or writing the cell are suppressed, so this helper never throws to
        ' the caller.
        On Error Resume Next

        If Len(SummarySheet.Cells(r, c).Value.ToString) = 0 Then
            SummarySheet.Cells(r, c).Value = "0"
        End If
    End Sub

    Public Sub ifValueIsZeroChallan(ByVal r As Double, c As Double)
        On Error Resume Next
        ' Unlike the other two helpers, this one also rewrites cells whose text Val reads as zero.
        ' For example, "abc" gives 0 and becomes "0", while "12abc" gives 12 and is left alone.
        If Len(ReportSheet.Cells(r, c).Value.ToString) = 0 Or Val(ReportSheet.Cells(r, c).Value.ToString) = 0 Then
            ReportSheet.Cells(r, c).Value = "0"
        End If
    End Sub

    Public Sub ifValueIsZeroSalary(ByVal r As Double, c As Double)
        On Error Resume Next

        If Len(ArchiveSheet.Cells(r, c).Value.ToString) = 0 Then
            ArchiveSheet.Cells(r, c).Value = "0"
        End If
    End Sub

    Public Sub CheckAmountChallan(ByVal r As Double, c As Double)
        ifValueIsZeroChallan(r, c)
        ' The text is taken after the zero-fill, so a blank cell normally arrives here as "0" and
        ' passes.
        _cellText = TextHelper.ToText(ReportSheet.Cells(r, c).DisplayText)
        If Len(_cellText) > 0 Then
            ' Text that is not a number, such as "12abc", turns the cell red. Otherwise Val reads
            ' the number, and "-50" turns the cell red.
            If Not IsNumeric(_cellText) Then
                ReportSheet.Cells(r, c).FillColor = Color.Red
            Else
                _cellText = Val(_cellText)
                If Val(_cellText) < 0 Then
                    ReportSheet.Cells(r, c).FillColor = Color.Red
                End If
            End If
        Else
            ' This branch is reached only when the display text is still empty after the
            ' zero-fill.
            ReportSheet.Cells(r, c).FillColor = Color.Red
        End If

    End Sub

    Public Sub CheckAmount(ByVal r As Double, c As Double)
        ifValueIsZero(r, c)
        _cellText = SummarySheet.Cells(r, c).DisplayText
        If Len(_cellText) > 0 Then
            If Not IsNumeric(_cellText) Then
                SummarySheet.Cells(r, c).FillColor = Color.Red
            Else
                _cellText = Val(_cellText)
                If Val(_cellText) < 0 Then
                    SummarySheet.Cells(r, c).FillColor = Color.Red
                End If
            End If
        Else
            SummarySheet.Cells(r, c).FillColor = Color.Red
        End If

    End Sub


    Public Sub CheckAmountSalary(ByVal r As Double, c As Double)
        ifValueIsZeroSalary(r, c)
        _cellText = TextHelper.ToText(ArchiveSheet.Cells(r, c).DisplayText)
        If Len(_cellText) > 0 Then
            If Not IsNumeric(_cellText) Then
                ArchiveSheet.Cells(r, c).FillColor = Color.Red
            Else
                _cellText = Val(_cellText)
                If Val(_cellText) < 0 Then
                    ArchiveSheet.Cells(r, c).FillColor = Color.Red
                End If
            End If
        Else
            ArchiveSheet.Cells(r, c).FillColor = Color.Red
        End If

    End Sub

    Public Sub CheckRateAmount(ByVal r As Double, c As Double)
        _cellText = TextHelper.ToText(SummarySheet.Cells(r, c).Value)
        ' Rows whose first column, uppercased, matches the decoded string get a rate check in
        ' place of the amount check. When Val(VersionText) is 2013 or more, any value above 1 is
        ' flagged. For example, "1.5" is flagged and "0.5" is not. No zero-fill happens here, and
        ' an empty cell is never flagged.
        If UCase(TextHelper.ToText(SummarySheet.Cells(r, 0).Value)) = StringDecoder.ReadString(51427) Then
            If Val(VersionText) >= 2013 Then
                If Val(_cellText) > 1 Then
                    SummarySheet.Cells(r, c).FillColor = Color.Red
                End If
            End If
        ElseIf Len(_cellText) > 0 Then
            If Not IsNumeric(_cellText) Then
                SummarySheet.Cells(r, c).FillColor = Color.Red
            Else
                _cellText = Val(_cellText)
                If Val(_cellText) < 0 Then
                    SummarySheet.Cells(r, c).FillColor = Color.Red
                End If
            End If
        End If
    End Sub

    Private Sub MarkAmountMismatch(ByVal r As Double, c As Double)
        On Error Resume Next
        ' The cell is flagged when its parsed amount is larger than the parsed amount in column 5
        ' of the same row.
        If TextHelper.ParseAmount(SummarySheet.Cells(r, c).Value) > TextHelper.ParseAmount(SummarySheet.Cells(r, 5).Value) Then
            SummarySheet.Cells(r, c).FillColor = Color.Red
        End If
    End Sub

    Private Sub FlagZeroAmountRow(ByVal r As Double, c As Double)
        On Error Resume Next
        ' And evaluates both sides. The row is flagged when column 12 holds a positive amount but
        ' this cell parses to zero.
        If TextHelper.ParseAmount(SummarySheet.Cells(r, 12).Value) > 0 And TextHelper.ParseAmount(SummarySheet.Cells(r, c).Value) = 0 Then
            SummarySheet.Cells(r, c).FillColor = Color.Red
            ' Rows are zero-based, so r + 1 is the sheet row number shown in the error list, along
            ' with the cell's A1 reference.
            AddErrorListItem(StringDecoder.ReadString(51440), CInt(r + 1), SummarySheet.Cells(r, c).DisplayText.ToString(), StringDecoder.ReadString(51471), SummarySheet.Cells(r, c).GetReferenceA1().ToString(), StringDecoder.ReadString(21330))
        End If
    End Sub

    Public Sub DeducteeFilter()
        Dim filterDeductee As Range
        Dim filterChallan As Range
        ' DownloadUrl selects how wide the filter ranges on header row 6 are, from AQ for "2018"
        ' down to AH for any other value. Any other value also activates "Annexure-II".
        If DownloadUrl = "2018" Then
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets("Annexure-I")
            End With
            filterDeductee = SummarySheet.Range("A6:AQ6")
            filterChallan = ReportSheet.Range("A6:P6")
        ElseIf DownloadUrl = "2017" Then
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets("Annexure-I")
            End With
            filterDeductee = SummarySheet.Range("A6:AN6")
            filterChallan = ReportSheet.Range("A6:O6")
        ElseIf DownloadUrl = "2016" Then
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets("Annexure-I")
            End With
            filterDeductee = SummarySheet.Range("A6:AK6")
            filterChallan = ReportSheet.Range("A6:O6")
        Else
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets("Annexure-II")
            End With
            filterDeductee = SummarySheet.Range("A6:AH6")
            filterChallan = ReportSheet.Range("A6:O6")
        End If
        ' Both filters are applied to the stored sheet fields, whichever worksheet was made active
        ' above.
        SummarySheet.AutoFilter.Apply(filterDeductee)
        ReportSheet.AutoFilter.Apply(filterChallan)
    End Sub

    Public Sub ClearDeducteeFilter()
        With SpreadsheetControl1.Document
            If DownloadUrl = "2016" Then
                ' SummarySheet is pointed at the "Annexure-I" worksheet before its filter is
                ' disabled.
                SummarySheet = .Worksheets("Annexure-I")
            Else
                SummarySheet = .Worksheets("Annexure-I")
            End If
        End With
        ' BeginUpdate and EndUpdate must stay paired, so the control redraws once after all the
        ' filters are removed.
        SpreadsheetControl1.BeginUpdate()
        SummarySheet.AutoFilter.Disable()
        ReportSheet.AutoFilter.Disable()
        If DownloadUrl = "2018" Then
            ' ArchiveSheet's filter is cleared only when DownloadUrl is "2018".
            ArchiveSheet.AutoFilter.Disable()
        End If
        ' Pending window messages are processed before EndUpdate releases the control's redraw.
        Application.DoEvents()
        SpreadsheetControl1.EndUpdate()

    End Sub


End Class
