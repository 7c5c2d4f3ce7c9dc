' Handles selection changes in the spreadsheet control by refreshing a status cell on the active
' sheet. It dispatches first on AppStartup.DownloadUrl and then on the active worksheet's name.
' Inside a branch it may also require a specific active column, then checks whether a cell in the
' selected row is empty and writes a decoded string or an empty string to a fixed cell near the
' top of that sheet. Each write path first points the shared AppStartup workbook and sheet fields
' at the control's document, and wraps its writes in BeginUpdate and EndUpdate. Log entries are
' written on entry and exit.
Imports ExtExpress

Imports WATINVB = WatiN.Core
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Office.Model
Imports DevExpress.Office.History
Imports DevExpress.XtraSpreadsheet.Services
Imports System.Math
Imports DevExpress.Spreadsheet.Model
Imports Activation

Partial Public Class Frm_ExcelUtility
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Handles SelectionChanged, so it runs after every selection move, including moves caused by
  ''' code. It returns nothing: its only effects are cell writes, protection changes and log
  ''' entries.
  ''' </summary>
  Private Sub UpdateCellValuesOnSelection(sender As Object, e As EventArgs) Handles SpreadsheetControl1.SelectionChanged
    Try
      AppStartup.WriteLog(StringDecoder.ReadString(30385), StringDecoder.ReadString(91412), StringDecoder.ReadString(30708))

      ' The outer dispatch compares DownloadUrl with four decoded strings in order. If none
      ' matches, only the two log calls run.
      If AppStartup.DownloadUrl = StringDecoder.ReadString(18055) Then
        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then

          Dim Fcell As Range = AppStartup.ReportSheet.SelectedCell
          Dim c As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell

          ' ColumnIndex is zero-based. The test below, cn = 29, matches column AD.
          Dim cn As Integer = c.ColumnIndex
          Dim rn As Integer = c.RowIndex + 1

          If cn = 29 Then
            ' Rebinds the shared workbook to the document the control is showing. The sheet lookup
            ' and BeginUpdate that follow then act on that document, and other code reading
            ' AppStartup.SourceWorkbook sees the same object.
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
            ' BeginUpdate batches the writes below. EndUpdate in the Finally block runs even if a
            ' write throws, so the workbook is not left in update mode.
            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
            Try
            Dim CurrentSheet As DevExpress.Spreadsheet.Worksheet = AppStartup.ReportSheet

            ' Row index comes from the selection and column index 25 is Z. Selecting anything in
            ' row 10 (index 9) therefore tests Z10. Exactly one of this If and the ElseIf below
            ' runs, because the second condition is the negation of the first.
            If CurrentSheet.Cells(Fcell.TopRowIndex, 25).DisplayText = "" Then
              ' Zero-based (15, 1) is cell B16 on DataSheet. Its display text is compared with two
              ' decoded strings below.
              Dim IntFtype As String = AppStartup.DataSheet.Cells(15, 1).DisplayText
              ' Left takes at most the first four characters of the display text of row 31,
              ' column B. Val reads the leading digits: "2011" gives 2011. A non-numeric
              ' prefix gives 0, which passes <= 2012.
              Dim IntYY As String = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
              If (IntFtype = StringDecoder.ReadString(34644) Or IntFtype = StringDecoder.ReadString(34677)) And Val(IntYY) <= 2012 Then
                CurrentSheet.Cells(3, 30).SetValue(StringDecoder.ReadString(28087))
              Else
                CurrentSheet.Cells(3, 30).SetValue("")
              End If
            ElseIf CurrentSheet.Cells(Fcell.TopRowIndex, 25).DisplayText <> "" Then
              ' When Z of the selected row has text, AE4 gets this decoded string, whatever B16
              ' and B31 hold.
              CurrentSheet.Cells(3, 30).SetValue(StringDecoder.ReadString(28448))
            End If
            ' Setting the local to Nothing drops only this variable. The sheet and
            ' AppStartup.ReportSheet are unaffected.
            CurrentSheet = Nothing

            Finally
            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
            End Try
          End If

        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
          ' Same pattern as the first sheet, but it reads SummarySheet and triggers on column
          ' index 21 (V).
          Dim Fcell As Range = AppStartup.SummarySheet.SelectedCell
          Dim c As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell
          Dim RowIndex As String
          ' RowIndex is a String, so the Integer sum is converted implicitly. A zero-based row 4
          ' becomes "5", the one-based row number used in an address.
          RowIndex = c.RowIndex + 1

          ' Builds a range address by placing the one-based row number after each of two decoded
          ' parts, for example part1 & "5" & part2 & "5", so the range stays within the selected
          ' row.
          Dim Range_Cell_12E As String = StringDecoder.ReadString(50081) & RowIndex & StringDecoder.ReadString(50084) & RowIndex

          Dim cn As Integer = c.ColumnIndex
          If cn = 21 Then
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))

            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
            Dim CurrentSheet1 As DevExpress.Spreadsheet.Worksheet = AppStartup.SummarySheet
            ' Clears the Locked flag on that row's range before the status cells are written. The
            ' sheet's protection state is not changed here.
            AppStartup.SummarySheet.Range.Item(Range_Cell_12E).Protection.Locked = False
            ' Tests column U (index 20) of the selected row. Two cells in column W change
            ' together: W3 gets a marker and W4 is cleared, or both get decoded strings.
            If CurrentSheet1.Cells(Fcell.TopRowIndex, 20).DisplayText = "" Then
              CurrentSheet1.Cells(2, 22).SetValue(StringDecoder.ReadString(28087))
              CurrentSheet1.Cells(3, 22).SetValue("")
            ElseIf CurrentSheet1.Cells(Fcell.TopRowIndex, 20).DisplayText <> "" Then
              CurrentSheet1.Cells(2, 22).SetValue(StringDecoder.ReadString(28448))
              CurrentSheet1.Cells(3, 22).SetValue(StringDecoder.ReadString(25585))
            End If
            CurrentSheet1 = Nothing

            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
          End If


        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29630) Then
          ' Unlike the other sheets, this branch runs its protection and logging steps on every
          ' selection change here, before any column test.
          AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630))
          If Not AppStartup.ArchiveSheet.IsProtected Then
            ' Protects the sheet if it is not already protected, using a decoded password and
            ' default permissions.
            AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
          End If
          AppStartup.WriteLog(StringDecoder.ReadString(91300), StringDecoder.ReadString(91412), StringDecoder.ReadString(29630))

          Dim Fcell2 As Range = AppStartup.ArchiveSheet.SelectedCell
          Dim c As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell
          Dim Current_Row_Index As Integer = c.RowIndex
          Dim cn As Integer = c.ColumnIndex
          AppStartup.WriteLog(StringDecoder.ReadString(91315), StringDecoder.ReadString(91412), StringDecoder.ReadString(29630))

          ' Column index 92 is column CO.
          If cn = 92 Then
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630))
            If AppStartup.ArchiveSheet.IsProtected Then
              Dim isPassSet As Boolean = AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
            Else
              AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
            End If
            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
            Dim CurrentSheet As DevExpress.Spreadsheet.Worksheet = AppStartup.ArchiveSheet

            ' Tests column index 95 (CR) of the selected row and writes to CQ3, index (2, 94).
            ' Each outcome also writes its own log entry.
            If CurrentSheet.Cells(Fcell2.TopRowIndex, 95).DisplayText = "" Then
              CurrentSheet.Cells(2, 94).SetValue(StringDecoder.ReadString(28087))
              AppStartup.WriteLog(StringDecoder.ReadString(91485), StringDecoder.ReadString(91412), StringDecoder.ReadString(29630))
            ElseIf CurrentSheet.Cells(Fcell2.TopRowIndex, 95).DisplayText <> "" Then
              CurrentSheet.Cells(2, 94).SetValue(StringDecoder.ReadString(28199))
              AppStartup.WriteLog(StringDecoder.ReadString(91504), StringDecoder.ReadString(91412), StringDecoder.ReadString(29630))
            End If
            CurrentSheet = Nothing

            AppStartup.WriteLog(StringDecoder.ReadString(91523), StringDecoder.ReadString(91412), StringDecoder.ReadString(29630))
            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
          End If
          ' Runs whether or not the column matched, so every selection on this sheet adds at least
          ' three log entries.
          AppStartup.WriteLog(StringDecoder.ReadString(91538), StringDecoder.ReadString(91412), StringDecoder.ReadString(29630))

        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29663) Then
          ' Fcell comes from the selection on the active sheet. Only its TopRowIndex is used,
          ' and it is applied to the active sheet.
          Dim Fcell As Range = AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.SelectedCell
          Dim cn As Integer = SpreadsheetControl1.ActiveCell.ColumnIndex

          ' Column index 59 is BH. The status goes to BJ3 at (2, 61), based on column index 80
          ' (CC) of the selected row.
          If cn = 59 Then
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            ' This branch stores a differently named sheet in AppStartup.ArchiveSheet. Any later
            ' code reading that field gets this sheet until another branch reassigns it.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29663))

            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
            Dim CurrentSheet As DevExpress.Spreadsheet.Worksheet = AppStartup.ArchiveSheet

            If CurrentSheet.Cells(Fcell.TopRowIndex, 80).DisplayText = "" Then
              CurrentSheet.Cells(2, 61).SetValue(StringDecoder.ReadString(28087))
            ElseIf CurrentSheet.Cells(Fcell.TopRowIndex, 80).DisplayText <> "" Then
              CurrentSheet.Cells(2, 61).SetValue(StringDecoder.ReadString(28199))
            End If
            CurrentSheet = Nothing

            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
          End If

        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29700) Then
          Dim Fcell3 As Range = AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.SelectedCell
          Dim c As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell
          Dim Range_Cell_44E5 As String = StringDecoder.ReadString(48832)
          Dim cn As Integer = c.ColumnIndex

          ' Column index 27 is AB. The status goes to AC3 at (2, 28), based on column index 26
          ' (AA).
          If cn = 27 Then
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29700))
            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
            Dim CurrentSheet2 As DevExpress.Spreadsheet.Worksheet = AppStartup.ArchiveSheet

            If CurrentSheet2.Cells(Fcell3.TopRowIndex, 26).DisplayText = "" Then
              CurrentSheet2.Cells(2, 28).SetValue(StringDecoder.ReadString(28087))
            ElseIf CurrentSheet2.Cells(Fcell3.TopRowIndex, 26).DisplayText <> "" Then
              CurrentSheet2.Cells(2, 28).SetValue(StringDecoder.ReadString(28199))
            End If
            CurrentSheet2 = Nothing

            ' Both paths end the same way: the fixed range unlocked and the sheet protected. A
            ' protected sheet is unprotected first, so its cell lock flag is changed while
            ' protection is off.
            If AppStartup.ArchiveSheet.IsProtected Then
              Dim isPassSet As Boolean = AppStartup.ArchiveSheet.Unprotect(StringDecoder.ReadString(31643))
              AppStartup.ArchiveSheet.Range.Item(Range_Cell_44E5).Protection.Locked = False
              AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
            Else
              AppStartup.ArchiveSheet.Range.Item(Range_Cell_44E5).Protection.Locked = False
              AppStartup.ArchiveSheet.Protect(StringDecoder.ReadString(31643), WorksheetProtectionPermissions.Default)
            End If
            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
          End If
        End If

      ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29164) Then
        ' For this URL the first sheet keeps the trigger column AD (29) but tests column AF (index
        ' 31) instead of Z. It writes to AE4 with the same year rule of 2012 or earlier.
        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
          Dim Fcell As Range = AppStartup.ReportSheet.SelectedCell
          Dim cn As Integer = SpreadsheetControl1.ActiveCell.ColumnIndex

          If cn = 29 Then
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
            Dim CurrentSheet1 As DevExpress.Spreadsheet.Worksheet = AppStartup.ReportSheet

            If CurrentSheet1.Cells(Fcell.TopRowIndex, 31).DisplayText = "" Then
              Dim IntFtype As String = AppStartup.DataSheet.Cells(15, 1).DisplayText
              Dim IntYY As String = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
              If (IntFtype = StringDecoder.ReadString(34644) Or IntFtype = StringDecoder.ReadString(34677)) And Val(IntYY) <= 2012 Then
                CurrentSheet1.Cells(3, 30).SetValue(StringDecoder.ReadString(28087))
              Else
                CurrentSheet1.Cells(3, 30).SetValue("")
              End If
            ElseIf CurrentSheet1.Cells(Fcell.TopRowIndex, 31).DisplayText <> "" Then
              CurrentSheet1.Cells(3, 30).SetValue(StringDecoder.ReadString(28448))
            End If
            CurrentSheet1 = Nothing


            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
          End If


        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
          Dim Fcell As Range = AppStartup.SummarySheet.SelectedCell
          Dim cn As Integer = SpreadsheetControl1.ActiveCell.ColumnIndex

          ' The summary sheet here triggers on column AB (27), tests Z, and writes to AK3 and AK4
          ' at column index 36.
          If cn = 27 Then
            AppStartup.SourceWorkbook = SpreadsheetControl1.Document
            AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
            Dim CurrentSheet As DevExpress.Spreadsheet.Worksheet = AppStartup.SummarySheet

            If CurrentSheet.Cells(Fcell.TopRowIndex, 25).DisplayText = "" Then
              CurrentSheet.Cells(2, 36).SetValue(StringDecoder.ReadString(28087))
              CurrentSheet.Cells(3, 36).SetValue("")
            ElseIf CurrentSheet.Cells(Fcell.TopRowIndex, 25).DisplayText <> "" Then
              CurrentSheet.Cells(2, 36).SetValue(StringDecoder.ReadString(28448))
              CurrentSheet.Cells(3, 36).SetValue(StringDecoder.ReadString(25585))
            End If
            CurrentSheet = Nothing

            CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
          End If

        End If

      ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29157) Then
        ' The branches for this URL and the next have no column test, so any selection change on
        ' the matching sheet rewrites the status cells.
        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
          Dim Fcell As Range = AppStartup.ReportSheet.SelectedCell

          AppStartup.SourceWorkbook = SpreadsheetControl1.Document
          AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
          CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
          Dim CurrentSheet1 As DevExpress.Spreadsheet.Worksheet = AppStartup.ReportSheet

          If CurrentSheet1.Cells(Fcell.TopRowIndex, 25).DisplayText = "" Then
            Dim IntFtype As String = AppStartup.DataSheet.Cells(15, 1).DisplayText
            Dim IntYY As String = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
            ' The year test is reversed. "2013" in B31 gives Val 2013, which passes, while "2012"
            ' fails and AE4 is cleared.
            If (IntFtype = StringDecoder.ReadString(34644) Or IntFtype = StringDecoder.ReadString(34677)) And Val(IntYY) > 2012 Then
              CurrentSheet1.Cells(3, 30).SetValue(StringDecoder.ReadString(28087))
            Else
              CurrentSheet1.Cells(3, 30).SetValue("")
            End If
          ElseIf CurrentSheet1.Cells(Fcell.TopRowIndex, 25).DisplayText <> "" Then
            CurrentSheet1.Cells(3, 30).SetValue(StringDecoder.ReadString(28448))
          End If
          CurrentSheet1 = Nothing

          CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()


        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29541) Then
          Dim Fcell As Range = AppStartup.SummarySheet.SelectedCell

          AppStartup.SourceWorkbook = SpreadsheetControl1.Document
          AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29541))
          CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
          Dim CurrentSheet As DevExpress.Spreadsheet.Worksheet = AppStartup.SummarySheet

          If CurrentSheet.Cells(Fcell.TopRowIndex, 25).DisplayText = "" Then
            ' The summary status goes to column index 41 (AP): AP3 gets a marker and AP4 is
            ' cleared, or both get decoded strings.
            CurrentSheet.Cells(2, 41).SetValue(StringDecoder.ReadString(28087))
            CurrentSheet.Cells(3, 41).SetValue("")
          ElseIf CurrentSheet.Cells(Fcell.TopRowIndex, 25).DisplayText <> "" Then
            CurrentSheet.Cells(2, 41).SetValue(StringDecoder.ReadString(28448))
            CurrentSheet.Cells(3, 41).SetValue(StringDecoder.ReadString(25585))
          End If
          CurrentSheet = Nothing

          CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()

        End If

      ElseIf AppStartup.DownloadUrl = StringDecoder.ReadString(29148) Then
        If AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(29510) Then
          Dim Fcell As Range = AppStartup.ReportSheet.SelectedCell

          AppStartup.SourceWorkbook = SpreadsheetControl1.Document
          AppStartup.ReportSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29510))
          CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
          Dim CurrentSheet1 As DevExpress.Spreadsheet.Worksheet = AppStartup.ReportSheet

          ' Tests column AD (index 29) of the selected row and writes to AF4 at (3, 31) instead of
          ' AE4, again with the year rule of later than 2012.
          If CurrentSheet1.Cells(Fcell.TopRowIndex, 29).DisplayText = "" Then
            Dim IntFtype As String = AppStartup.DataSheet.Cells(15, 1).DisplayText
            Dim IntYY As String = Microsoft.VisualBasic.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
            If (IntFtype = StringDecoder.ReadString(34644) Or IntFtype = StringDecoder.ReadString(34677)) And Val(IntYY) > 2012 Then
              CurrentSheet1.Cells(3, 31).SetValue(StringDecoder.ReadString(28087))
            Else
              CurrentSheet1.Cells(3, 31).SetValue("")
            End If

          ElseIf CurrentSheet1.Cells(Fcell.TopRowIndex, 29).DisplayText <> "" Then
            CurrentSheet1.Cells(3, 31).SetValue(StringDecoder.ReadString(28448))
          End If
          CurrentSheet1 = Nothing

          CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()


        ElseIf AppStartup.SourceWorkbook.Worksheets.ActiveWorksheet.Name = StringDecoder.ReadString(30733) Then
          Dim Fcell As Range = AppStartup.SummarySheet.SelectedCell

          AppStartup.SourceWorkbook = SpreadsheetControl1.Document
          AppStartup.SummarySheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(30733))
          CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
          Dim CurrentSheet As DevExpress.Spreadsheet.Worksheet = AppStartup.SummarySheet

          If CurrentSheet.Cells(Fcell.TopRowIndex, 25).DisplayText = "" Then
            ' The writes go to column index 37 (AL), rows 3 and 4.
            CurrentSheet.Cells(2, 37).SetValue(StringDecoder.ReadString(28087))
            CurrentSheet.Cells(3, 37).SetValue("")
          ElseIf CurrentSheet.Cells(Fcell.TopRowIndex, 25).DisplayText <> "" Then
            CurrentSheet.Cells(2, 37).SetValue(StringDecoder.ReadString(28448))
            CurrentSheet.Cells(3, 37).SetValue(StringDecoder.ReadString(25585))
          End If
          CurrentSheet = Nothing

          CType(AppStartup.SourceWorkbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
        End If

      End If

      ' Exit log. It is reached only when no exception was raised.
      AppStartup.WriteLog(StringDecoder.ReadString(31538), StringDecoder.ReadString(91412), StringDecoder.ReadString(30708))

    Catch ex As Exception
      ' Any exception ends up here as a message box, and the exit log is skipped.
      Dim result = MsgBox(ex.Message.ToString)
    End Try
  End Sub

End Class
