' Search and filter, and the error list.
Public Class SearchJobsTests

    ''' <summary>The workbook with the sheets the search and filter code activates. For the return type
    ''' S29148, SearchDeducteebyFilter filters the summary sheet S30733 over A1:J with the header in row
    ''' 1, the name in column C and the PAN in column E.</summary>
    Private Shared Function MakeBook() As String
        Dim p = TestWorkbook.Create(Path.Combine(TestFiles.NewDir(), "return.xlsm"), 2, 3)
        Using wb As New ClosedXML.Excel.XLWorkbook(p)
            Dim s = wb.Worksheet(T(30733))
            For i = 1 To 3
                s.Cell(2 + i, 3).SetValue(Names(i - 1))
                s.Cell(2 + i, 5).SetValue(Names(i - 1).Substring(0, 4) & "A1234F")
            Next
            For Each n In {"Form16 (Annexure A & B)", "Annexure-I", "Annexure-II", "Salary Register"}
                wb.AddWorksheet(n).Cell(1, 1).SetValue(n)
            Next
            wb.Save()
        End Using
        Return p
    End Function

    Private Shared ReadOnly Names As String() = {"ALPHA", "BETA", "GAMMA"}

    ''' <summary>Opens the main window on a fresh workbook (type S29148) and runs body on the UI thread.</summary>
    Private Shared Sub WithWindow(body As Action(Of Global.ExcelTestVB.Frm_ExcelUtility, Dialogs))
        MainWindow.Use(MakeBook(), "", TypeExcel, body)
    End Sub

    ''' <summary>Which of rows 1 to 5 of a sheet are shown (the saved workbook's hidden rows).</summary>
    Private Shared Function Shown(f As Global.ExcelTestVB.Frm_ExcelUtility, sheet As String) As Boolean()
        Using x = TestWorkbook.Saved(f)
            Return Enumerable.Range(1, 5).Select(Function(r) Not x.Worksheet(sheet).Row(r).IsHidden).ToArray()
        End Using
    End Function

    ''' <summary>A control or menu item of the form by its name.</summary>
    Private Shared Function Ctl(f As Global.ExcelTestVB.Frm_ExcelUtility, name As String) As Object
        Return f.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).GetValue(f)
    End Function

    ''' <summary>Raises a control's event as the user's mouse does (OnClick, OnDoubleClick).</summary>
    Private Shared Sub Raise(c As Control, method As String)
        c.GetType().GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {GetType(EventArgs)}, Nothing).Invoke(c, {EventArgs.Empty})
        Ui.Pump(200)
    End Sub

    ' Search and filter: the search buttons keep the header, blank rows and the matching deductee (row 4, BETA)
    ' and hide the rest; the search shows the Form16 sheet with its header row frozen.
    <Theory>
    <InlineData("BtnSearch", "rdoPAN", "txtPAN", "betaa1234f")>
    <InlineData("BtnSearch", "rdoNameofParty", "cboDeductee", "BETA")>
    <InlineData("BtnSearchEmp", "rdoNameofEmployee", "cboEmployee", "BETA")>
    Public Sub SearchButtons_HideOtherDeductees(button As String, radio As String, box As String, text As String)
        WithWindow(Sub(f, d)
                       If button = "BtnSearchEmp" Then
                           ' The employee search shows on the salary register sheet.
                           f.SpreadsheetControl1.Document.Worksheets.ActiveWorksheet = f.SpreadsheetControl1.Document.Worksheets("Salary Register")
                           Ui.Pump(200)
                       End If
                       Ctl(f, radio).Checked = True
                       Ctl(f, box).Text = text
                       MainWindow.Click(Ctl(f, button))
                       Assert.Empty(d.Seen)
                       Assert.Equal({True, False, False, True, False}, Shown(f, T(30733)))
                       Assert.Equal("Form16 (Annexure A & B)", f.SpreadsheetControl1.ActiveWorksheet.Name)
                       Using x = TestWorkbook.Saved(f)
                           Assert.Equal(1, x.Worksheet("Form16 (Annexure A & B)").SheetView.SplitRow)
                       End Using
                   End Sub)
    End Sub

    ' Search and filter: an empty PAN asks for one and filters nothing.
    <Fact>
    Public Sub SearchWithEmptyPan_AsksForPan()
        WithWindow(Sub(f, d)
                       f.rdoPAN.Checked = True
                       MainWindow.Click(f.BtnSearch)
                       Assert.True(d.Saw("Kindly Enter Deductee PAN !!!"), String.Join("; ", d.Seen))
                       Assert.All(Shown(f, T(30733)), Sub(v) Assert.True(v))
                   End Sub)
    End Sub

    ' Search and filter: a search that ends in an error (the challan search) closes its wait message.
    <Fact>
    Public Sub FailedSearch_ClosesWaitMessage()
        WithWindow(Sub(f, d)
                       f.rbochallanno.Checked = True
                       f.cboChallanNo.Text = "1"
                       MainWindow.Click(f.BtnSearch)
                       Assert.Null(Activation.AppStartup.WaitForm)
                   End Sub)
    End Sub

    ' Search and filter: FilterMenuItem1 (DeducteeFilter) shows Annexure-II for this return type.
    <Fact>
    Public Sub FilterMenu_ShowsAnnexureII()
        WithWindow(Sub(f, d)
                       MainWindow.Click(f.FilterMenuItem1)
                       Assert.Equal("Annexure-II", f.SpreadsheetControl1.ActiveWorksheet.Name)
                   End Sub)
    End Sub

    ' Search and filter: the clear menu item (ClearDeducteeFilter, which the clear buttons run too) shows
    ' the rows the filters of the challan sheet and Annexure-I hid.
    <Fact>
    Public Sub ClearFilterMenu_ShowsEveryRowAgain()
        WithWindow(Sub(f, d)
                       Dim doc = f.SpreadsheetControl1.Document
                       For Each ws In {doc.Worksheets(TestWorkbook.ChallanSheet), doc.Worksheets("Annexure-I")}
                           ws.Cells(3, 0).SetValue("9") : ws.Cells(4, 0).SetValue("8")
                           ws.AutoFilter.Apply(ws.Range("A3:K5"))
                           ws.AutoFilter.Columns(0).ApplyCustomFilter("9", DevExpress.Spreadsheet.FilterComparisonOperator.Equal, DevExpress.Spreadsheet.FilterValue.FilterByBlank, DevExpress.Spreadsheet.FilterComparisonOperator.Equal, False)
                       Next
                       Assert.Equal({True, True, True, True, False, True, True, True, True, False}, Shown(f, TestWorkbook.ChallanSheet).Concat(Shown(f, "Annexure-I")))
                       MainWindow.Click(f.ClearFilterMenuItem)
                       Assert.All(Shown(f, TestWorkbook.ChallanSheet).Concat(Shown(f, "Annexure-I")), Sub(v) Assert.True(v))
                   End Sub)
    End Sub

    ' Search and filter: UnFreezePanes unfreezes the active sheet only.
    <Fact>
    Public Sub UnfreezeMenu_UnfreezesActiveSheet()
        WithWindow(Sub(f, d)
                       Dim doc = f.SpreadsheetControl1.Document
                       doc.Worksheets("Annexure-I").FreezeRows(0)
                       doc.Worksheets.ActiveWorksheet = doc.Worksheets("Annexure-II")
                       Ui.Pump(200)
                       doc.Worksheets("Annexure-II").FreezeRows(2)
                       MainWindow.Click(f.UnFreezePanesToolStripMenuItem)
                       Using x = TestWorkbook.Saved(f)
                           Assert.Equal({0, 1}, {x.Worksheet("Annexure-II").SheetView.SplitRow, x.Worksheet("Annexure-I").SheetView.SplitRow})
                       End Using
                   End Sub)
    End Sub

    ' Search and filter: a click on the challan or deductee box picks its radio button and resets the other box.
    <Fact>
    Public Sub ComboClicks_PickRadioButtons()
        WithWindow(Sub(f, d)
                       Raise(f.cboChallanNo, "OnClick")
                       Assert.True(f.rbochallanno.Checked)
                       Assert.Equal("All", f.cboDeductee.Text)
                       Raise(f.cboDeductee, "OnClick")
                       Assert.True(f.rdoNameofParty.Checked)
                       Assert.False(f.rbochallanno.Checked)
                   End Sub)
    End Sub

    ' Error list: a double-click on an error line shows its sheet, selects its cell and marks it red;
    ' LblClose hides the list and folds the box back.
    <Fact>
    Public Sub ErrorList_DoubleClickMarksCell_CloseHides()
        WithWindow(Sub(f, d)
                       f.GetType().GetMethod("AddErrorListItem", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                           Invoke(f, {T(29510), 5, "x", T(51622), "B5", T(21330)})
                       f.pnlErrorList.Visible = True
                       CType(Ctl(f, "groupBox2"), GroupBox).Height = 300
                       f.LVErrorList.Items(0).Focused = True
                       Raise(f.LVErrorList, "OnDoubleClick")
                       Assert.Equal(T(29510), f.SpreadsheetControl1.ActiveWorksheet.Name)
                       Assert.Equal("B5", f.SpreadsheetControl1.ActiveWorksheet.SelectedCell.GetReferenceA1())
                       Using x = TestWorkbook.Saved(f)
                           Assert.Equal(System.Drawing.Color.Red.ToArgb(), x.Worksheet(T(29510)).Cell("B5").Style.Fill.BackgroundColor.Color.ToArgb())
                       End Using
                       Raise(f.LblClose, "OnClick")
                       Assert.False(f.pnlErrorList.Visible)
                       Assert.Equal(80, CType(Ctl(f, "groupBox2"), GroupBox).Height)
                   End Sub)
    End Sub
End Class
