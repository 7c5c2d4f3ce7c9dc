' Copies rows from a named archive worksheet of the spreadsheet control's workbook into the form's
' result table, one table row for each sheet row whose column 59 is not blank. Each cell's display
' text is stored either as text or as a number read with Val. Some groups of columns are copied
' only when a preceding count cell is positive, and placeholder text fills them otherwise.
' Workbook updates are suspended for the whole import and resumed in the Finally block. A wait
' message is shown while rows are read and closed on both the success and the error path. Start
' and end entries are written to the log.
Imports Activation

Partial Public Class Frm_ExcelUtility
   Inherits System.Windows.Forms.Form

   Private Sub ImportSpreadsheetRows2()
      ' The rows below come from _resultTable.NewRow(), so the table is rebuilt before anything is
      ' read from the sheet.
      BuildResultTable()
      _addedRowCount = 0
      ' Strings.Left takes at most four characters, so a cell showing fewer than four characters
      ' gives the shorter text.
      AppStartup.VersionText = Strings.Left(AppStartup.DataSheet.Cells(30, 1).DisplayText.ToString(), 4)
      ' R is a Double used as the loop counter, so each cell access converts it back with CInt.
      Dim R As Double
      Dim wb As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document

      AppStartup.ArchiveSheet = wb.Worksheets(StringDecoder.ReadString(29663))
      ' BottomRowIndex is the zero-based index of the last used row, and the loop below includes
      ' it.
      Dim bottomRowIndex As Integer = AppStartup.ArchiveSheet.GetDataRange().BottomRowIndex
      ' BeginUpdate must be paired with the EndUpdate in the Finally block, which runs whether the
      ' loop finishes or throws.
      wb.BeginUpdate()
      AppStartup.WriteLog(StringDecoder.ReadString(66944), StringDecoder.ReadString(51845), StringDecoder.ReadString(67105))
      AppStartup.ShowWaitMessage("")

      ' The counter is reset a second time here, after logging and showing the wait message.
      _addedRowCount = 0
      Try
         Dim newRow As DataRow
         ' Cells are indexed from zero, so starting at 2 skips the first two sheet rows. If
         ' bottomRowIndex is below 2, the loop does not run at all.
         For R = 2 To bottomRowIndex
            ' Column 59 decides whether the row is imported, and it is read again further down to
            ' choose the value of one field.
            Dim strTAN As String = AppStartup.ArchiveSheet.Cells(CInt(R), 59).DisplayText.ToString.ToUpper
            ' In VB, + binds tighter than &, so bottomRowIndex + 1 is added as numbers before it
            ' is joined into the text. A bottomRowIndex of 99 shows 100.
            AppStartup.ShowWaitMessage(StringDecoder.ReadString(36902) & bottomRowIndex + 1 & StringDecoder.ReadString(35228) & _addedRowCount)
            ' A row whose column 59 is blank is skipped entirely, with no table row created.
            If strTAN <> "" Then
               newRow = _resultTable.NewRow()
               ' The first eight columns are stored as raw display text, with no numeric
               ' conversion.
               newRow(StringDecoder.ReadString(53737)) = AppStartup.ArchiveSheet.Cells(CInt(R), 0).DisplayText.ToString()
               newRow(StringDecoder.ReadString(53779)) = AppStartup.ArchiveSheet.Cells(CInt(R), 1).DisplayText.ToString()
               newRow(StringDecoder.ReadString(53805)) = AppStartup.ArchiveSheet.Cells(CInt(R), 2).DisplayText.ToString()
               newRow(StringDecoder.ReadString(53820)) = AppStartup.ArchiveSheet.Cells(CInt(R), 3).DisplayText.ToString()
               newRow(StringDecoder.ReadString(53843)) = AppStartup.ArchiveSheet.Cells(CInt(R), 4).DisplayText.ToString()
               newRow(StringDecoder.ReadString(53858)) = AppStartup.ArchiveSheet.Cells(CInt(R), 5).DisplayText.ToString()
               newRow(StringDecoder.ReadString(57179)) = AppStartup.ArchiveSheet.Cells(CInt(R), 6).DisplayText.ToString()
               newRow(StringDecoder.ReadString(57232)) = AppStartup.ArchiveSheet.Cells(CInt(R), 7).DisplayText.ToString()
               ' Val reads leading digits only and stops at the first character it cannot parse.
               ' Display text "1,234" gives 1, "12.5 kg" gives 12.5, and "" gives 0.
               newRow(StringDecoder.ReadString(54293)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 8).DisplayText.ToString())
               newRow(StringDecoder.ReadString(54734)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 9).DisplayText.ToString())
               newRow(StringDecoder.ReadString(54761)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 10).DisplayText.ToString())
               ' These three fields start at zero and take nothing from the sheet.
               newRow(StringDecoder.ReadString(53926)) = 0
               newRow(StringDecoder.ReadString(53977)) = 0
               newRow(StringDecoder.ReadString(54681)) = 0
               ' The derived field is the sum of the two values just read from columns 9 and 10.
               ' The "" & prefix turns each stored value into a string before Val. Cells showing
               ' "12.5" and "3" give 15.5. Column 11 is not read.
               newRow(StringDecoder.ReadString(54790)) = Val("" & newRow(StringDecoder.ReadString(54734))) + Val("" & newRow(StringDecoder.ReadString(54761)))
               newRow(StringDecoder.ReadString(57301)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 12).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57328)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 13).DisplayText.ToString())
               newRow(StringDecoder.ReadString(54978)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 14).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57351)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 15).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57368)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 16).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57385)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 17).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57414)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 18).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57443)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 19).DisplayText.ToString())
               newRow(StringDecoder.ReadString(55814)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 20).DisplayText.ToString())
               newRow(StringDecoder.ReadString(23733)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 21).DisplayText.ToString())
               newRow(StringDecoder.ReadString(55856)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 22).DisplayText.ToString())
               newRow(StringDecoder.ReadString(55865)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 23).DisplayText.ToString())
               newRow(StringDecoder.ReadString(55886)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 24).DisplayText.ToString())
               newRow(StringDecoder.ReadString(55911)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 25).DisplayText.ToString())
               ' This field and the one above are both read from column 25, so they receive the
               ' same number.
               newRow(StringDecoder.ReadString(23811)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 25).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57460)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 26).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57529)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 27).DisplayText.ToString())
               newRow(StringDecoder.ReadString(56036)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 28).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57590)) = AppStartup.ArchiveSheet.Cells(CInt(R), 29).DisplayText.ToString()
               newRow(StringDecoder.ReadString(57657)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 30).DisplayText.ToString())
               newRow(StringDecoder.ReadString(56102)) = AppStartup.ArchiveSheet.Cells(CInt(R), 31).DisplayText.ToString()
               newRow(StringDecoder.ReadString(56169)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 32).DisplayText.ToString())
               ' Columns 33 to 40 are copied only when the number read from column 32 is positive.
               ' A zero, negative or non-numeric cell makes all eight fields get the same
               ' placeholder text.
               If Val(newRow(StringDecoder.ReadString(56169))) > 0 Then
                  newRow(StringDecoder.ReadString(56204)) = AppStartup.ArchiveSheet.Cells(CInt(R), 33).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56231)) = AppStartup.ArchiveSheet.Cells(CInt(R), 34).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56260)) = AppStartup.ArchiveSheet.Cells(CInt(R), 35).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56287)) = AppStartup.ArchiveSheet.Cells(CInt(R), 36).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56316)) = AppStartup.ArchiveSheet.Cells(CInt(R), 37).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56343)) = AppStartup.ArchiveSheet.Cells(CInt(R), 38).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56372)) = AppStartup.ArchiveSheet.Cells(CInt(R), 39).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56399)) = AppStartup.ArchiveSheet.Cells(CInt(R), 40).DisplayText.ToString()
               Else
                  newRow(StringDecoder.ReadString(56204)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56231)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56260)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56287)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56316)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56343)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56372)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56399)) = StringDecoder.ReadString(29794)
               End If
               ' Column 41 is copied as text, and an empty display text is replaced with a fixed
               ' fallback string.
               newRow(StringDecoder.ReadString(56428)) = AppStartup.ArchiveSheet.Cells(CInt(R), 41).DisplayText.ToString()
               ' The stored value is an Object compared with a String, so the test relies on
               ' late-bound comparison.
               If newRow(StringDecoder.ReadString(56428)) = "" Then
                  newRow(StringDecoder.ReadString(56428)) = StringDecoder.ReadString(955)
               End If
               newRow(StringDecoder.ReadString(56489)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 42).DisplayText.ToString())
               ' This is the same rule as the block above, applied to column 42 and the eight text
               ' columns 43 to 50.
               If Val(newRow(StringDecoder.ReadString(56489))) > 0 Then
                  newRow(StringDecoder.ReadString(56520)) = AppStartup.ArchiveSheet.Cells(CInt(R), 43).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56543)) = AppStartup.ArchiveSheet.Cells(CInt(R), 44).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56568)) = AppStartup.ArchiveSheet.Cells(CInt(R), 45).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56591)) = AppStartup.ArchiveSheet.Cells(CInt(R), 46).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56616)) = AppStartup.ArchiveSheet.Cells(CInt(R), 47).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56639)) = AppStartup.ArchiveSheet.Cells(CInt(R), 48).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56664)) = AppStartup.ArchiveSheet.Cells(CInt(R), 49).DisplayText.ToString()
                  newRow(StringDecoder.ReadString(56687)) = AppStartup.ArchiveSheet.Cells(CInt(R), 50).DisplayText.ToString()
               Else
                  newRow(StringDecoder.ReadString(56520)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56543)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56568)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56591)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56616)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56639)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56664)) = StringDecoder.ReadString(29794)
                  newRow(StringDecoder.ReadString(56687)) = StringDecoder.ReadString(29794)
               End If
               ' Column 51 gets the same empty-text fallback as column 41.
               newRow(StringDecoder.ReadString(56712)) = AppStartup.ArchiveSheet.Cells(CInt(R), 51).DisplayText.ToString()
               If newRow(StringDecoder.ReadString(56712)) = "" Then
                  newRow(StringDecoder.ReadString(56712)) = StringDecoder.ReadString(955)
               End If
               ' Columns 52 to 54 stay as text, and columns 55 to 58 are converted with Val.
               newRow(StringDecoder.ReadString(56789)) = AppStartup.ArchiveSheet.Cells(CInt(R), 52).DisplayText.ToString()
               newRow(StringDecoder.ReadString(56836)) = AppStartup.ArchiveSheet.Cells(CInt(R), 53).DisplayText.ToString()
               newRow(StringDecoder.ReadString(56881)) = AppStartup.ArchiveSheet.Cells(CInt(R), 54).DisplayText.ToString()
               newRow(StringDecoder.ReadString(56922)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 55).DisplayText.ToString())
               newRow(StringDecoder.ReadString(56971)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 56).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57002)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 57).DisplayText.ToString())
               newRow(StringDecoder.ReadString(57063)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 58).DisplayText.ToString())
               ' The first and third tests upper-case both sides. The second compares the
               ' upper-cased cell with the decoded text as it is.
               ' When none match, this field is not assigned, but the row is still added.
               If AppStartup.ArchiveSheet.Cells(CInt(R), 59).DisplayText.ToString().ToUpper() = StringDecoder.ReadString(28199).ToUpper() Then
                  newRow(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(34671)
               ElseIf AppStartup.ArchiveSheet.Cells(CInt(R), 59).DisplayText.ToString().ToUpper() = StringDecoder.ReadString(50190) Then
                  newRow(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(34644)
               ElseIf AppStartup.ArchiveSheet.Cells(CInt(R), 59).DisplayText.ToString().ToUpper() = StringDecoder.ReadString(25585).ToUpper() Then
                  newRow(StringDecoder.ReadString(67032)) = StringDecoder.ReadString(67057)
               End If
               ' Column 80 is read out of sequence with the columns above. Val turns a blank cell
               ' into 0.
               newRow(StringDecoder.ReadString(53756)) = Val(AppStartup.ArchiveSheet.Cells(CInt(R), 80).DisplayText.ToString())
               ' The row joins the table only after every field has been set. If a conversion
               ' throws partway through, that row is never added.
               _resultTable.Rows.Add(newRow)
            End If
            _addedRowCount += 1
         Next

         ' AcceptChanges marks every added row as unchanged, so RowState no longer reports them as
         ' Added. When bottomRowIndex is 0 or less, this step is skipped.
         If bottomRowIndex > 0 Then
            _resultTable.AcceptChanges()
         End If

         ' The wait message is closed before the end-of-import log entry is written.
         AppStartup.CloseWaitMessage()
         AppStartup.WriteLog(StringDecoder.ReadString(67062), StringDecoder.ReadString(51845), StringDecoder.ReadString(67105))
      Catch ex As Exception
         AppStartup.CloseWaitMessage()
         ' If an exception ends the loop, AcceptChanges is skipped. Rows added before the failure
         ' stay in _resultTable in the Added state.
         AppStartup.WriteLog(ex, Me.Name, StringDecoder.ReadString(67105))
         ' The user sees only the exception message. The full exception goes to the log on the
         ' line above.
         MsgBox(ex.Message.ToString(), MsgBoxStyle.OkOnly)
      Finally
         ' Finally guarantees EndUpdate once the Try block has been entered, so the workbook is
         ' not left suspended after an error in the loop.
         wb.EndUpdate()
      End Try

   End Sub
End Class
