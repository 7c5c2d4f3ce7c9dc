' Export a template (ExportReport_Click) and import rows from a
' filled workbook (ImportSpreadsheetData).
Imports ClosedXML.Excel

Public Class TemplateJobsTests

    ' Export a template: on the Salary Register sheet btnExportTemplate opens the shipped XLTemplateOutput\Form.xls through
    ' the Excel stand-in, marks the year band of the 2019-20 return (2018) in ChallaNo!A1, shows and activates
    ' sheet "1" and saves the copy under the name typed into the save dialog.
    <Fact>
    Public Sub ExportTemplate_SavesCopyForReturnYear()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Using x As New XLWorkbook(wb)
            x.AddWorksheet("Salary Register")
            x.Save()
        End Using
        ' The code checks for the template beside the running program, here the test runner.
        Dim runnerCopy = Path.Combine(Application.StartupPath, "XLTemplateOutput", "Form.xls")
        Dim placedDir = Not Directory.Exists(Path.GetDirectoryName(runnerCopy)), placed = Not File.Exists(runnerCopy)
        If placed Then
            Directory.CreateDirectory(Path.GetDirectoryName(runnerCopy))
            File.Copy(Path.Combine(ChildProgram.BinDir, "XLTemplateOutput", "Form.xls"), runnerCopy, True)
        End If
        Dim out = Path.Combine(dir, "Form_26Q.xls")
        Try
            MainWindow.Use(wb, "", TypeExcel, Sub(f, d)
                Dim sheets = f.SpreadsheetControl1.Document.Worksheets
                sheets.ActiveWorksheet = sheets("Salary Register")
                Ui.Pump(200)
                MainWindow.Click(f.btnExportTemplate)
                Assert.True(d.Saw("Template Exported Successfully"), String.Join("; ", d.Seen))
            End Sub, Function() New Dialogs(out) With {.Buttons = {"Save", "OK"}})
        Finally
            If placed Then File.Delete(runnerCopy)
            If placedDir AndAlso Not Directory.EnumerateFileSystemEntries(Path.GetDirectoryName(runnerCopy)).Any() Then Directory.Delete(Path.GetDirectoryName(runnerCopy))
        End Try
        Using x As New XLWorkbook(File.OpenRead(out))
            Assert.Equal("2018", x.Worksheet("ChallaNo").Cell(1, 1).GetString())
            Assert.Equal(XLWorksheetVisibility.Visible, x.Worksheet("1").Visibility)
            Assert.True(x.Worksheet("1").TabActive)
            Assert.Equal(XLWorksheetVisibility.Hidden, x.Worksheet("2").Visibility)
        End Using
    End Sub

    ''' <summary>A filled workbook as the import reads it for TypeExcel: sheet S30733, rows from index 3 with
    ''' the serial in column 0, the name in 4, the amount in 16 and the challan in 19 (zero-based).</summary>
    Private Shared Function Filled(path As String, ParamArray amounts() As Double) As String
        Using x As New XLWorkbook()
            Dim ws = x.AddWorksheet(T(30733))
            For i = 0 To amounts.Length - 1
                Dim r = ws.Row(4 + i)
                r.Cell(1).SetValue(CStr(i + 1)) : r.Cell(5).SetValue("IMPORTED " & (i + 1))
                r.Cell(17).SetValue(amounts(i)) : r.Cell(20).SetValue("2")
            Next
            x.SaveAs(path)
        End Using
        Return path
    End Function

    ' Import many rows from a workbook, through F9 (the form's key handler): challan 2 has 2000 open (report
    ' sheet) and nothing used, so three rows of 800 are refused and nothing is copied; of three rows of 500-700
    ' the first is copied after the three deductees.
    <Fact>
    Public Sub ImportTemplate_ChecksAmountsThenCopiesRows()
        Dim dir = TestFiles.NewDir()
        Dim wb = TestWorkbook.Create(Path.Combine(dir, "return.xlsm"))
        Dim tooMuch = Filled(Path.Combine(dir, "over.xlsx"), 800, 800, 800)
        Dim fits = Filled(Path.Combine(dir, "rows.xlsx"), 500, 600, 700)
        Dim ds = T(30733)
        Ui.Run(Sub()
                   Using d As New Dialogs(tooMuch)
                       Dim f = MainWindow.Open(wb, "", TypeExcel)
                       Dim f9 = Sub() GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New KeyEventArgs(Keys.F9)})
                       Try
                           f9()
                           Ui.Pump(300)
                           Assert.True(d.Saw("Amount has been exceeded."), String.Join("; ", d.Seen))
                           Assert.Equal("", Cell(f, ds, 5, 4))
                           d.FileName = fits
                           f9()
                           Ui.Pump(300)
                           Assert.Equal({"DEDUCTEE 3", "IMPORTED 1"}, Enumerable.Range(4, 2).Select(Function(r) Cell(f, ds, r, 4)).ToArray())
                           Assert.Equal({"1", "500", "2", T(28087)}, {Cell(f, ds, 5, 0), Cell(f, ds, 5, 16), Cell(f, ds, 5, 19), Cell(f, ds, 5, 28)})
                       Finally
                           MainWindow.Close(f)
                       End Try
                   End Using
               End Sub)
    End Sub
End Class
