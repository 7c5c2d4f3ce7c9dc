' Editing rows on the sheets (add, modify, delete, mark, PAN modify, delete blank added rows, delete all
' within a challan), save, exit, and sheet behaviour (the sheet's events).
Imports ClosedXML.Excel
Imports Frm = ExcelTestVB.Frm_ExcelUtility

Public Class EditJobsTests
    Private Const Flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic

    ''' <summary>The test workbook plus the sheets the edit code names in plain text, and salary rows.</summary>
    Private Shared Function Book() As String
        Dim p = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"))
        Using wb As New XLWorkbook(p)
            For Each n In {"Deductee List", "Salary Register", "Contractor 194C", "Deductee", "Salary", "Data", "SERVICE_REGISTER"}
                wb.AddWorksheet(n).Cell(1, 1).Value = n
            Next
            For Each n In {T(29630), "Deductee List"}
                For r = 2 To 3
                    wb.Worksheet(n).Cell(r, 1).SetValue(r - 1) : wb.Worksheet(n).Cell(r, 2).SetValue("EMPLOYEE " & (r - 1))
                Next
            Next
            ' PAN in column C, name in column E, as ImportExcelFile writes them; rows 3 and 5 share a PAN.
            Dim ds = wb.Worksheet(T(30733))
            ds.Cell(1, 5).SetValue("Deductees")
            For Each r In {3, 4, 5}
                ds.Cell(r, 3).SetValue(If(r = 4, "BBBPB2222B", "AAAPA1111A"))
            Next
            wb.Save()
        End Using
        Return p
    End Function

    ''' <summary>Activates a sheet (ActiveSheetChanged runs) and selects a cell, zero-based.</summary>
    Private Shared Function Go(f As Frm, sheet As String, Optional row As Integer = 0, Optional col As Integer = 0) As DevExpress.Spreadsheet.Worksheet
        Dim ws = f.SpreadsheetControl1.Document.Worksheets(sheet)
        f.SpreadsheetControl1.Document.Worksheets.ActiveWorksheet = ws
        ws.SelectedCell = ws.Cells(row, col)
        Ui.Pump(100)
        Return ws
    End Function

    ''' <summary>A function key released on the window: the form's KeyUp handler (Frm_ExcelUtility.HandleKeyUp.vb).</summary>
    Private Shared Sub Key(f As Frm, k As Keys)
        Raise(f, "OnKeyUp", New KeyEventArgs(k))
    End Sub

    ''' <summary>Lifts the protection the program put on a sheet (ActiveSheetChanged's or the edit code's password).</summary>
    Private Shared Sub Unlock(ws As DevExpress.Spreadsheet.Worksheet)
        Assert.True(ws.Unprotect(T(31643)) OrElse ws.Unprotect("S8LXd4WCZ7FQ"))
    End Sub

    Private Shared Sub Raise(c As Control, method As String, args As EventArgs)
        GetType(Control).GetMethod(method, Flags).Invoke(c, {args})
        Ui.Pump(100)
    End Sub

    ''' <summary>Types text into the active cell and commits it, as the user does.</summary>
    Private Shared Sub Type(f As Frm, text As String)
        For Each ch In text
            Raise(f.SpreadsheetControl1, "OnKeyPress", New KeyPressEventArgs(ch))
        Next
        f.SpreadsheetControl1.CloseCellEditor(DevExpress.XtraSpreadsheet.CellEditorEnterValueMode.Default)
        Ui.Pump(100)
    End Sub

    Private Shared Function Argb(c As IXLCell) As Integer
        Return If(c.Style.Fill.PatternType = XLFillPatternValues.None, 0, c.Style.Fill.BackgroundColor.Color.ToArgb())
    End Function

    ''' <summary>Runs body on the UI thread with the main window open on a fresh workbook.</summary>
    Private Shared Sub WithWindow(type As String, body As Action(Of Frm, Dialogs), ParamArray inputs() As String)
        Dim wb = Book()
        Ui.Run(Sub()
                   Using a As New Dialogs()
                       For Each answer As String In inputs
                           a.Inputs.Enqueue(answer)
                       Next
                       Dim f = MainWindow.Open(wb, "", type)
                       Try
                           body(f, a)
                       Finally
                           MainWindow.Close(f)
                       End Try
                   End Using
               End Sub)
    End Sub

    ' Add rows: F2 on the salary sheet of the year (UpdateWorksheetByYear), then the Add menu item on
    ' "Deductee List": each adds a numbered row, its input cells unlocked and light green, the FY column
    ' unlocked, and the sheet protected again. F2 on the deductee sheet (FillNumberedRows) marks the
    ' new row, then stops on its hidden range address (S36612), shows the error and ends its batch update
    ' (the sheet repaints again). F2 on the challan sheet (AddChallanRow
    ' 34) refuses unless B16 is S34644/S34677 and the year 2012 or earlier.
    <Fact>
    Public Sub AddRows_F2AndMenu()
        WithWindow(TypeExcel, Sub(f, a)
            Unlock(Go(f, T(29630)))
            Key(f, Keys.F2)
            Go(f, T(30733), 2, 4)
            Key(f, Keys.F2)
            Assert.Equal(2, a.Seen.Count)
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
            Go(f, TestWorkbook.ChallanSheet)
            Key(f, Keys.F2)
            Assert.True(a.Saw("This option is not implemented."), String.Join("; ", a.Seen))
            Go(f, "Deductee List")
            MainWindow.Click(f.AddEditMenuItem)
            Using x = TestWorkbook.Saved(f)
                Dim s = x.Worksheet(T(29630))
                Assert.True(s.IsProtected)
                For r = 4 To 5
                    Assert.Equal(CStr(r - 1), s.Cell(r, 1).GetFormattedString())
                    Assert.Equal(T(28087), s.Cell(r, 93).GetFormattedString())
                    For Each c As String In {"BZ", "CA", "ED"}
                        Assert.False(s.Cell(r, c).Style.Protection.Locked)
                        Assert.Equal(Drawing.Color.LightGreen.ToArgb(), Argb(s.Cell(r, c)))
                    Next
                    Assert.True(s.Cell(r, "A").Style.Protection.Locked)
                Next
                Assert.False(s.Cell(9, "FY").Style.Protection.Locked)
                Dim d = x.Worksheet(T(30733))
                Assert.Equal("54", d.Cell(6, 29).GetFormattedString())
                Assert.Equal(0, Argb(d.Cell(6, 1)))
            End Using
        End Sub, "1")
    End Sub

    ' Modify a row: F3 on the deductee sheet (HighlightEditableCells) marks the row modified (S28448
    ' in column AC) and ends its batch update; F3 on a salary row that was not added (FillNextRowFromTemplate) only shows S48966.
    ' Modify on the challan sheet (UpdateRowLockState) stops with an error here, and still ends its
    ' batch update and leaves the sheet protected.
    <Fact>
    Public Sub ModifyRow_F3()
        WithWindow(TypeExcel, Sub(f, a)
            Dim cs = Go(f, TestWorkbook.ChallanSheet, 3, 0)
            cs.Cells(3, 47).SetValue(T(29815))
            MainWindow.Click(f.ModifyChallanMenuItem1)
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
            Assert.True(cs.IsProtected)
            Go(f, T(30733), 3, 4)
            Key(f, Keys.F3)
            Assert.Equal(T(28448), Cell(f, T(30733), 3, 28))
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
            Go(f, T(29630), 1, 1)
            Key(f, Keys.F3)
            Assert.True(a.Saw(T(48966)), String.Join("; ", a.Seen))
            Assert.Equal("", Cell(f, T(29630), 1, 92))
        End Sub)
    End Sub

    ' Delete a row: F4 on the deductee sheet (DeleteRowOnClick) deletes an added row (marker S28087 in
    ' column AC) and protects the sheet; a row without the marker is refused with S49259.
    <Fact>
    Public Sub DeleteRow_F4()
        WithWindow(TypeExcel, Sub(f, a)
            Dim ws = Go(f, T(30733), 3, 4)
            Unlock(ws)
            ws.Cells(3, 28).SetValue(T(28087))
            Key(f, Keys.F4)
            Assert.Equal({"DEDUCTEE 1", "DEDUCTEE 3", ""}, {Cell(f, T(30733), 2, 4), Cell(f, T(30733), 3, 4), Cell(f, T(30733), 4, 4)})
            Assert.True(ws.IsProtected)
            Assert.Empty(a.Seen)
            Key(f, Keys.F4)
            Assert.True(a.Saw(T(49259)), String.Join("; ", a.Seen))
            Assert.Equal("DEDUCTEE 3", Cell(f, T(30733), 3, 4))
        End Sub)
    End Sub

    ' Mark a row: F5 on a salary row (AppendDataRowByYear) marks it old (S28199 in column CO);
    ' F5 on an added row (S28087) is refused with S48861.
    ' (Here the append's range addresses are made of hidden-string tokens, which are no A1 addresses, so
    ' the append then fails and the key handler shows that error; the row is marked and not refused.)
    <Fact>
    Public Sub MarkRow_F5()
        WithWindow(TypeExcel, Sub(f, a)
            Dim ws = Go(f, T(29630), 1, 1)
            Key(f, Keys.F5)
            Assert.Equal(T(28199), Cell(f, T(29630), 1, 92))
            Assert.False(a.Saw(T(48861)), String.Join("; ", a.Seen))
            ws.Cells(2, 92).SetValue(T(28087))
            ws.SelectedCell = ws.Cells(2, 1)
            Key(f, Keys.F5)
            Assert.True(a.Saw(T(48861)), String.Join("; ", a.Seen))
        End Sub)
    End Sub

    ' PAN modify: F6 on the deductee sheet opens GroupBox5 with the row's PAN and the names holding it;
    ' BtnOK writes the new PAN into those rows and closes it; BtnPanClose closes it unchanged. F6 on
    ' the salary sheet (DeleteRowOnSheet) deletes the row of "Deductee List" marked TRUE.
    <Fact>
    Public Sub PanModify_F6()
        WithWindow(TypeExcel, Sub(f, a)
            Go(f, T(30733), 4, 4)
            Key(f, Keys.F6)
            Assert.True(f.GroupBox5.Visible)
            Assert.Equal("AAAPA1111A", f.txtOLDPan.Text)
            Assert.Equal({"DEDUCTEE 1", "DEDUCTEE 3"}, f.CboDeducteePan.Items.Cast(Of String)().ToArray())
            f.txtNewPAN.Text = "CCCPC3333C"
            MainWindow.Click(f.BtnOK)
            Assert.False(f.GroupBox5.Visible)
            Assert.Equal({"CCCPC3333C", "BBBPB2222B", "CCCPC3333C"}, Enumerable.Range(2, 3).Select(Function(r) Cell(f, T(30733), r, 2)).ToArray())
            Key(f, Keys.F6)
            Assert.True(f.GroupBox5.Visible)
            f.txtNewPAN.Text = "DDDPD4444D"
            MainWindow.Click(f.BtnPanClose)
            Assert.False(f.GroupBox5.Visible)
            Assert.Equal("CCCPC3333C", Cell(f, T(30733), 4, 2))

            f.SpreadsheetControl1.Document.Worksheets("Deductee List").Cells(1, 92).SetValue("TRUE")
            Go(f, T(29630), 1, 1)
            Key(f, Keys.F6)
            Assert.Equal("EMPLOYEE 2", Cell(f, "Deductee List", 1, 1))
            Assert.True(f.SpreadsheetControl1.Document.Worksheets("Deductee List").IsProtected)
        End Sub)
    End Sub

    ' Delete blank added rows: F7 (DeleteBlankAddedRecordMenuItem, RemoveMatchingEmptyRows) for the
    ' type compared in plain text: added rows ("-Kolkata", AC "Searchstring") with column E blank go;
    ' the rest stay.
    <Fact>
    Public Sub DeleteBlankAddedRows_F7()
        WithWindow("Refund Adjustment", Sub(f, a)
            Dim ws = Activation.AppStartup.SummarySheet
            ws.Cells(4, 4).SetValue("DEDUCTEE 3")
            For r = 5 To 7
                ws.Cells(r, 2).SetValue("-Kolkata") : ws.Cells(r, 28).SetValue("Searchstring")
            Next
            ws.Cells(6, 4).SetValue("FILLED")
            ws.Cells(6, 2).SetValue("")
            MainWindow.Click(f.DeleteBlankAddedRecordMenuItem)
            Assert.Equal({"DEDUCTEE 3", "FILLED", ""}, {ws.Cells(4, 4).DisplayText, ws.Cells(5, 4).DisplayText, ws.Cells(6, 28).DisplayText})
            Assert.True(ws.IsProtected)
            ' An added row whose column E is filled stays (the one above it goes), and the removal ends.
            For r = 7 To 8
                ws.Cells(r, 2).SetValue("-Kolkata") : ws.Cells(r, 28).SetValue("Searchstring")
            Next
            ws.Cells(8, 4).SetValue("KEPT")
            MainWindow.Click(f.DeleteBlankAddedRecordMenuItem)
            Assert.Equal({"KEPT", ""}, {ws.Cells(7, 4).DisplayText, ws.Cells(8, 28).DisplayText})
        End Sub)
    End Sub

    ' Delete all within a challan: the main menu's item (FilterAndHighlightMatches) for SERVICE:
    ' rows with the challan number lose their amounts, get yellow K:M and E:F and "NO" in AC. F8
    ' (HandleKeyUp) for the token type asks for the challan, switches to S29541, stops on a hidden
    ' range address and ends its batch update; the challan
    ' menu's item (ApplyFilterFromInput) for AORTDS likewise.
    <Fact>
    Public Sub DeleteAllWithinChallan_F8()
        WithWindow("SERVICE", Sub(f, a)
            Dim ws = Go(f, "SERVICE_REGISTER", 5, 1)
            Raise(f.SpreadsheetControl1, "OnKeyDown", New KeyEventArgs(Keys.Right))
            For r = 5 To 6
                ws.Cells(r, 5).SetValue(100 * r) : ws.Cells(r, 6).SetValue(10 * r) : ws.Cells(r, 19).SetValue(r - 4)
            Next
            MainWindow.Click(f.DeleteAllWithinchallanMainMenu)
            Assert.True(a.Saw("Data deleted Sucessfully !"), String.Join("; ", a.Seen))
            Assert.Equal({"", "", "NO"}, {Cell(f, "SERVICE_REGISTER", 5, 5), Cell(f, "SERVICE_REGISTER", 5, 6), Cell(f, "SERVICE_REGISTER", 5, 28)})
            Assert.Equal(Drawing.Color.Yellow, ws.Cells(5, 11).FillColor)
            Assert.Equal({"600", "60", ""}, {Cell(f, "SERVICE_REGISTER", 6, 5), Cell(f, "SERVICE_REGISTER", 6, 6), Cell(f, "SERVICE_REGISTER", 6, 28)})
        End Sub, "1")
        ' SERVICE: an empty amount changes nothing (a 0 in column J stays), and a row of another challan
        ' holding the amount in column J stays.
        WithWindow("SERVICE", Sub(f, a)
            Dim ws = Go(f, "SERVICE_REGISTER", 5, 1)
            Raise(f.SpreadsheetControl1, "OnKeyDown", New KeyEventArgs(Keys.Right))
            For r = 5 To 6
                ws.Cells(r, 5).SetValue(100 * r) : ws.Cells(r, 9).SetValue(r - 5) : ws.Cells(r, 19).SetValue(r - 4)
            Next
            MainWindow.Click(f.DeleteAllWithinchallanMainMenu)
            Assert.Equal({"500", "600"}, {Cell(f, "SERVICE_REGISTER", 5, 5), Cell(f, "SERVICE_REGISTER", 6, 5)})
            a.Inputs.Enqueue("1")
            MainWindow.Click(f.DeleteAllWithinchallanMainMenu)
            Assert.Equal({"", "600"}, {Cell(f, "SERVICE_REGISTER", 5, 5), Cell(f, "SERVICE_REGISTER", 6, 5)})
        End Sub)
        WithWindow(TypeExcel3, Sub(f, a)
            Go(f, T(29630))
            Key(f, Keys.F8)
            Assert.True(a.Saw(T(66767)), String.Join("; ", a.Seen))
            Assert.Equal(T(29541), f.SpreadsheetControl1.ActiveWorksheet.Name)
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
        End Sub, "1")
        WithWindow("AORTDS", Sub(f, a)
            MainWindow.Click(f.DeleteAllWithinChallanMenu)
            Assert.True(a.Saw("Enter Amount"), String.Join("; ", a.Seen))
            Assert.Equal(T(29541), f.SpreadsheetControl1.ActiveWorksheet.Name)
        End Sub, "1")
        ' AOR6CTDS: the challan menu's item stops on its hidden range address (S66894), shows the error
        ' and ends its batch update (the sheet repaints again).
        WithWindow("AOR6CTDS", Sub(f, a)
            MainWindow.Click(f.DeleteAllWithinChallanMenu)
            Assert.Equal(2, a.Seen.Count)
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
        End Sub, "1")
    End Sub

    ' Save: Save writes the workbook back to its file. (The menu item is disabled in the designer.)
    <Fact>
    Public Sub Save_WritesFile()
        Dim wb As String = Nothing
        WithWindow(TypeExcel, Sub(f, a)
            wb = Activation.AppStartup.ActiveFilePath
            f.SpreadsheetControl1.Document.Worksheets(T(30733)).Cells(2, 4).SetValue("CHANGED")
            MainWindow.Click(f.btn_Save)
            Assert.True(a.Saw("Do you want to save?") AndAlso a.Saw("Data Save succesfully..."), String.Join("; ", a.Seen))
        End Sub)
        Using x As New XLWorkbook(wb)
            Assert.Equal("CHANGED", x.Worksheet(T(30733)).Cell(3, 5).GetString())
        End Using
    End Sub

    ' Exit: the Exit button asks to save first; answering No ends the program without saving (a child program,
    ' since it exits).
    <Fact>
    Public Sub Exit_AsksToSave()
        Dim wb = Book(), saved = File.ReadAllBytes(wb)
        Dim before = ChildProgram.Windows().Keys.ToList()
        Using p = ChildProgram.Start(wb, "", TypeExcel)
            Try
                Dim w = ChildProgram.WaitWindow(Function(n) n.Contains(TypeExcel), before, 90000)
                Assert.NotNull(w)
                ChildProgram.Click(w, "Exit")
                Dim box = ChildProgram.WaitWindow(Function(n) n = "ExcelTestVB", before)
                Assert.NotNull(box)
                ChildProgram.Click(box, "No")
                Assert.True(p.WaitForExit(30000))
                Assert.Equal(0, p.ExitCode)
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
        Assert.Equal(saved, File.ReadAllBytes(wb))
    End Sub

    ' Exit: the Exit menu item asks the same; answering Yes exits only after a save that worked, so a failed save (a
    ' folder now stands at the workbook's path) shows its error and leaves the window open.
    <Fact>
    Public Sub Exit_FailedSave_KeepsWindowOpen()
        WithWindow(TypeExcel, Sub(f, a)
            Dim wb = Activation.AppStartup.ActiveFilePath
            File.Delete(wb) : Directory.CreateDirectory(wb)
            MainWindow.Click(f.ExitToolStripMenuItem)
            Assert.True(a.Saw("Save before exiting?") AndAlso a.Saw("Do you want to save?") AndAlso Not a.Saw("Data Save succesfully..."), String.Join("; ", a.Seen))
            Assert.True(f.Visible AndAlso Not f.IsDisposed)
        End Sub)
    End Sub

    ' Sheet behaviour: a right click opens the sheet's context menu (OnSheetMouseUp); a left click none.
    <Fact>
    Public Sub RightClick_OpensSheetMenu()
        WithWindow(TypeExcel, Sub(f, a)
            For Each p In {("Deductee", f.cmsDeductee), ("ChallanDetails", f.CmsChallanDetails), ("Salary", f.cmsSalarynew)}
                Go(f, p.Item1, 3, 3)
                Raise(f.SpreadsheetControl1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 50, 50, 0))
                Assert.False(p.Item2.Visible)
                Raise(f.SpreadsheetControl1, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 50, 50, 0))
                Assert.True(p.Item2.Visible, p.Item1)
                p.Item2.Close()
            Next
        End Sub)
    End Sub

    ' Sheet behaviour: ActiveSheetChanged lays out the window for the sheet.
    <Fact>
    Public Sub ActiveSheetChanged_LaysOut()
        WithWindow(TypeExcel, Sub(f, a)
            Go(f, "Salary Register")
            Assert.True(f.GroupBox4.Visible AndAlso Not f.GroupBox3.Visible AndAlso f.btnImportTemplate.Visible)
            Assert.Equal("Add Employee Salary", f.AddEditMenuItem.Text)
            ' The salary register is left unprotected so its cells can be typed into.
            Assert.False(f.SpreadsheetControl1.Document.Worksheets("Salary Register").IsProtected)
            Dim ws = Go(f, "Contractor 194C")
            Assert.True(f.GroupBox3.Visible AndAlso Not f.GroupBox4.Visible AndAlso Not f.btnImportTemplate.Visible)
            Assert.Equal({"Add Contractor 194C", "PAN Modify 194C"}, {f.AddEditMenuItem.Text, f.PANModifyDeducteeMenuItem.Text})
            Assert.True(ws.IsProtected AndAlso f.SpreadsheetControl1.Document.IsProtected)
            Assert.Empty(a.Seen)
        End Sub)
    End Sub

    ' Sheet behaviour: CellValueChanged protects an open S29541 sheet after an edit.
    <Fact>
    Public Sub CellValueChanged_ProtectsSheet()
        WithWindow(TypeExcel3, Sub(f, a)
            Dim ws = Go(f, T(29541), 2, 6)
            Unlock(ws)
            Type(f, "X")
            Assert.Equal("X", Cell(f, T(29541), 2, 6))
            Assert.True(ws.IsProtected)
            ' An edit on the data sheet S31610 (C2 not S62722) protects it again too.
            ws = Go(f, T(31610), 5, 1)
            Unlock(ws)
            Type(f, "Y")
            Assert.True(ws.IsProtected)
            Assert.Empty(a.Seen)
        End Sub)
    End Sub

    ' Sheet behaviour: KeyPress on the "Data" sheet of type "sal": Tab goes back to column B of the row
    ' (row 3 at least); a lowercase "n" is not typed.
    <Fact>
    Public Sub KeyPressTab_GoesToColumnB()
        WithWindow("sal", Sub(f, a)
            Go(f, "Data", 6, 4)
            Raise(f.SpreadsheetControl1, "OnKeyPress", New KeyPressEventArgs(ChrW(9)))
            Assert.Equal({6, 1}, {f.SpreadsheetControl1.ActiveCell.RowIndex, f.SpreadsheetControl1.ActiveCell.ColumnIndex})
            Raise(f.SpreadsheetControl1, "OnKeyPress", New KeyPressEventArgs("n"c))
            Assert.False(f.SpreadsheetControl1.CloseCellEditor(DevExpress.XtraSpreadsheet.CellEditorEnterValueMode.Default))
            Go(f, "Data", 0, 4)
            Raise(f.SpreadsheetControl1, "OnKeyPress", New KeyPressEventArgs(ChrW(9)))
            Assert.Equal(2, f.SpreadsheetControl1.ActiveCell.RowIndex)
        End Sub)
    End Sub

    ' Delete all within a challan, GOODS: the main menu's item asks for the amount and, in
    ' SALES_REGISTER, rows whose column S holds it lose their amounts and get "NO" in AB; the sheet
    ' repaints again.
    <Fact>
    Public Sub DeleteAllWithinChallan_Goods()
        WithWindow("GOODS", Sub(f, a)
            Dim ws = Go(f, "SALES_REGISTER", 5, 1)
            For r = 5 To 6
                ws.Cells(r, 5).SetValue(100 * r) : ws.Cells(r, 18).SetValue(r - 4)
            Next
            MainWindow.Click(f.DeleteAllWithinchallanMainMenu)
            Assert.True(a.Saw("Data deleted Sucessfully !"), String.Join("; ", a.Seen))
            Assert.Equal({"", "NO", "600", ""}, {Cell(f, "SALES_REGISTER", 5, 5), Cell(f, "SALES_REGISTER", 5, 27), Cell(f, "SALES_REGISTER", 6, 5), Cell(f, "SALES_REGISTER", 6, 27)})
            Assert.False(CType(f.SpreadsheetControl1.Document, DevExpress.Utils.IBatchUpdateable).IsUpdateLocked)
        End Sub, "1")
    End Sub

End Class
