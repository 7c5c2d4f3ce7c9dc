' Copies records from one worksheet of the form's spreadsheet control into the form's
' _resultTable. The import starts at zero-based row 2 and stops at the sheet's data-range bottom
' or at the first row whose columns 0 and 3 are both blank. Only rows with text in column 92
' become DataRows. In each new row, numeric cells are parsed with Val, text cells are copied as
' displayed, a few totals are derived, some blank text cells get a fixed fallback, and a category
' is chosen from columns 91 and 92. The method also sets the shared AppStartup fields VersionText,
' SourceWorkbook and ArchiveSheet for other code to read. Progress is shown with a wait message
' and start and end log entries. Any failure is logged and shown to the user instead of being
' raised.
Imports System.Windows.Forms
Imports WatiN.Core
Imports WatiN.Core.Native.Windows
Imports System
Imports mshtml
Imports WatiN
Imports WatiN.Core.UnsafeNativeMethods
Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports excel = Microsoft.Office.Interop.Excel
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports Brasatia.WebDevUtility
Imports Activation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills _resultTable from the sheet in a single pass. It returns nothing and never throws to
    ''' its caller, because every exception ends in the outer Catch.
    ''' </summary>
    Private Sub ImportSpreadsheetRows()
        ' Must run before any rows are built, because every field below is set by column name on
        ' rows from _resultTable, and an unknown column name makes the DataRow indexer throw.
        Call BuildExcelTable()
        Dim sb As New StringBuilder
        _addedRowCount = 0

        Try
            ' Reset to zero before the import. Nothing in this method reads it again.
            RecordIndex = 0
            ' Row index 30, column 1 is zero-based. Strings.Left takes at most four characters, so
            ' a cell showing fewer than four characters gives the shorter text.
            AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString, 4)
            ' The workbook is taken from the form's own spreadsheet control, so the import reads
            ' whatever document that control holds at this moment.
            AppStartup.SourceWorkbook = Me.SpreadsheetControl1.Document
            ' Later code can use this shared sheet reference after the import ends, because it
            ' stays set in AppStartup.
            AppStartup.ArchiveSheet = AppStartup.SourceWorkbook.Worksheets(StringDecoder.ReadString(29630))
            Dim item As DataRow
            ' BottomRowIndex is zero-based. If the used range ends above row 2, the loop body
            ' never runs and no record is added.
            Dim iEndRowNo As Integer = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex


            ' BeginUpdate pauses the workbook's update handling during the bulk reads. The
            ' matching EndUpdate sits in the Finally block, so it still runs when a row throws.
            AppStartup.SourceWorkbook.BeginUpdate()
            Try
            ' The start entry is written before the wait message appears. The matching end entry
            ' comes after the loop, so a log with a start entry and no end entry points to a
            ' failed import.
            AppStartup.WriteLog(StringDecoder.ReadString(66944), StringDecoder.ReadString(51845), StringDecoder.ReadString(68114))
            AppStartup.ShowWaitMessage("")
            ' The loop starts at zero-based row 2, so sheet rows 0 and 1 are never imported.
            For rowIndex As Double = 2 To iEndRowNo
                ' This is a stop marker, not a skip: the first row with both column 0 and column 3
                ' blank after Trim ends the whole import, even if later rows hold data. Because
                ' And does not short-circuit, both cells are always read.
                If Trim(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 0).DisplayText.ToString()) = "" And Trim(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 3).DisplayText.ToString) = "" Then Exit For

                ' Rows with a blank column 92 are passed over without a record, but they do not
                ' end the loop.
                If AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 92).DisplayText.ToString.ToUpper.Trim.Trim <> "" Then
                    ' NewRow gives a detached row holding the table's default values. It becomes
                    ' part of _resultTable only at the Rows.Add below.
                    item = _resultTable.NewRow()
                    Dim sTable_Code = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 91).DisplayText.Trim.ToUpper()

                    ' Val reads only the leading number in the displayed text. For example, "12
                    ' kg" gives 12, and an empty cell gives 0. Formatted text such as "1,234"
                    ' gives 1 because Val stops at the comma.
                    item(StringDecoder.ReadString(53737)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 0).DisplayText)
                    ' Columns 1 to 6 are copied as displayed text, with no trimming or parsing, so
                    ' cell formatting passes straight into the table.
                    item(StringDecoder.ReadString(53779)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 1).DisplayText.ToString
                    item(StringDecoder.ReadString(53792)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 2).DisplayText.ToString
                    item(StringDecoder.ReadString(53805)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 3).DisplayText.ToString
                    item(StringDecoder.ReadString(53820)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 4).DisplayText.ToString
                    item(StringDecoder.ReadString(53843)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 5).DisplayText.ToString
                    item(StringDecoder.ReadString(53858)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 6).DisplayText.ToString
                    item(StringDecoder.ReadString(53869)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 7).DisplayText.ToString)
                    item(StringDecoder.ReadString(53926)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 8).DisplayText.ToString)
                    item(StringDecoder.ReadString(53977)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 9).DisplayText.ToString)

                    ' This total is the sum of columns 7, 8 and 9, parsed again from the sheet
                    ' rather than read from the fields just set. For example, 10, 5 and a blank
                    ' cell give 15.
                    item(StringDecoder.ReadString(54056)) = (Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 7).DisplayText.ToString) + Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 8).DisplayText.ToString) + Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 9).DisplayText.ToString))
                    ' Copies the total above through Val into a second field, so that both fields
                    ' hold the same number.
                    item(StringDecoder.ReadString(54139)) = Val(item(StringDecoder.ReadString(54056)))

                    ' This value comes from column 11. Columns 10 and 12 are not read anywhere in
                    ' this method.
                    item(StringDecoder.ReadString(54250)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 11).DisplayText.ToString)

                    ' Adds the copied total to the column 11 value. For example, a total of 15 and
                    ' a column 11 value of 4 give 19.
                    item(StringDecoder.ReadString(54293)) = (Val(item(StringDecoder.ReadString(54139))) + Val(item(StringDecoder.ReadString(54250))))

                    ' Columns 13 through 61 map one to one onto numeric fields, each one through
                    ' Val, so a blank or non-numeric cell becomes 0.
                    item(StringDecoder.ReadString(54316)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 13).DisplayText.ToString)
                    item(StringDecoder.ReadString(54363)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 14).DisplayText.ToString)
                    item(StringDecoder.ReadString(54432)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 15).DisplayText.ToString)
                    item(StringDecoder.ReadString(54481)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 16).DisplayText.ToString)
                    item(StringDecoder.ReadString(54544)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 17).DisplayText.ToString)
                    item(StringDecoder.ReadString(54599)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 18).DisplayText.ToString)
                    item(StringDecoder.ReadString(54640)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 19).DisplayText.ToString)
                    item(StringDecoder.ReadString(54681)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 20).DisplayText.ToString)
                    item(StringDecoder.ReadString(54734)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 21).DisplayText.ToString)
                    item(StringDecoder.ReadString(54761)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 22).DisplayText.ToString)

                    ' Sums the three fields filled from columns 20, 21 and 22. It must follow
                    ' those assignments, because it reads the values back from the row rather than
                    ' from the sheet.
                    item(StringDecoder.ReadString(54790)) = (Val(item(StringDecoder.ReadString(54681))) + Val(item(StringDecoder.ReadString(54734))) + Val(item(StringDecoder.ReadString(54761))))

                    item(StringDecoder.ReadString(54823)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 23).DisplayText.ToString)
                    item(StringDecoder.ReadString(54868)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 24).DisplayText.ToString)
                    item(StringDecoder.ReadString(54929)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 25).DisplayText.ToString)
                    item(StringDecoder.ReadString(54978)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 26).DisplayText.ToString)
                    item(StringDecoder.ReadString(55011)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 27).DisplayText.ToString)
                    item(StringDecoder.ReadString(55036)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 28).DisplayText.ToString)
                    item(StringDecoder.ReadString(55063)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 29).DisplayText.ToString)
                    item(StringDecoder.ReadString(55092)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 30).DisplayText.ToString)
                    item(StringDecoder.ReadString(55123)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 31).DisplayText.ToString)
                    item(StringDecoder.ReadString(55156)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 32).DisplayText.ToString)
                    item(StringDecoder.ReadString(55191)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 33).DisplayText.ToString)
                    item(StringDecoder.ReadString(55226)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 34).DisplayText.ToString)
                    item(StringDecoder.ReadString(55263)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 35).DisplayText.ToString)
                    item(StringDecoder.ReadString(55296)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 36).DisplayText.ToString)
                    item(StringDecoder.ReadString(55331)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 37).DisplayText.ToString)
                    item(StringDecoder.ReadString(55356)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 38).DisplayText.ToString)
                    item(StringDecoder.ReadString(55383)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 39).DisplayText.ToString)
                    item(StringDecoder.ReadString(55408)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 40).DisplayText.ToString)
                    item(StringDecoder.ReadString(55435)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 41).DisplayText.ToString)
                    item(StringDecoder.ReadString(55460)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 42).DisplayText.ToString)
                    item(StringDecoder.ReadString(55475)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 43).DisplayText.ToString)
                    item(StringDecoder.ReadString(55502)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 44).DisplayText.ToString)
                    item(StringDecoder.ReadString(55531)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 45).DisplayText.ToString)
                    item(StringDecoder.ReadString(55550)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 46).DisplayText.ToString)
                    item(StringDecoder.ReadString(55581)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 47).DisplayText.ToString)
                    item(StringDecoder.ReadString(55632)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 48).DisplayText.ToString)
                    item(StringDecoder.ReadString(55673)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 49).DisplayText.ToString)
                    item(StringDecoder.ReadString(55726)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 50).DisplayText.ToString)
                    item(StringDecoder.ReadString(55777)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 51).DisplayText.ToString)
                    item(StringDecoder.ReadString(55814)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 52).DisplayText.ToString)
                    item(StringDecoder.ReadString(55833)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 53).DisplayText.ToString)
                    item(StringDecoder.ReadString(23733)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 54).DisplayText.ToString)
                    item(StringDecoder.ReadString(55856)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 55).DisplayText.ToString)
                    item(StringDecoder.ReadString(55865)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 56).DisplayText.ToString)
                    item(StringDecoder.ReadString(55886)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 57).DisplayText.ToString)
                    item(StringDecoder.ReadString(55911)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 58).DisplayText.ToString)
                    item(StringDecoder.ReadString(55944)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 59).DisplayText.ToString)
                    item(StringDecoder.ReadString(55983)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 60).DisplayText.ToString)
                    item(StringDecoder.ReadString(56036)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 61).DisplayText.ToString)

                    ' Columns 62 and 63 are first copied as text. The two checks that follow
                    ' replace an empty value with a fixed fallback, so these fields are never
                    ' empty strings.
                    item(StringDecoder.ReadString(56055)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 62).DisplayText.ToString
                    item(StringDecoder.ReadString(56102)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 63).DisplayText.ToString

                    ' The test is on untrimmed display text, so a cell holding only spaces keeps
                    ' its spaces and gets no fallback.
                    If AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 62).DisplayText.ToString = "" Then
                        item(StringDecoder.ReadString(56055)) = StringDecoder.ReadString(955)
                    End If
                    If AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 63).DisplayText.ToString = "" Then
                        item(StringDecoder.ReadString(56102)) = StringDecoder.ReadString(955)
                    End If
                    ' From this point on, columns 64, 74, 87 to 90 and 95 are parsed with Val. The
                    ' other columns up to 91 are kept as text.
                    item(StringDecoder.ReadString(56169)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 64).DisplayText.ToString)
                    item(StringDecoder.ReadString(56204)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 65).DisplayText.ToString
                    item(StringDecoder.ReadString(56231)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 66).DisplayText.ToString
                    item(StringDecoder.ReadString(56260)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 67).DisplayText.ToString
                    item(StringDecoder.ReadString(56287)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 68).DisplayText.ToString
                    item(StringDecoder.ReadString(56316)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 69).DisplayText.ToString
                    item(StringDecoder.ReadString(56343)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 70).DisplayText.ToString
                    item(StringDecoder.ReadString(56372)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 71).DisplayText.ToString
                    item(StringDecoder.ReadString(56399)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 72).DisplayText.ToString
                    item(StringDecoder.ReadString(56428)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 73).DisplayText.ToString
                    ' Column 73 gets the same empty-text fallback as columns 62 and 63.
                    If AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 73).DisplayText.ToString = "" Then
                        item(StringDecoder.ReadString(56428)) = StringDecoder.ReadString(955)
                    End If
                    item(StringDecoder.ReadString(56489)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 74).DisplayText.ToString)
                    item(StringDecoder.ReadString(56520)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 75).DisplayText.ToString
                    item(StringDecoder.ReadString(56543)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 76).DisplayText.ToString
                    item(StringDecoder.ReadString(56568)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 77).DisplayText.ToString
                    item(StringDecoder.ReadString(56591)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 78).DisplayText.ToString
                    item(StringDecoder.ReadString(56616)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 79).DisplayText.ToString
                    item(StringDecoder.ReadString(56639)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 80).DisplayText.ToString
                    item(StringDecoder.ReadString(56664)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 81).DisplayText.ToString
                    item(StringDecoder.ReadString(56687)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 82).DisplayText.ToString
                    item(StringDecoder.ReadString(56712)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 83).DisplayText.ToString
                    ' Column 83 gets the same empty-text fallback as columns 62 and 63.
                    If AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 83).DisplayText.ToString = "" Then
                        item(StringDecoder.ReadString(56712)) = StringDecoder.ReadString(955)
                    End If
                    item(StringDecoder.ReadString(56789)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 84).DisplayText.ToString
                    item(StringDecoder.ReadString(56836)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 85).DisplayText.ToString
                    item(StringDecoder.ReadString(56881)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 86).DisplayText.ToString
                    item(StringDecoder.ReadString(56922)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 87).DisplayText.ToString)
                    item(StringDecoder.ReadString(56971)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 88).DisplayText.ToString)
                    item(StringDecoder.ReadString(57002)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 89).DisplayText.ToString)
                    item(StringDecoder.ReadString(57063)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 90).DisplayText.ToString)
                    ' Column 91 is stored as displayed. It is also one of the two cells the
                    ' category test below reads.
                    item(StringDecoder.ReadString(57134)) = AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 91).DisplayText.ToString
                    ' The last field comes from column 95. Columns 93 and 94 are not read.
                    item(StringDecoder.ReadString(53756)) = Val(AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 95).DisplayText.ToString)

                    ' The category comes from whichever of columns 91 or 92 matches, and the first
                    ' branch that matches wins. The three tests ignore case. If nothing matches,
                    ' the category keeps the new row's default value.
                    If AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 91).DisplayText.ToString.ToUpper = StringDecoder.ReadString(28199).ToUpper Or AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 92).DisplayText.ToString.ToUpper = StringDecoder.ReadString(28199).ToUpper Then
                        item(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(34671)
                    ElseIf AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 91).DisplayText.ToString.ToUpper = StringDecoder.ReadString(50190) Or AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 92).DisplayText.ToString.ToUpper = StringDecoder.ReadString(50190) Then
                        item(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(34644)
                    ElseIf AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 91).DisplayText.ToString.ToUpper = StringDecoder.ReadString(25585).ToUpper Or AppStartup.ArchiveSheet.Cells(CInt(rowIndex), 92).DisplayText.ToString.ToUpper = StringDecoder.ReadString(25585).ToUpper Then
                        item(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(67057)
                    End If

                    ' The row is added with state Added. It becomes Unchanged only if
                    ' AcceptChanges runs after the loop.
                    _resultTable.Rows.Add(item)
                End If


                ' The counter grows once for every row the loop gets past the stop check, whether
                ' or not that row passed the column 92 test and was added.
                _addedRowCount += 1

            Next

            Finally
                ' This Finally restores workbook updates before any exception from the loop
                ' reaches the outer Catch.
                AppStartup.SourceWorkbook.EndUpdate()
            End Try
            ' AcceptChanges marks every row added in this run as Unchanged. It runs only when the
            ' data range reaches past row 0, and it is skipped when the loop throws.
            If iEndRowNo > 0 Then
                _resultTable.AcceptChanges()
            End If
            ' The wait message is closed here on success and again in the Catch on failure, so it
            ' is never left open.
            AppStartup.CloseWaitMessage()
            ' The end entry uses the same second and third arguments as the start entry.
            AppStartup.WriteLog(StringDecoder.ReadString(67062), StringDecoder.ReadString(51845), StringDecoder.ReadString(68114))
        Catch ex As Exception
            ' A failure during the loop leaves the rows added so far in _resultTable in the Added
            ' state, because AcceptChanges was not reached.
            AppStartup.CloseWaitMessage()
            ' The log gets the exception object and the form's Name. The user then sees only the
            ' message text, and the caller is not told that the import failed.
            AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(68114))
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

End Class
