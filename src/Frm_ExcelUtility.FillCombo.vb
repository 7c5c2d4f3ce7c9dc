' Fills the cboChallan combo box with the distinct display texts of one worksheet column and
' returns that same control. AppStartup.DownloadUrl decides which sheets of
' AppStartup.SourceWorkbook become AppStartup.SummarySheet and, under one URL value,
' AppStartup.ArchiveSheet. colname then decides which sheet and column are read and which fixed
' item heads the list. These sheets are written back into the shared AppStartup fields, so other
' code that reads them sees whatever the latest call picked.
Imports DevExpress.Office
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System.Drawing.Printing
Imports Brasatia.DownloadEXT

Imports Activation
Imports CptBAL = RegistrationCommn.CptBAL
Imports DevExpress.XtraEditors
Imports DevExpress.Compression
Imports System.Data.OleDb
Imports System.Web.Services
Imports DevExpress.Data.Filtering
Imports MySql.Data.MySqlClient
Imports DevExpress.Utils

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Funaction"
    ''' <summary>
    ''' Each branch reads rows from a fixed start index up to the last row of a sheet's data range
    ''' and collects each cell's DisplayText. It removes duplicates and appends the values after one
    ''' fixed leading item. For example, if BottomRowIndex is 6 and rows 2 to 6 hold A, B, A, C, B,
    ''' the items become the leading item, then A, B, C.
    ''' </summary>
    Function FillCombo(colname As String) As ComboBox
        Dim list1 As New List(Of String)
        Dim Counter As Double
        Dim Counter1 As Double
        Dim rowSevere As Double = 0.0
        Dim rowSevere_sheet2 As Double = 0.0

        ' Only the summary sheet's row bound is set here, so rowSevere_sheet2 stays 0. Under this
        ' URL the archive-sheet branches below add only their leading item.
        If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
            Dim worksheet1 As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
            Dim range1 As DevExpress.Spreadsheet.Range = AppStartup.SummarySheet.GetDataRange
            rowSevere = 0.0
            rowSevere = range1.BottomRowIndex


        ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
            Dim worksheet As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
            ' The same colname values are tested again in the combo branches below. These tests
            ' pick the archive sheet those branches read, so both sets of tests must stay in step.
            If colname = StringDecoder.ReadString(49507) Then
                AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630))
            ElseIf colname = StringDecoder.ReadString(49528) Then
                AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663))
            Else
                AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700))
            End If
            Dim range1 As DevExpress.Spreadsheet.Range = AppStartup.SummarySheet.GetDataRange
            rowSevere = 0.0
            rowSevere = range1.BottomRowIndex

            Dim range12 As DevExpress.Spreadsheet.Range = AppStartup.ArchiveSheet.GetDataRange
            rowSevere_sheet2 = 0.0
            ' BottomRowIndex is zero-based, the index of the last used row, which is why the loops
            ' include it with <=.
            rowSevere_sheet2 = range12.BottomRowIndex


        Else
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
            Dim worksheet As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
            Dim range1 As DevExpress.Spreadsheet.Range = AppStartup.SummarySheet.GetDataRange
            rowSevere = 0.0
            rowSevere = range1.BottomRowIndex

        End If
        ' Clearing first leaves the box holding only this call's items. The returned value is the
        ' form's own cboChallan instance.
        cboChallan.Items.Clear()
        If colname = StringDecoder.ReadString(49549) Then
            Dim s As Integer = cboChallan.Items.Add(StringDecoder.ReadString(32676))
            list1.Clear()
            ' Row index 2 is the third sheet row, so the two top rows are skipped. Column index 4
            ' is the fifth column, E.
            Counter = 2
            While Counter <= rowSevere

                list1.Add(AppStartup.SummarySheet.Cells(Counter, 4).DisplayText)
                Counter = Counter + 1
            End While
            ' Distinct keeps the first occurrence of each text in row order. Blank cells give an
            ' empty string, which appears once as an item.
            list1 = list1.Distinct.ToList
            Counter1 = 0
            While Counter1 <= list1.Count - 1

                Dim s1 As Integer = cboChallan.Items.Add(list1(Counter1))
                Counter1 = Counter1 + 1
            End While
        ElseIf colname = StringDecoder.ReadString(49507) Or colname = StringDecoder.ReadString(49574) Then
            cboChallan.Items.Add(StringDecoder.ReadString(48655))
            list1.Clear()
            Counter = 2
            While Counter <= rowSevere_sheet2

                ' Reads column index 3, D, of the archive sheet. Its bound is nonzero only when
                ' the middle URL branch ran.
                list1.Add(AppStartup.ArchiveSheet.Cells(Counter, 3).DisplayText)
                Counter = Counter + 1
            End While
            list1 = list1.Distinct.ToList
            Counter1 = 0

            While Counter1 <= list1.Count - 1

                Dim s1 As Integer = cboChallan.Items.Add(list1(Counter1))
                Counter1 = Counter1 + 1
            End While
        ElseIf colname = StringDecoder.ReadString(49528) Then
            Dim s As Integer = cboChallan.Items.Add(StringDecoder.ReadString(48655))
            list1.Clear()
            Counter = 2
            While Counter <= rowSevere_sheet2

                ' Reads column index 2, C, of the archive sheet. It uses the same bound rule as
                ' the branch above.
                list1.Add(AppStartup.ArchiveSheet.Cells(Counter, 2).DisplayText)
                Counter = Counter + 1
            End While
            list1 = list1.Distinct.ToList
            Counter1 = 0
            While Counter1 <= list1.Count - 1
                cboChallan.Items.Add(list1(Counter1))
                Counter1 = Counter1 + 1
            End While
        Else
            ' The row bound comes from the summary sheet's data range, whose cells are read below.
            ' Reading starts at row index 3, the fourth row.
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
            Dim range1 As DevExpress.Spreadsheet.Range = AppStartup.SummarySheet.GetDataRange
            rowSevere = 0.0
            rowSevere = range1.BottomRowIndex
            Dim s As Integer = cboChallan.Items.Add(StringDecoder.ReadString(32821))
            list1.Clear()
            Counter = 3
            ' The column read depends on the URL again: index 19 (T), 11 (L) or 18 (S) of the
            ' summary sheet.
            While Counter <= rowSevere
                If AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
                    list1.Add(AppStartup.SummarySheet.Cells(Counter, 19).DisplayText)
                ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
                    list1.Add(AppStartup.SummarySheet.Cells(Counter, 11).DisplayText)
                Else
                    list1.Add(AppStartup.SummarySheet.Cells(Counter, 18).DisplayText)
                End If

                Counter = Counter + 1
            End While
            list1 = list1.Distinct.ToList
            Counter1 = 0
            While Counter1 <= list1.Count - 1
                Dim s1 As Integer = cboChallan.Items.Add(list1(Counter1))
                Counter1 = Counter1 + 1
            End While

        End If

        Return cboChallan

    End Function
#End Region

End Class
