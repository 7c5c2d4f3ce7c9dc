' Loads the current workbook into the form and prepares it for editing. Excel_Load first reads a
' small XML file to restore AppStartup.ElapsedSeconds. It then may reload the workbook from
' AppStartup.ActiveFilePath and picks the summary, data and report sheets (plus an archive sheet
' for "File 26Q") by AppStartup.DownloadUrl. It fills labels and the caption from fixed cells and
' applies number formats and alignment inside one batch update, which the IsUpdateLocked checks
' end if it is still open. _isBusy and _batchSize decide whether formatting, list filling and
' sheet protection run, and results are shared through AppStartup fields and _exportFilePath.
Imports System.IO
Imports System.Xml
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Public Sub Excel_Load()


        ' FSO and VDate are created here but not read anywhere in this method.
        Dim FSO As New Scripting.FileSystemObject
        Dim VDate As String = Today().ToShortDateString
        ' Both paths are built from the executable's folder, so the ExcelCDO subfolder must sit
        ' beside the program.
        Dim XMLFILE As String = Application.StartupPath & "\ExcelCDO\STP.xml"
        Dim DestinationFILE As String = Application.StartupPath & "\ExcelCDO\STP2.xml"
        Dim doc As New XmlDocument
        ' With no resolver, the XmlDocument does not fetch external DTDs or entities while
        ' loading.
        doc.XmlResolver = Nothing
        Try
            ' Copying and then deleting acts as a move. A fresh STP.xml is consumed once and
            ' replaces any older STP2.xml. When STP.xml is absent, the STP2.xml left by an earlier
            ' run is read again.
            If IO.File.Exists(XMLFILE) Then
                If IO.File.Exists(DestinationFILE) Then
                    ' File.Copy without overwrite throws if the destination exists, so the old
                    ' copy is removed first.
                    File.Delete(DestinationFILE)
                End If
                File.Copy(XMLFILE, DestinationFILE)
                File.Delete(XMLFILE)
            End If
            If IO.File.Exists(DestinationFILE) Then

                ' Only the copy is ever loaded. STP.xml itself is gone by now if it existed.
                doc.Load(DestinationFILE)
                ' Takes the text of the first S_No element and parses it with the current culture.
                ' If there is no S_No element, the indexer returns Nothing and the
                ' NullReferenceException is swallowed below. The same happens for text that is not
                ' a number, and ElapsedSeconds then keeps its previous value.
                AppStartup.ElapsedSeconds = Double.Parse(doc.GetElementsByTagName("S_No")(0).InnerText)

            End If

        Catch ex As Exception

        End Try
        ' From here on, any exception goes to the Catch at the end. That handler logs it, ends an
        ' open batch update and closes the wait message.
        Try
            If AppStartup.IsStarted = True Then
                ' The data range of the current active sheet is cleared before a new document
                ' replaces it.
                SpreadsheetControl1.ActiveWorksheet.Clear(SpreadsheetControl1.ActiveWorksheet.GetDataRange())
                Dim newDocumentCreated As Boolean = SpreadsheetControl1.CreateNewDocument()
                ' The file is read as a macro-enabled workbook (Xlsm), whatever its extension.
                Dim documentLoaded As Boolean = SpreadsheetControl1.Document.LoadDocument(AppStartup.ActiveFilePath, DevExpress.Spreadsheet.DocumentFormat.Xlsm)
                Dim cellEditorClosed As Boolean = SpreadsheetControl1.CloseCellEditor(DevExpress.XtraSpreadsheet.CellEditorEnterValueMode.Default)
            End If
            ' This assignment runs whether or not the reload above happened. When IsStarted is
            ' False, SourceWorkbook is whatever document the control already holds.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' BeginUpdate is called once here. The matching EndUpdate calls sit inside the
            ' formatting branches below; the later ones, and the one after all branches, run
            ' only while the update is still open, so it is ended once whichever branch runs.
            CType(AppStartup.SourceWorkbook, IBatchUpdateable).BeginUpdate()
            ' The template import/export buttons are hidden and Label7 is shown before any sheet
            ' lookup. A missing sheet in the branches below therefore still leaves them in this
            ' state.
            btnImportTemplate.Visible = False
            btnExportTemplate.Visible = False
            Label7.Visible = True
            AppStartup.WriteLog("", StringDecoder.ReadString(29251), StringDecoder.ReadString(30708))
            ' Four layouts are handled: "File 26Q", "File 24Q", a decoded name, and everything
            ' else. The first three read the sheets "DedRecSumm" and "deductorandfinyear", while
            ' the last reads sheets named by decoded strings.
            If AppStartup.DownloadUrl = "File 26Q" Then

                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("DedRecSumm")
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets("deductorandfinyear")
                ' Cells(row, column) uses zero-based indices, so Cells(2, 1) is B3. For this
                ' layout, row 2 holds the caption name, row 30 the year text and row 31 the flag
                ' later compared with "NO".
                lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString()
                lblFinYear.Text = AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString()
                Label6.Text = AppStartup.DownloadUrl
                Label5.Text = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
                ' An empty name cell marks a workbook with no filled-in header. The caption then
                ' falls back to the fixed title, and the state label and name label are cleared.
                If AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString <> "" Then
                    Text = "Web e TDS " & "- " & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString & "- " & AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString & "- " & AppStartup.DownloadUrl & "- " & AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString & StringDecoder.ReadString(50406)
                    Label3.Text = " ( " & "Bihar" & " )"
                Else
                    Text = "Web e TDS Batch Entry   Version 8.2"
                    Label3.Text = ""
                    lblAssessName.Text = ""
                End If

                AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                ' The row index is the last used row of the summary sheet plus 100. This leaves
                ' room below the data for new entries; for example, data ending at row index 499
                ' gives 599. That number is appended to each decoded column prefix to form the end
                ' of a range.
                Dim lRowIndex As Integer = AppStartup.SummarySheet.GetDataRange().BottomRowIndex + 100
                ' VB "And" evaluates both sides. When busy, columns are formatted only while
                ' lRowIndex is below _batchSize. When not busy, they are always
                ' formatted. The two blocks are identical, so a change to one must be made in
                ' both.
                If _isBusy = True And lRowIndex < _batchSize Then
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50456)).NumberFormat = "#,##0.00"
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50473)).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50490)).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50507)).NumberFormat = "@"
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50543)).NumberFormat = "yyyy-mm-dd"

                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50580) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50598) & lRowIndex).NumberFormat = "@"


                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50607) & lRowIndex + 1).NumberFormat = "0.###"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50598) & lRowIndex).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50607) & lRowIndex + 1).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                    CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
                Else
                    ' When busy and lRowIndex is at or above _batchSize, neither block runs. For
                    ' example, with _batchSize 500 and lRowIndex 599, nothing is formatted here.
                    ' The update then stays open until the IsUpdateLocked check in the archive
                    ' step or the one after all branches.
                    If _isBusy = False Then
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50456)).NumberFormat = "#,##0.00"
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50473)).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50490)).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50507)).NumberFormat = "@"
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50543)).NumberFormat = "yyyy-mm-dd"

                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50580) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50598) & lRowIndex).NumberFormat = "@"


                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50607) & lRowIndex + 1).NumberFormat = "0.###"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50598) & lRowIndex).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50607) & lRowIndex + 1).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                        CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
                    End If

                End If


                ' The archive sheet is formatted only when the row-31 flag reads "NO", compared
                ' after trimming and upper-casing. Any other value skips straight to the common
                ' steps after the branches.
                If AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString.ToUpper.Trim = "NO" Then
                    ' The first four characters of the year cell are compared as a number. A year
                    ' text starting "2019" selects the salary sheet, "2015" the 2013_2017 sheet,
                    ' and "2010" the AnneelII sheet. Text shorter than four characters, or not
                    ' numeric, throws and goes to the outer Catch.
                    If AppStartup.DataSheet.Cells(30, 1).DisplayText.Substring(0, 4) >= 2018 Then
                        AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets("Annex Demand - Salary")
                        ' lRowIndex is recomputed from the archive sheet's own last row, so the
                        ' _batchSize gate here uses a different value from the summary sheet.
                        lRowIndex = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex + 100
                        ' If the summary formatting above already ended the update, the formats on
                        ' this sheet are applied without batching.
                        If _isBusy = True And lRowIndex < _batchSize Then
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "#,##0.00"
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50633) & lRowIndex).NumberFormat = "#,##0.00"
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50642) & lRowIndex).NumberFormat = "#,##0.00"
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50655) & lRowIndex).NumberFormat = "#,##0.00"
                        Else
                            If _isBusy = False Then
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "#,##0.00"
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50633) & lRowIndex).NumberFormat = "#,##0.00"
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50642) & lRowIndex).NumberFormat = "#,##0.00"
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50655) & lRowIndex).NumberFormat = "#,##0.00"
                            End If

                        End If
                        ' EndUpdate runs here whichever formatting branch above was taken, if the
                        ' update is still open.
                        If CType(AppStartup.SourceWorkbook, IBatchUpdateable).IsUpdateLocked Then CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()

                    ElseIf AppStartup.DataSheet.Cells(30, 1).DisplayText.Substring(0, 4) >= 2013 Then
                        ' The 2013–2017 layout formats a different set of column ranges from the
                        ' 2018 sheet. Only the prefix at string 50571 is shared between them.
                        AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets("Annex Demand - Salary_2013_2017")
                        lRowIndex = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex + 100
                        If _isBusy = True And lRowIndex < _batchSize Then
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50668) & lRowIndex).NumberFormat = "#,##0.00"
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "#,##0.00"
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50677) & lRowIndex).NumberFormat = "#,##0.00"
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50690) & lRowIndex).NumberFormat = "#,##0.00"
                        Else
                            If _isBusy = False Then
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50668) & lRowIndex).NumberFormat = "#,##0.00"
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "#,##0.00"
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50677) & lRowIndex).NumberFormat = "#,##0.00"
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50690) & lRowIndex).NumberFormat = "#,##0.00"
                            End If

                        End If
                        If CType(AppStartup.SourceWorkbook, IBatchUpdateable).IsUpdateLocked Then CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()


                    Else
                        ' The oldest layout formats one column as text ("@") instead of a fourth
                        ' numeric column.
                        AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets("AnneelII")
                        lRowIndex = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex + 100
                        If _isBusy = True And lRowIndex < _batchSize Then
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "#,##0.00"
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50633) & lRowIndex).NumberFormat = "#,##0.00"
                            AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50703) & lRowIndex).NumberFormat = "@"
                        Else
                            If _isBusy = False Then
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "#,##0.00"
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50633) & lRowIndex).NumberFormat = "#,##0.00"
                                AppStartup.ArchiveSheet.Range(StringDecoder.ReadString(50703) & lRowIndex).NumberFormat = "@"
                            End If

                        End If
                        If CType(AppStartup.SourceWorkbook, IBatchUpdateable).IsUpdateLocked Then CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()

                    End If
                End If


            ElseIf AppStartup.DownloadUrl = "File 24Q" Then
                ' This log entry repeats the one written before the branch, so a "File 24Q" load
                ' logs it twice.
                AppStartup.WriteLog("", StringDecoder.ReadString(29251), StringDecoder.ReadString(30708))

                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("DedRecSumm")
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets("deductorandfinyear")
                lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString()
                ' In this layout, and in the two branches after it, the year is read from row 29,
                ' not row 30 as in "File 26Q".
                lblFinYear.Text = AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString()
                Label6.Text = AppStartup.DownloadUrl
                ' The QT24 and DNME entries both carry the state text and the name from the data
                ' sheet.
                AppStartup.WriteLog("QT24", "Bihar" & "   " & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString(), StringDecoder.ReadString(50805))
                Label5.Text = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
                If AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString <> "" Then
                    Text = "Web e TDS " & "- " & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString & "- " & AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString & "- " & AppStartup.DownloadUrl & "- " & AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString & StringDecoder.ReadString(50406)
                    Label3.Text = " ( " & "Bihar" & " )"
                Else
                    Text = "Web e TDS Batch Entry   Version 8.2"
                    Label3.Text = ""
                    lblAssessName.Text = ""
                End If
                AppStartup.WriteLog("DNME", "Bihar" & "   " & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString(), StringDecoder.ReadString(50805))
                ' The summary sheet's selection is moved to A3 before formatting.
                AppStartup.SummarySheet.SelectedCell = AppStartup.SummarySheet.Range("A3")
                AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))

                ' The same 100-row margin as in "File 26Q" is applied. The report sheet here
                ' formats a different set of ranges from the 26Q branch.
                Dim lRowIndex As Integer = AppStartup.SummarySheet.GetDataRange().BottomRowIndex + 100
                If _isBusy = True And lRowIndex < _batchSize Then
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50861)).NumberFormat = "#,##0.00"
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50878)).NumberFormat = "yyyy-mm-dd"
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50895)).NumberFormat = "@"
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50912)).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50633) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50929) & lRowIndex).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50938) & lRowIndex).NumberFormat = "@"
                    ' The format code for this column is itself a decoded string rather than a
                    ' literal.
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50947) & lRowIndex + 1).NumberFormat = StringDecoder.ReadString(50956)
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50977) & lRowIndex + 1).NumberFormat = "0.###"

                    CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
                Else
                    If _isBusy = False Then
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50861)).NumberFormat = "#,##0.00"
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50878)).NumberFormat = "yyyy-mm-dd"
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50895)).NumberFormat = "@"
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50912)).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50633) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50929) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50938) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50947) & lRowIndex + 1).NumberFormat = StringDecoder.ReadString(50956)
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50977) & lRowIndex + 1).NumberFormat = "0.###"
                        CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
                    End If

                End If

            ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets("DedRecSumm")
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets("deductorandfinyear")
                lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString()
                lblFinYear.Text = AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString()
                Label6.Text = AppStartup.DownloadUrl
                Label5.Text = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
                If AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString <> "" Then
                    Text = "Web e TDS " & "- " & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString & "- " & AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString & "- " & AppStartup.DownloadUrl & "- " & AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString & StringDecoder.ReadString(50406)
                    Label3.Text = " ( " & "Bihar" & " )"
                Else
                    Text = "Web e TDS Batch Entry   Version 8.2"
                    Label3.Text = ""
                    lblAssessName.Text = ""
                End If
                AppStartup.SummarySheet.SelectedCell = AppStartup.SummarySheet.Range("A3")
                AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
                ' In this branch the two report-sheet formats are applied unconditionally, before
                ' the busy gate. Only the summary-sheet formats depend on _isBusy and _batchSize.
                AppStartup.ReportSheet.Range(StringDecoder.ReadString(50861)).NumberFormat = "#,##0.00"
                AppStartup.ReportSheet.Range(StringDecoder.ReadString(50895)).NumberFormat = "@"

                ' No 100-row margin is added here, so the ranges end at the last used row index
                ' itself.
                Dim lRowIndex As Integer = AppStartup.SummarySheet.GetDataRange().BottomRowIndex
                If _isBusy = True And lRowIndex < _batchSize Then
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50633) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50929) & lRowIndex).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50938) & lRowIndex).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50947) & lRowIndex + 1).NumberFormat = StringDecoder.ReadString(50956)
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50977) & lRowIndex + 1).NumberFormat = "0.###"
                    CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
                Else
                    If _isBusy = False Then
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50633) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50589) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50571) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50929) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50938) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50947) & lRowIndex + 1).NumberFormat = StringDecoder.ReadString(50956)
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50977) & lRowIndex + 1).NumberFormat = "0.###"
                        CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
                    End If

                End If

            Else
                ' Sheet names for this fallback layout come from decoded strings. The sheet named
                ' by string 32446 is also the one activated below when DownloadUrl matches string
                ' 29148.
                AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
                AppStartup.DataSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(32446))
                lblAssessName.Text = AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString()
                lblFinYear.Text = AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString()
                Label6.Text = AppStartup.DownloadUrl
                Label5.Text = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
                If AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString <> "" Then
                    Text = "Web e TDS " & "- " & AppStartup.DataSheet.Cells(2, 1).DisplayText.ToString & "- " & AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString & "- " & AppStartup.DownloadUrl & "- " & AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString & StringDecoder.ReadString(50406)
                    ' Unlike the named layouts, the state label text here comes from a decoded
                    ' string.
                    Label3.Text = StringDecoder.ReadString(50986)
                Else
                    Text = "Web e TDS Batch Entry   Version 8.2"
                    Label3.Text = ""
                    lblAssessName.Text = ""
                End If
                AppStartup.SummarySheet.SelectedCell = AppStartup.SummarySheet.Range("A3")
                AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))

                Dim lRowIndex As Integer = AppStartup.SummarySheet.GetDataRange().BottomRowIndex
                If _isBusy = True And lRowIndex < _batchSize Then
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50861)).NumberFormat = "#,##0.00"
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50895)).NumberFormat = "@"
                    AppStartup.ReportSheet.Range(StringDecoder.ReadString(50878)).NumberFormat = "yyyy-mm-dd"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(51025) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(50938) & lRowIndex).NumberFormat = "#,##0.00"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(51034) & lRowIndex).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(51043) & lRowIndex).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(51052) & lRowIndex).NumberFormat = "@"
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(51061) & lRowIndex).NumberFormat = StringDecoder.ReadString(51070)
                    ' This range has no row suffix, so its extent does not depend on lRowIndex.
                    AppStartup.SummarySheet.Range(StringDecoder.ReadString(51093)).NumberFormat = "0.###"
                    CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
                Else
                    If _isBusy = False Then
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50861)).NumberFormat = "#,##0.00"
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50895)).NumberFormat = "@"
                        AppStartup.ReportSheet.Range(StringDecoder.ReadString(50878)).NumberFormat = "yyyy-mm-dd"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(51025) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(50938) & lRowIndex).NumberFormat = "#,##0.00"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(51034) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(51043) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(51052) & lRowIndex).NumberFormat = "@"
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(51061) & lRowIndex).NumberFormat = StringDecoder.ReadString(51070)
                        AppStartup.SummarySheet.Range(StringDecoder.ReadString(51093)).NumberFormat = "0.###"
                        CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
                    End If

                End If

            End If
            ' Ends the update if no formatting branch above ended it.
            If CType(AppStartup.SourceWorkbook, IBatchUpdateable).IsUpdateLocked Then CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
            ' VersionText holds the first four characters of the year text. For "File 26Q",
            ' Substring throws on text shorter than four characters. Left in the other branch
            ' returns the whole shorter string instead. _exportFilePath is set only for "File
            ' 26Q", from the row-31 cell.
            If AppStartup.DownloadUrl = "File 26Q" Then
                AppStartup.VersionText = AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                _exportFilePath = AppStartup.DataSheet.Cells(31, 1).DisplayText.ToString()
            Else
                AppStartup.VersionText = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(29, 1).DisplayText.ToString(), 4)
            End If

            btn_Save.Enabled = True
            ' All three lists are emptied first, so a repeated load does not append to old
            ' entries.
            cboChallanNo.Items.Clear()
            cboDeductee.Items.Clear()
            cboEmployee.Items.Clear()
            ' A busy session fills the lists only while _batchSize is below 450000.
            ' Otherwise the lists stay empty and no index is selected.
            If _isBusy = True And _batchSize < 450000 Then
                FillDeducteeCombo()
                ' The salary list is filled for "File 26Q" whatever the row-31 flag says. Its
                ' source name is chosen by the same year thresholds (2018, 2013) used for the
                ' archive sheet.
                If AppStartup.DownloadUrl = "File 26Q" Then
                    ' The empty-text check keeps Substring from running on an empty cell. A
                    ' non-empty value shorter than four characters still throws.
                    If AppStartup.DataSheet.Cells(30, 1).DisplayText <> "" Then
                        If AppStartup.DataSheet.Cells(30, 1).DisplayText.Substring(0, 4) >= 2018 Then
                            FillSalaryCombo("LC_NRSalary")
                        ElseIf AppStartup.DataSheet.Cells(30, 1).DisplayText.Substring(0, 4) >= 2013 Then
                            FillSalaryCombo("LC_NRSalary_2013_2017")
                        Else
                            FillSalaryCombo("LC_NRSalary_2004_2012")
                        End If
                        ' SelectedIndex = 0 throws if the list came back empty. The outer
                        ' Catch then logs it and closes the wait message, and protection below
                        ' is skipped.
                        cboEmployee.SelectedIndex = 0
                    End If

                End If

                ' This method adds no items to cboDeductee or cboChallanNo with its own
                ' statements. Index 0 exists only if FillDeducteeCombo has added entries,
                ' otherwise the outer Catch runs.
                cboDeductee.SelectedIndex = 0
                cboChallanNo.SelectedIndex = 0


            ElseIf _isBusy = False Then

                ' The not-busy path performs the same filling and selection as the busy path, with
                ' no _batchSize limit.
                FillDeducteeCombo()

                If AppStartup.DownloadUrl = "File 26Q" Then
                    If AppStartup.DataSheet.Cells(30, 1).DisplayText <> "" Then
                        If AppStartup.DataSheet.Cells(30, 1).DisplayText.Substring(0, 4) >= 2018 Then
                            FillSalaryCombo("LC_NRSalary")
                        ElseIf AppStartup.DataSheet.Cells(30, 1).DisplayText.Substring(0, 4) >= 2013 Then
                            FillSalaryCombo("LC_NRSalary_2013_2017")
                        Else
                            FillSalaryCombo("LC_NRSalary_2004_2012")
                        End If
                        cboEmployee.SelectedIndex = 0
                    End If

                End If

                cboDeductee.SelectedIndex = 0
                cboChallanNo.SelectedIndex = 0
            End If

            ' The sheet left active is the decoded data sheet for the DownloadUrl matched by
            ' string 29148. For every other value it is "deductorandfinyear".
            If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(32446))
            Else
                AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet = AppStartup.SourceWorkbook.Worksheets("deductorandfinyear")
            End If
            ' Protection is applied unless _officeVersionCode is exactly 15. It uses the same busy
            ' and 450000 gate as the list filling.
            If _officeVersionCode <> 15 Then

                ' When busy and _batchSize is 450000 or more, no protection is applied, just as
                ' the lists are left empty above.
                If _isBusy = True And _batchSize < 450000 Then
                    ApplySheetProtectionMode()
                ElseIf _isBusy = False Then
                    ApplySheetProtectionMode()
                End If
            End If
            ' Reached only when nothing above throws. The Catch below also calls it.
            AppStartup.CloseWaitMessage()




        Catch ex As Exception
            ' The log entry gets the exception message and the form's name. No error is shown to
            ' the user from here.
            AppStartup.WriteLog(ex.Message, Me.Name, StringDecoder.ReadString(29251))
            ' The null check covers failures thrown before SourceWorkbook was assigned.
            ' IsUpdateLocked prevents ending an update that a formatting branch already closed.
            If AppStartup.SourceWorkbook IsNot Nothing AndAlso CType(AppStartup.SourceWorkbook, IBatchUpdateable).IsUpdateLocked Then CType(AppStartup.SourceWorkbook, IBatchUpdateable).EndUpdate()
            AppStartup.CloseWaitMessage()
        End Try
    End Sub
End Class
